Imports System.Windows.Controls

''' <summary>
''' Interaction logic for tab_configration_aircraft.xaml
''' </summary>
Public Class tab_Configuration_Aircraft
    Inherits System.Windows.Controls.UserControl

End Class
