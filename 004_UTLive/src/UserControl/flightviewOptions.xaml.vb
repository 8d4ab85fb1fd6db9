' Code-behind class for this user control; it declares no members here.
Namespace UserControl
Public Class flightviewOptions

End Class
End Namespace
