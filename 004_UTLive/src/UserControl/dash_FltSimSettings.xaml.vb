Namespace UserControl
Partial Public Class dash_FltSimSettings
    Inherits System.Windows.Controls.UserControl

End Class
End Namespace
