' A bare DrawingVisual subclass, told apart from other visuals only by type.
Namespace drawing_objects
Public Class DrawingFlightViewBase
    Inherits Windows.Media.DrawingVisual

End Class
End Namespace
