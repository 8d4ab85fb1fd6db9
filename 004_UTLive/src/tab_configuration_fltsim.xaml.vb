Imports System.Windows.Controls

''' <summary>
''' Interaction logic for tab_configuration_fltsim.xaml
''' </summary>
Public Class tab_Configuration_FltSim
    Inherits System.Windows.Controls.UserControl

End Class
