Imports System.Windows.Controls

''' <summary>
''' Interaction logic for tab_configuration_installations.xaml
''' </summary>
Public Class tab_Configuration_Installations
    Inherits System.Windows.Controls.UserControl
End Class
