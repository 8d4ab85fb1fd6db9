' Code-behind class for this user control, with no members or logic here.
Namespace UserControl
Public Class sb_Information

End Class
End Namespace
