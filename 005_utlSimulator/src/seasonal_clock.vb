' Declares the helper types and event signatures used by the utlSimulator class, along with the
' PropertyChange base class it inherits. Inside utlSimulator are private records: an aircraft
' holding a list of flight schedules that can be deep-copied, a schedule entry, and a gap record
' parsed from text. Public delegates fix the handler signatures for the clock, board and
' aircraft-ready notifications. Because utlSimulator inherits PropertyChange, it can call
' OnPropertyChanged to raise PropertyChanged to listeners.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports NodaTime

Partial Public Class utlSimulator : Inherits PropertyChange

    Private Class unique_aircraft : Implements ICloneable
        Public Property flights As List(Of DataContainers.fltinfo.flight_schedule) = New List(Of DataContainers.fltinfo.flight_schedule)

        ''' <summary>
        ''' Builds a separate list for the copy and fills it with each flight's own Clone result,
        ''' cast back to flight_schedule, so adding or removing flights on the copy leaves the
        ''' original list untouched.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim newAircraft As New unique_aircraft
            newAircraft.flights.Clear()
            For Each flight As DataContainers.fltinfo.flight_schedule In flights
                newAircraft.flights.Add(CType(flight.Clone(), DataContainers.fltinfo.flight_schedule))
            Next
            Return newAircraft
        End Function
    End Class

    Private Class scheduleEntry
        ''' <summary>
        ''' Numbers default to -1 and strings to String.Empty, so an unfilled field can be told
        ''' apart by those values.
        ''' </summary>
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

    Private Class bestGapInformation
        Public Property cCode As String
        Public Property oCode As String
        Public Property eCode As String
        Public Property bestGap As Integer
        Public Property eCount As Integer

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Expects at least four pipe-separated fields: "A|B|C|15" gives cCode A, oCode B, eCode C
        ''' and bestGap 15. Fewer fields throw IndexOutOfRangeException, and a non-integer fourth
        ''' field throws FormatException. eCount is not set here and stays 0.
        ''' </summary>
        Public Sub New(inString As String)
            Dim parts() As String = inString.Split("|"c)
            cCode = parts(0)
            oCode = parts(1)
            eCode = parts(2)
            bestGap = Integer.Parse(parts(3))
        End Sub
    End Class

    Public Delegate Sub clock_secondElapsedEventHandler()
    Public Delegate Sub fs_boardUpdatedEventHandler(sbDepFlightInfo As List(Of DataContainers.simulation.sb_fs_flight), sbArrFlightInfo As List(Of DataContainers.simulation.sb_fs_flight))
    Public Delegate Sub fs_enrouteAircraftReadyEventHandler(fltAircraft As List(Of DataContainers.FltSim.enroute_Information))
    Public Delegate Sub fs_flightPlanAircraftReadyEventHandler(fltAircraft As List(Of DataContainers.FltSim.enroute_Information))
    Public Delegate Sub fs_groundAircraftReadyEventHandler(gndAircraft As List(Of DataContainers.FltSim.onGround_Information))
    Public Delegate Sub fs_touchAndGoAircraftReadyEventHandler(fltAircraft As List(Of DataContainers.FltSim.enroute_Information))
    Public Delegate Sub fv_intervalElapsedEventHandler()
    Public Delegate Sub sb_boardUpdatedEventHandler()

End Class

''' <summary>
''' Each list starts empty rather than Nothing, so callers can add to or read it without a null
''' check.
''' </summary>
Public Class limiting_lists
    Public Property eqpList As List(Of String) = New List(Of String)
    Public Property airList As List(Of String) = New List(Of String)
    Public Property aptList As List(Of String) = New List(Of String)

    Public Property not_eqpList As List(Of String) = New List(Of String)
    Public Property not_airList As List(Of String) = New List(Of String)
    Public Property not_aptList As List(Of String) = New List(Of String)
End Class

<Serializable>
Public Class PropertyChange : Implements INotifyPropertyChanged
    ' ''Implementing INotifyPropertyChanged allows the transfer of variable changes in this DLL back to the UI
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Subclasses pass the changed property's name. RaiseEvent does nothing when no handler is
    ''' attached.
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub
End Class
