' Declares hourDisplay_Large in UserControl with an empty body and no handlers.
Namespace UserControl
Public Class hourDisplay_Large

End Class
End Namespace
