' Adds no members to DrawingVisual; it differs from other visuals only by type.
Namespace drawing_objects
Public Class DrawingFlightViewInfo
    Inherits Windows.Media.DrawingVisual

End Class
End Namespace
