' Code-behind class for this user control; it declares no members here.
Namespace UserControl
Public Class form_title

End Class
End Namespace
