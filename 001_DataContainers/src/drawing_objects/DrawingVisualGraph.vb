' A bare DrawingVisual subclass, distinct from other visuals only by type.
Namespace drawing_objects
Public Class DrawingVisualGraph
    Inherits Windows.Media.DrawingVisual

End Class
End Namespace
