Namespace fltinfo
''' <summary>
''' An airline as the statistics views list it: its marketing carrier and its operator.
''' </summary>
Public Class stats_airline
    Public Property cName As String = String.Empty
    Public Property oName As String = String.Empty
    Public Property cCode As String = String.Empty
    Public Property oCode As String = String.Empty
    Public Property iso As String = String.Empty
    Public Property callsign As String = String.Empty
End Class

''' <summary>
''' An entry of the airline combo: DisplayType is "header", "carrier" or "operator".
''' </summary>
Public Class airline_selection_item
    Inherits stats_airline
    Public Property DisplayType As String = String.Empty
End Class

''' <summary>
''' The airlines based in one map shape, with the shape's centre and bounds.
''' </summary>
Public Class airline_location_information
    Public Property Airline As New List(Of stats_airline)
    Public Property CPoint As Point
    Public Property OwnBounds As Rect
End Class

Public Class route
    Public Property dep As airport_information
    Public Property arr As airport_information

    Public Sub New()

    End Sub
    Public Sub New(dep As airport_information, arr As airport_information)
        Me.dep = dep
        Me.arr = arr
    End Sub
End Class
End Namespace
