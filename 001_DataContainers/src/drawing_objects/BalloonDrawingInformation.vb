' Carries two points, a radius and a list of airline statistics for drawing one balloon shape.
Imports System.Windows

Namespace drawing_objects
Public Class BalloonDrawingInformation
    Public Property iPoint As Point
    Public Property ePoint As Point
    Public Property radius As Double
    Public Property airlines As New List(Of fltinfo.stats_airline)
End Class
End Namespace
