' Opens the map popup when this tab loads while visible, unless the settings hide popups. It
' closes the popup through the view model's command on unload. Both handlers find the shared view
' model by its resource key.
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for tab_simulation_map.xaml
''' </summary>
Public Class tab_Simulation_Map
    Inherits System.Windows.Controls.UserControl

    Private Sub tab_Simulation_Map_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Any exception, including a missing resource key from FindResource, is swallowed so
        ' loading continues.
        Try
            If Me.IsVisible = True Then
                Dim uVM As utlive_ViewModel = Me.FindResource("utlvm")
                If uVM IsNot Nothing Then
                    If uVM.ui.settings.hidePopups = False Then
                        uVM.ui.mapPopupOpen = True
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub tab_Simulation_Map_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Try
            Dim uVM As utlive_ViewModel = Me.FindResource("utlvm")
            If uVM IsNot Nothing Then
                uVM.ui.closeMapPopup.Execute(Nothing)
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
