' Adds nothing to DrawingVisual; only its type name sets it apart.
Namespace drawing_objects
Public Class DrawingFlightViewAirports
    Inherits Windows.Media.DrawingVisual

End Class
End Namespace
