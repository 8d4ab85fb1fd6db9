' Declares private data-holder classes nested in utlActiveSimulator, so only the class's own
' partial-class code can use them. They carry no logic, only auto-properties with defaults:
' strings start as String.Empty and counters at 0, so a new instance can be read without null
' checks. twr_fleet_information and airport_counts each own a list of another nested type, giving
' a two-level tree of records.
#Region "Imports"
Imports DataContainers
Imports DataContainers.Connections
Imports DataContainers.fltinfo
Imports DataContainers.fltinfo.Weather
Imports DataContainers.FltSim
Imports DataContainers.FlightBook
Imports DataContainers.FlightPlans
Imports DataContainers.UI
Imports DataContainers.utlGlobal
Imports NodaTime
#End Region


Partial Public Class utlActiveSimulator
    Inherits PropertyChange


#Region "PRIVATE CLASS"
    ''' <summary>
    ''' The times and aircraft number start at -1 rather than 0, so an entry whose values were never
    ''' assigned can be told apart from one holding zero.
    ''' </summary>
    Private Class scheduleEntry
        Public Property dTime As Integer = -1
        Public Property aTime As Integer = -1
        Public Property dep As String = String.Empty
        Public Property dISO As String = String.Empty
        Public Property dTZ As String = String.Empty
        Public Property arr As String = String.Empty
        Public Property aISO As String = String.Empty
        Public Property aTZ As String = String.Empty
        Public Property acftNum As Integer = -1
    End Class

    Private Class twr_airport_information
        Public Property icao As String = String.Empty
        Public Property iata As String = String.Empty
        Public Property name As String = String.Empty
        Public Property loc_name As String = String.Empty

        Public Property operations As Integer = 0
    End Class
    Private Class twr_equipment_information
        Public Property code As String = String.Empty
        Public Property name As String = String.Empty

        Public Property operations As Integer = 0
    End Class
    Private Class twr_fleet_information
        Public Property cCode As String = String.Empty
        Public Property oCode As String = String.Empty
        Public Property cName As String = String.Empty
        Public Property oName As String = String.Empty

        Public Property name As String = String.Empty
        Public Property operations As Integer = 0

        ''' <summary>
        ''' The list is created for each instance, so every fleet record has its own equipment list
        ''' and callers can add to it without creating one first.
        ''' </summary>
        Public Property equip As List(Of twr_equipment_information) = New List(Of twr_equipment_information)
    End Class
    Private Class airport_counts
        Public Property icao As String = String.Empty
        Public Property depCount As Integer = 0
        Public Property arrCount As Integer = 0
        ''' <summary>
        ''' totalCount is stored on its own; nothing in this class keeps it equal to depCount plus
        ''' arrCount.
        ''' </summary>
        Public Property totalCount As Integer = 0

        ''' <summary>
        ''' Like the fleet equipment list, this list is created for each instance, so records never
        ''' share it.
        ''' </summary>
        Public Property equip As List(Of equipment_combination) = New List(Of equipment_combination)
    End Class
    Private Class equipment_combination
        Public Property cCode As String = String.Empty
        Public Property oCode As String = String.Empty
        Public Property eCode As String = String.Empty
        Public Property airlineName As String = String.Empty
        Public Property equipmentName As String = String.Empty
        Public Property operationsCount As Integer = 0

        ''' <summary>
        ''' Five independent counters that all start at zero; nothing here ties their values to
        ''' operationsCount.
        ''' </summary>
        Public Property lvl100 As Integer = 0
        Public Property lvl150 As Integer = 0
        Public Property lvl200 As Integer = 0
        Public Property lvl250 As Integer = 0
        Public Property lvl300 As Integer = 0
    End Class
#End Region

End Class
