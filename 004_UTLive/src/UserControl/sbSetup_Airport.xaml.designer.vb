Namespace UserControl
#Region "Class: Status Board Setup - Airport"
Partial Public Class sbSetup_Airport
    Inherits System.Windows.Controls.UserControl

End Class
#End Region
End Namespace
