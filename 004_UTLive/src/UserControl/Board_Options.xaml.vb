' Makes the options board's text boxes easy to overwrite and tints its search box. A click on an
' unfocused box only gives it focus, so the select-all handler's selection is not undone by the
' click. The search box shows light text while it holds the current language's search prompt and
' dark text otherwise.
Imports System.Windows
Imports System.Windows.Controls

Namespace UserControl

#Region "Class: Status Board Options"
    Public Class sb_Options

        Private Sub SelectTextBox(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            Dim txt As TextBox = DirectCast(sender, TextBox)
            If txt IsNot Nothing Then txt.SelectAll()
        End Sub

        ''' <summary>
        ''' Marking the press handled stops the TextBox from placing the caret at the click point.
        ''' That keeps a whole-text selection through the first click, and once the box is focused,
        ''' clicks behave normally.
        ''' </summary>
        Private Sub SelectivelyIgnoreMouseButton(ByVal sender As Object, ByVal e As Input.MouseButtonEventArgs)
            Dim txt As TextBox = DirectCast(sender, TextBox)
            If txt IsNot Nothing Then
                If Not txt.IsFocused Then
                    e.Handled = True
                    txt.Focus()
                End If
            End If
        End Sub

        'bug in wpfToolkitControls
        Private Sub txt_SearchFor_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles txt_SearchFor.TextChanged
            ' DataContext must be a utlive_ViewModel or the cast throws. The text is trimmed and
            ' lower-cased before comparing, so padding or capitals around the prompt still count
            ' as the prompt. The brush is only reassigned when it differs from the wanted
            ' resource.
            If txt_SearchFor.Text.Trim.ToLower = DirectCast(DataContext, utlive_ViewModel).ui.curLang.searchfor Then
                If Not txt_SearchFor.Foreground Is FindResource("theme.SolidBrush.text.light") Then txt_SearchFor.Foreground = FindResource("theme.SolidBrush.text.light")
            Else
                If Not txt_SearchFor.Foreground Is FindResource("theme.SolidBrush.text.dark") Then txt_SearchFor.Foreground = FindResource("theme.SolidBrush.text.dark")
            End If
        End Sub

    End Class
#End Region

End Namespace
