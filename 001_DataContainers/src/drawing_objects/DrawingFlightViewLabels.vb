' A member-less DrawingVisual subclass, recognisable from other visuals only by type.
Namespace drawing_objects
Public Class DrawingFlightViewLabels
    Inherits Windows.Media.DrawingVisual

End Class
End Namespace
