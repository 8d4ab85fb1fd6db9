' A DrawingVisual holding a list of airline statistics that starts empty for each instance.
Namespace drawing_objects
Public Class DrawingVisualAirlineBalloon
    Inherits Windows.Media.DrawingVisual

    Public Property airline As New List(Of fltinfo.stats_airline)
End Class
End Namespace
