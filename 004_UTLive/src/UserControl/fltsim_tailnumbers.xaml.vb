' Code-behind for a WPF control where the user edits tail-number rules for the selected airline in
' the view model. Text boxes select all their text on focus. A first click on an unfocused box
' only gives it focus. Each rule box holds its position in vm.ui.tailAirline.rules in its Tag. Key
' handling filters keys and pads the list. Text changes force uppercase and write the text into
' that slot. The search box switches brush depending on whether it still shows the localized
' prompt.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports AviationMath

Namespace UserControl
Public Class fltsim_tailnumbers

    Private Sub SelectTextBox(sender As Object, e As RoutedEventArgs)
        Dim snd As TextBox = sender
        If snd IsNot Nothing Then
            snd.SelectAll()
        End If
    End Sub
    ''' <summary>
    ''' Marking the event handled stops the default click from placing the caret, which would clear
    ''' the selection SelectTextBox made on focus.
    ''' </summary>
    Private Sub SelectivelyIgnoreMouseButton(sender As Object, e As MouseButtonEventArgs)
        Dim snd As TextBox = sender
        If snd IsNot Nothing Then
            If snd.IsFocused = False Then
                e.Handled = True
                snd.Focus()
            End If
        End If
    End Sub

    Private Sub txt_SearchFor_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txt_SearchFor.TextChanged
        ' Text equal to the current language's search prompt (trimmed, lowercased) is drawn in the
        ' light brush and anything else in the dark brush; the IsNot checks skip reassigning an
        ' unchanged brush.
        If txt_SearchFor.Text.Trim.ToLower = CType(DataContext, utlive_ViewModel).ui.curLang.searchfor Then
            If txt_SearchFor.Foreground IsNot FindResource("theme.SolidBrush.text.light") Then txt_SearchFor.Foreground = FindResource("theme.SolidBrush.text.light")
        Else
            If txt_SearchFor.Foreground IsNot FindResource("theme.SolidBrush.text.dark") Then txt_SearchFor.Foreground = FindResource("theme.SolidBrush.text.dark")
        End If
    End Sub

    Private Sub txt_Rule_KeyDown(sender As Object, e As KeyEventArgs)
        Dim snd As TextBox = sender
        If snd IsNot Nothing Then
            Dim vm As utlive_ViewModel = snd.DataContext
            If vm IsNot Nothing Then
                ' Tag must hold an integer string, or Integer.Parse throws.
                Dim index As Integer = Integer.Parse(snd.Tag)
                ' A short list is padded with empty strings up to the index, then the current text
                ' is appended; for index 3 on an empty list this gives "", "", "", text.
                If vm.ui.tailAirline.rules.Count <= index Then
                    While vm.ui.tailAirline.rules.Count < index
                        vm.ui.tailAirline.rules.Add("")
                    End While
                    vm.ui.tailAirline.rules.Add(snd.Text)
                End If
            End If

            ' Listed keys fall through and reach the box; any other key, such as Space or Enter,
            ' is marked handled and blocked.
            Select Case e.Key
                Case Key.Subtract, Key.D0, Key.D1, Key.D2, Key.D3, Key.D4, Key.D5, Key.D6, Key.D7, Key.D8, Key.D9
                Case Key.OemMinus
                Case Key.A, Key.B, Key.C, Key.D, Key.E, Key.F, Key.G, Key.H, Key.I, Key.J, Key.K, Key.L, Key.M, Key.N, Key.O, Key.P, Key.Q, Key.R, Key.S, Key.T, Key.U, Key.V, Key.W, Key.X, Key.Y, Key.Z
                Case Key.NumPad0, Key.NumPad1, Key.NumPad2, Key.NumPad3, Key.NumPad4, Key.NumPad5, Key.NumPad6, Key.NumPad7, Key.NumPad8, Key.NumPad9
                Case Key.Oem1, Key.Oem2, Key.Oem3, Key.Oem4, Key.Oem5, Key.Oem6, Key.Oem7, Key.Oem8
                Case Key.Back, Key.Tab, Key.Delete
                Case Else
                    e.Handled = True
            End Select
        End If
    End Sub
    Private Sub txt_Rule_Handled(sender As Object, e As KeyEventArgs)
    End Sub
    Private Sub txt_RuleChanged(sender As Object, e As TextChangedEventArgs)
        Dim snd As TextBox = sender
        If snd IsNot Nothing Then
            ' Setting Text moves the caret, so its position is saved first and restored after
            ' uppercasing; the reassignment raises TextChanged again, which then finds the text
            ' unchanged.
            Dim caret As Integer = snd.CaretIndex
            Dim upperText As String = snd.Text.ToUpper
            If snd.Text <> upperText Then
                snd.Text = upperText
                snd.CaretIndex = caret
            End If
            Dim vm As utlive_ViewModel = snd.DataContext
            If vm IsNot Nothing Then
                Dim index As Integer = Integer.Parse(snd.Tag)
                ' An existing slot is overwritten; otherwise the list is padded as in
                ' txt_Rule_KeyDown.
                If vm.ui.tailAirline.rules.Count > index Then
                    vm.ui.tailAirline.rules.Item(index) = snd.Text
                Else
                    While vm.ui.tailAirline.rules.Count < index
                        vm.ui.tailAirline.rules.Add("")
                    End While
                    vm.ui.tailAirline.rules.Add(snd.Text)
                End If
            End If
        End If
    End Sub
    Private Sub txt_Rule_InputHandled(ByVal sender As Object, ByVal e As TextCompositionEventArgs)

    End Sub
End Class
End Namespace
