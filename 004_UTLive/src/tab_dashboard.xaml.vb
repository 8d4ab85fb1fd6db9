Imports System.Windows.Controls

''' <summary>
''' Interaction logic for tab_dashboard.xaml
''' </summary>
Public Class tab_Dashboard
    Inherits UserControl

End Class
