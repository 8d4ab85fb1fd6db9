' Code-behind class for a user control, adding no members of its own.
Imports System.Windows.Controls

Namespace UserControl
Public Class logo_quadavia
  Inherits System.Windows.Controls.UserControl

End Class
End Namespace
