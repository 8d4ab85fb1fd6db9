Imports System.Windows.Controls

''' <summary>
''' Interaction logic for tab_dashboard.xaml
''' </summary>
Public Class tab_Dashboard
    Inherits System.Windows.Controls.UserControl

End Class
