' Code-behind for the traffic setup panel that keeps its text boxes easy to overwrite and tints
' three search boxes. The equipment, airline and airport boxes share one TextChanged handler,
' which hands the sender to change_text_foreground. That method gives a box light text while it
' holds the search prompt and dark text otherwise.
Imports System.Windows
Imports System.Windows.Controls
Imports UTLive.CustomControls

#Region " Namespace: UTLive.UserControls "

Namespace UserControl

    #Region " Class: Setup - Flightview Traffic "

    Public Class fvSetup_Traffic

        Private Sub SelectTextBox(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            Dim txt As TextBox = DirectCast(sender, TextBox)
            If txt IsNot Nothing Then txt.SelectAll()
        End Sub

        Private Sub SelectivelyIgnoreMouseButton(ByVal sender As Object, ByVal e As Input.MouseButtonEventArgs)
            Dim txt As TextBox = DirectCast(sender, TextBox)
            If txt IsNot Nothing Then
                If Not txt.IsFocused Then
                    e.Handled = True
                    txt.Focus()
                End If
            End If
        End Sub

        ''' <summary>
        ''' tb is never reassigned here despite ByRef. For example, if curLang.searchfor were
        ''' "search for", a box reading " Search For " trims and lowers to "search for", matches,
        ''' and turns light.
        ''' </summary>
        Private Sub change_text_foreground(ByRef tb As TextBox)
            If tb.Text.Trim.ToLower = DirectCast(DataContext, utlive_ViewModel).ui.curLang.searchfor Then
                If Not tb.Foreground Is FindResource("theme.SolidBrush.text.light") Then tb.Foreground = FindResource("theme.SolidBrush.text.light")
            Else
                If Not tb.Foreground Is FindResource("theme.SolidBrush.text.dark") Then tb.Foreground = FindResource("theme.SolidBrush.text.dark")
            End If
        End Sub

        Private Sub txt_TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs) Handles txt_SearchEquipment.TextChanged, txt_SearchAirline.TextChanged, txt_SearchAirport.TextChanged
            ' sender arrives as Object and is converted to TextBox for the call. Each of the three
            ' boxes is recoloured on its own edits only.
            change_text_foreground(sender)
        End Sub

    End Class

    #End Region
End Namespace

#End Region
