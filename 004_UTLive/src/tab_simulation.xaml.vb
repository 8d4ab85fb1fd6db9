' Puts a breadcrumb into the control's Tag: the simulation title plus the header of the selected
' sub-tab.
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for tab_Simulation.xaml
''' </summary>
Public Class tab_Simulation
    Inherits System.Windows.Controls.UserControl

    Private Sub tabBase_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles tabBase.SelectionChanged
        Dim tc As TabControl = CType(sender, TabControl)
        If tc IsNot Nothing Then
            Dim ti As TabItem = CType(tc.SelectedItem, TabItem)
            Dim txt As String = ti.Header.ToString

            ' Same form as the configuration tab: the late-bound title, three spaces, the ► arrow,
            ' three spaces, then the header text.
            Me.Tag = Me.DataContext.ui.curLang.tabs_simulation & "   " & ChrW(&H25BA) & "   " & txt
        End If
    End Sub
End Class
