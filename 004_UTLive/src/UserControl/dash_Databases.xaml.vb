Imports System.Windows.Controls

Namespace UserControl
Partial Public Class dash_Databases
    Inherits System.Windows.Controls.UserControl

End Class
End Namespace
