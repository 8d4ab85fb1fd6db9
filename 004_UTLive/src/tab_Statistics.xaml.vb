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

    ''' <summary>
    ''' Hourly / Daily / Weekly: the radio's Tag names the GraphType, and the figures are rebuilt
    ''' for it from the simulator's reference data. The radios' IsChecked follows stats.graphMode.
    ''' </summary>
    Private Sub radioGraphMode_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim utl As utlive_ViewModel = CType(Me.FindResource("utlvm"), utlive_ViewModel)
        Dim mode As DataContainers.GraphType = [Enum].Parse(GetType(DataContainers.GraphType), CStr(CType(sender, System.Windows.FrameworkElement).Tag))

        utl.stats.SelectGraphMode(mode, utl.sim.info)
    End Sub

    ''' <summary>
    ''' Choosing an airline shows its routes and counts. The list is rebuilt by each update, which
    ''' clears the selection; that change (no item) is ignored by SelectAirline.
    ''' </summary>
    Private Sub comboAirlineSelection_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim utl As utlive_ViewModel = CType(Me.FindResource("utlvm"), utlive_ViewModel)

        utl.stats.SelectAirline(TryCast(comboAirlineSelection.SelectedItem, DataContainers.fltinfo.stats_airline), utl.sim.info)
    End Sub
End Class
