' Code-behind class for this user control, with no members or logic here.
Namespace UserControl
Public Class form_controls

End Class
End Namespace
