' Declares minuteDisplay_Large in UserControl with no members of its own.
Namespace UserControl
Public Class minuteDisplay_Large

End Class
End Namespace
