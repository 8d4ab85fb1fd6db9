' Declares the dayDisplay_Large class in UserControl, with no fields or handlers here.
Namespace UserControl
Public Class dayDisplay_Large

End Class
End Namespace
