' Adds nothing to DrawingVisual; its distinct type is its only difference.
Namespace drawing_objects
Public Class DrawingFlightViewNight
    Inherits Windows.Media.DrawingVisual

End Class
End Namespace
