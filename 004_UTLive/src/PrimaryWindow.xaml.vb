' Code-behind for the main window: it links view-model notifications to timed status lines, fades
' the language combo box on hover, and writes a popup setting from two check boxes. The
' constructor subscribes four ui events to ShowStatus, which moves onto the dispatcher and keeps
' one reusable timer per status element in statusTimers. Each timer hides its element on tick and
' runs the clear action stored with it.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class PrimaryWindow

    ''' <summary>
    ''' The view model is read from DataContext, which must already hold a utlive_ViewModel once
    ''' InitializeComponent has run.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim vm As utlive_ViewModel = DataContext
        ' The saved status always stays 5000 ms and has no clear action, since there is no message
        ' to reset.
        AddHandler vm.ui.SettingsSaved, Sub() ShowStatus(statusSave, 5000, Nothing)
        ' The other three events supply their own timeout, and each clear action empties the
        ' message matching that line once it hides.
        AddHandler vm.ui.DisplayInformation, Sub(timeout) ShowStatus(statusInformation, timeout, Sub() vm.ui.infoMessage = String.Empty)
        AddHandler vm.ui.NonCriticalError, Sub(timeout) ShowStatus(statusNonCritical, timeout, Sub() vm.ui.nonCriticalErrorMessage = String.Empty)
        AddHandler vm.ui.CriticalError, Sub(timeout) ShowStatus(statusError, timeout, Sub() vm.ui.ErrorMessage = String.Empty)
    End Sub

    ''' <summary>
    ''' Keyed by status element; entries are created on first use, never removed, and only touched
    ''' inside the dispatcher callback.
    ''' </summary>
    Private ReadOnly statusTimers As New Dictionary(Of FrameworkElement, System.Windows.Threading.DispatcherTimer)

    ''' <summary>
    ''' Shows a status line for timeout milliseconds, then hides it and clears its message. A new
    ''' message on the same line starts its time again. The view model may raise its events from a
    ''' worker thread, so the work is handed to the window's dispatcher.
    ''' </summary>
    Private Sub ShowStatus(status As FrameworkElement, timeout As Integer, clear As Action)
        Dispatcher.BeginInvoke(Sub()
                                   Dim t As System.Windows.Threading.DispatcherTimer = Nothing
                                   If Not statusTimers.TryGetValue(status, t) Then
                                       t = New System.Windows.Threading.DispatcherTimer
                                       ' The tick handler captures the clear action from the first
                                       ' call for this element; clear arguments of later calls are
                                       ' not used.
                                       AddHandler t.Tick, Sub()
                                                              t.Stop()
                                                              status.Visibility = Visibility.Collapsed
                                                              If clear IsNot Nothing Then clear()
                                                          End Sub
                                       statusTimers.Add(status, t)
                                   End If
                                   ' Stopping and restarting gives a repeated message a full new
                                   ' interval: shown at 0 with 5000 ms and again at 3000 ms, it
                                   ' hides at 8000 ms.
                                   t.Stop()
                                   t.Interval = TimeSpan.FromMilliseconds(timeout)
                                   status.Visibility = Visibility.Visible
                                   t.Start()
                               End Sub)
    End Sub

    Private Sub combo_Language_MouseLeave(sender As Object, e As MouseEventArgs) Handles combo_Language.MouseLeave
        Dim maxOpacity As Double = 0.25
        Dim OpacityDurationAnimation As Duration = New Duration(TimeSpan.FromMilliseconds(500))
        ' With only a target value, the animation starts from the current opacity, so leaving
        ' mid-fade-in continues from wherever it got to.
        Dim fadeOpacityAnimation As DoubleAnimation = New DoubleAnimation(maxOpacity, OpacityDurationAnimation)
        combo_Language.BeginAnimation(UIElement.OpacityProperty, fadeOpacityAnimation)
    End Sub

    ''' <summary>
    ''' Entering restores full opacity faster (100 ms) than leaving dims it to 0.25 (500 ms).
    ''' </summary>
    Private Sub combo_Language_MouseEnter(sender As Object, e As MouseEventArgs) Handles combo_Language.MouseEnter
        Dim maxOpacity As Double = 1.0
        Dim OpacityDurationAnimation As Duration = New Duration(TimeSpan.FromMilliseconds(100))
        Dim fadeOpacityAnimation As DoubleAnimation = New DoubleAnimation(maxOpacity, OpacityDurationAnimation)
        combo_Language.BeginAnimation(UIElement.OpacityProperty, fadeOpacityAnimation)
    End Sub

    ''' <summary>
    ''' Both check boxes, checked or unchecked, write the same hidePopups setting.
    ''' </summary>
    Private Sub chk_mapPopup_CheckChanged(sender As Object, e As RoutedEventArgs) Handles chk_mapPopup.Checked, chk_mapPopup.Unchecked,
                                                                                           chk_statsPopup.Checked, chk_statsPopup.Unchecked
        Try

            Dim chk As CheckBox = sender

            ' This view model comes from the resource "utlvm" rather than DataContext; if
            ' FindResource throws, the handler does nothing.
            Dim utlvm As utlive_ViewModel = FindResource("utlvm")

            If Not utlvm Is Nothing Then
                ' Check if the value has ACTUALLY changed
                If utlvm.ui.settings.hidePopups <> chk.IsChecked Then
                    ' Saving only when the value differs means setting the box to its current
                    ' state does not save again.
                    utlvm.ui.settings.hidePopups = chk.IsChecked
                    utlvm.ui.saveSettings.Execute(Nothing)
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub


End Class
