' Code-behind class for this user control; it declares no members here.
Namespace UserControl
Public Class fvSetup_Location

End Class
End Namespace
