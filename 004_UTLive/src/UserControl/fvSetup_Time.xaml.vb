' Code-behind class for this user control, with no members or logic here.
Namespace UserControl
Public Class fvSetup_Time

End Class
End Namespace
