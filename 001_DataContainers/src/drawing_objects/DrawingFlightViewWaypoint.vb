' A DrawingVisual tagged with an ident string, which stays empty until a caller sets it.
Namespace drawing_objects
Public Class DrawingFlightViewWaypoint
    Inherits Windows.Media.DrawingVisual
    Public Property ident As String = String.Empty
End Class
End Namespace
