' Declares setupClock in UserControl, with an empty class body.
Namespace UserControl
Public Class setupClock

End Class
End Namespace
