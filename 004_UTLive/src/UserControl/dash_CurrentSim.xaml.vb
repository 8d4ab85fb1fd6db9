Namespace UserControl
Partial Public Class dash_CurrentSim
    Inherits System.Windows.Controls.UserControl

End Class
End Namespace
