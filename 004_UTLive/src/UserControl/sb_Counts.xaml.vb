' Code-behind class for this user control; it declares no members here.
Namespace UserControl
Public Class sb_Counts

End Class
End Namespace
