' Turns five hotkey text boxes into key-capture fields. A key press is rewritten as text such as
' "ctrl+shift+5", and every other key and text event is swallowed, so each box shows only what the
' capture handler writes. Two helper handlers make a box select its whole text and take focus on
' the first mouse click.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input

Namespace UserControl
Partial Public Class traffic_Shortcuts
    Inherits System.Windows.Controls.UserControl

    Private Sub SelectTextBox(sender As Object, e As RoutedEventArgs)
        Dim tb As TextBox = CType(sender, TextBox)
        If Not tb Is Nothing Then
            tb.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' A click on an unfocused box is marked handled and only gives it focus, so that click does
    ''' not place the caret.
    ''' </summary>
    Private Sub SelectivelyIgnoreMouseButton(sender As Object, e As MouseButtonEventArgs)
        Dim tb As TextBox = CType(sender, TextBox)

        If Not tb Is Nothing Then
            If Not tb.IsFocused Then
                e.Handled = True
                tb.Focus()
            End If
        End If
    End Sub

    Private Sub txt_hk_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles txt_hkToggle.PreviewKeyDown, txt_hkApproach.PreviewKeyDown, txt_hkReset.PreviewKeyDown, txt_hkIncrease.PreviewKeyDown, txt_hkDecrease.PreviewKeyDown
        Dim tb As TextBox = CType(sender, TextBox)
        If Not tb Is Nothing Then
            Dim kc As Forms.KeysConverter = New Forms.KeysConverter
            Dim keystr, newKeystr As String

            ' With Alt held, WPF reports Key.System and puts the real key in SystemKey, so Alt+F
            ' gives F rather than System.
            keystr = kc.ConvertToString(If(e.Key = Key.System, e.SystemKey, e.Key))
            newKeystr = String.Empty

            ' Modifiers are always written in the order ctrl, alt, shift, joined by plus signs,
            ' whatever order they were pressed in.
            If (e.KeyboardDevice.Modifiers And ModifierKeys.Control) <> 0 Then
                newKeystr = "ctrl"
            End If

            If (e.KeyboardDevice.Modifiers And ModifierKeys.Alt) <> 0 Then
                newKeystr = newKeystr & IIf(newKeystr = String.Empty, "alt", "+alt")
            End If

            If (e.KeyboardDevice.Modifiers And ModifierKeys.Shift) <> 0 Then
                newKeystr = newKeystr & IIf(newKeystr = String.Empty, "shift", "+shift")
            End If

            ' Pressing a modifier alone exits without touching the text, so the box keeps its old
            ' value until a non-modifier key arrives.
            Select Case keystr.ToLower
                Case "rightshift", "leftshift"
                    Exit Sub
                Case "rightctrl", "leftctrl"
                    Exit Sub
                Case "rightalt", "leftalt"
                    Exit Sub
                Case "system"
                    Exit Sub
                Case Else
                    Try
                        Dim keycode As Forms.Keys
                        Dim keyvalue As Integer
                        keycode = CInt(kc.ConvertFrom(keystr))
                        keyvalue = CInt(keycode)
                        ' Digits and letters map to their character: D5 parses to Keys code 53, so
                        ' Ctrl+Shift+5 becomes ctrl+shift+5. Other keys keep their name, so
                        ' Ctrl+F1 becomes ctrl+F1.
                        Select Case keyvalue
                            Case 48 To 57, 65 To 90 '0-9 & A-Z Keys
                                newKeystr = newKeystr & IIf(newKeystr = String.Empty, Chr(keyvalue), "+" & Chr(keyvalue))
                            Case Else
                                newKeystr = newKeystr & IIf(newKeystr = String.Empty, keystr, "+" & keystr)
                        End Select
                        tb.Text = newKeystr
                        Exit Sub
                    Catch ex As Exception
                        newKeystr = String.Empty
                        tb.Text = String.Empty
                    Finally
                End Try
            End Select
        End If
    End Sub

    Private Sub txt_hk_PreviewKeyUp(sender As Object, e As Input.KeyEventArgs) Handles txt_hkToggle.PreviewKeyUp, txt_hkApproach.PreviewKeyUp, txt_hkReset.PreviewKeyUp, txt_hkIncrease.PreviewKeyUp, txt_hkDecrease.PreviewKeyUp
        e.Handled = True
    End Sub

    Private Sub txt_hk_KeyUpDown(sender As Object, e As Input.KeyEventArgs) Handles txt_hkToggle.KeyDown, txt_hkToggle.KeyUp, txt_hkApproach.KeyDown, txt_hkApproach.KeyUp, txt_hkReset.KeyDown, txt_hkReset.KeyUp, txt_hkIncrease.KeyDown, txt_hkIncrease.KeyUp, txt_hkDecrease.KeyDown, txt_hkDecrease.KeyUp
        e.Handled = True
    End Sub

    ''' <summary>
    ''' With key and text events all marked handled, typed characters never reach the box, and its
    ''' text comes only from txt_hk_KeyDown.
    ''' </summary>
    Private Sub txt_hk_TextInput(sender As Object, e As Input.TextCompositionEventArgs) Handles txt_hkToggle.TextInput, txt_hkApproach.TextInput, txt_hkReset.TextInput, txt_hkIncrease.TextInput, txt_hkDecrease.TextInput
        e.Handled = True
    End Sub
End Class
End Namespace
