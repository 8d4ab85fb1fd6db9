Imports UTLive.CustomControls

''' <summary>
''' Opens the stats popup on load, but only when the control is actually visible and popups are not
''' turned off.
''' </summary>
Public Class tab_Statistics
    Private Sub tab_Statistics_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyClass.Loaded
        Try
            If Me.IsVisible = True Then
                ' FindResource throws if "utlvm" cannot be found, so the Try is what keeps a
                ' missing resource from failing the load.
                Dim utl As utlive_ViewModel = CType(Me.FindResource("utlvm"), utlive_ViewModel)
                If utl IsNot Nothing Then
                    If utl.ui.settings.hidePopups = False Then
                        utl.ui.statsPopupOpen = True
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Closes the popup without checking hidePopups or visibility, so leaving the tab always runs
    ''' the close command.
    ''' </summary>
    Private Sub tab_Statistics_Unloaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyClass.Unloaded
        Try
            Dim utl As utlive_ViewModel = CType(Me.FindResource("utlvm"), utlive_ViewModel)
            If utl IsNot Nothing Then
                utl.ui.closeStatsPopup.Execute(Nothing)
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
