Imports System.Windows.Controls

''' <summary>
''' Interaction logic for tab_simulation_setup.xaml
''' </summary>
Public Class tab_Simulation_Setup
    Inherits System.Windows.Controls.UserControl

End Class
