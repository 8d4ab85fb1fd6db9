Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class PrimaryWindow

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Only a To value is given, so the fade starts from the current opacity, even mid-way through
    ''' the enter fade. It settles at 0.25 after 500 ms.
    ''' </summary>
    Private Sub combo_Language_MouseLeave(sender As Object, e As MouseEventArgs) Handles combo_Language.MouseLeave
        Dim maxOpacity As Double = 0.25
        Dim OpacityDurationAnimation As Duration = New Duration(TimeSpan.FromMilliseconds(500))
        Dim fadeOpacityAnimation As DoubleAnimation = New DoubleAnimation(maxOpacity, OpacityDurationAnimation)
        combo_Language.BeginAnimation(UIElement.OpacityProperty, fadeOpacityAnimation)
    End Sub

    ''' <summary>
    ''' This replaces any running leave fade and reaches full opacity in 100 ms.
    ''' </summary>
    Private Sub combo_Language_MouseEnter(sender As Object, e As MouseEventArgs) Handles combo_Language.MouseEnter
        Dim maxOpacity As Double = 1.0
        Dim OpacityDurationAnimation As Duration = New Duration(TimeSpan.FromMilliseconds(100))
        Dim fadeOpacityAnimation As DoubleAnimation = New DoubleAnimation(maxOpacity, OpacityDurationAnimation)
        combo_Language.BeginAnimation(UIElement.OpacityProperty, fadeOpacityAnimation)
    End Sub

    ''' <summary>
    ''' Both help checkboxes share this handler for Checked and Unchecked.
    ''' </summary>
    Private Sub chk_mapPopup_CheckChanged(sender As Object, e As RoutedEventArgs) Handles chk_mapPopup.Checked, chk_mapPopup.Unchecked,
                                                                                           chk_statsPopup.Checked, chk_statsPopup.Unchecked
        Try

            Dim chk As CheckBox = sender

            ' FindResource throws if the key is missing; the Try then ends without saving.
            Dim utlvm As utlive_ViewModel = FindResource("utlvm")

            If Not utlvm Is Nothing Then
                ' Check if the value has ACTUALLY changed
                If utlvm.ui.settings.hidePopups <> chk.IsChecked Then
                    utlvm.ui.saveSettings.Execute(Nothing)
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub


End Class
