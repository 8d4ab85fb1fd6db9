' Declares minuteDisplay in UserControl, with nothing but whitespace in its body.
Namespace UserControl
Public Class minuteDisplay
   

End Class
End Namespace
