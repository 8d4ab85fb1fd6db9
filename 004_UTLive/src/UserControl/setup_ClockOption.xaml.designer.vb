Namespace UserControl
#Region "Class: Visualization Setup - Clock Options"
Partial Public Class setup_ClockOption
    Inherits System.Windows.Controls.UserControl

End Class
#End Region
End Namespace
