' Adds no members to DrawingVisual; only its type name tells it apart.
Namespace drawing_objects
Public Class DrawingVisualAirlineRoute
    Inherits Windows.Media.DrawingVisual

End Class
End Namespace
