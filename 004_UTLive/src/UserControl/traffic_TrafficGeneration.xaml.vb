Namespace UserControl
Partial Public Class traffic_TrafficGeneration
    Inherits System.Windows.Controls.UserControl

End Class
End Namespace
