Namespace UserControl
Partial Public Class dash_SimulatorSettings
    Inherits System.Windows.Controls.UserControl

End Class
End Namespace
