' Adds no members to DrawingVisual; only its type name sets it apart.
Namespace drawing_objects
Public Class DrawingVisualGraphIndicator
    Inherits Windows.Media.DrawingVisual

End Class
End Namespace
