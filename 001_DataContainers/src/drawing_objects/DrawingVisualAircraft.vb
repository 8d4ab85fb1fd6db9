' A bare DrawingVisual subclass, distinct from the others only by type.
Namespace drawing_objects
Public Class DrawingVisualAircraft
    Inherits Windows.Media.DrawingVisual

End Class
End Namespace
