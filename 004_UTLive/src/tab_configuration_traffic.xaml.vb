Imports System.Windows.Controls

''' <summary>
''' Interaction logic for tab_configuration_traffic.xaml
''' </summary>
Public Class tab_Configuration_Traffic
    Inherits System.Windows.Controls.UserControl

End Class
