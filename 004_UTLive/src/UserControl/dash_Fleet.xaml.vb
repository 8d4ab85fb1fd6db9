Namespace UserControl
Partial Public Class dash_Fleet
    Inherits System.Windows.Controls.UserControl

End Class
End Namespace
