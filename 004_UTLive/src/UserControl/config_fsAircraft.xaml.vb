' Forwards AI checkbox clicks to the view model's simulator-selection command, skipped when
' DataContext is Nothing.
Imports System.Windows

Namespace UserControl
Public Class config_fsAircraft
    Private Sub check_AI_Click(sender As Object, e As RoutedEventArgs) Handles check_AI.Click
        Dim vm As utlive_ViewModel = CType(Me.DataContext, utlive_ViewModel)
        If vm IsNot Nothing Then vm.ui.setSimulatorSelection.Execute(Nothing)
    End Sub
End Class
End Namespace
