' Turns the hour digit yellow while the pointer is over the control and white once it leaves.
' Mouse-wheel turns go to the data context's fv.adjustHour command. The Initialized handler builds
' both brushes once, and the hover handlers reuse them.
Imports System.Windows
Imports System.Windows.Media

Namespace UserControl
Public Class hourSelect
    Dim whiteBrush As SolidColorBrush
    Dim yellowBrush As SolidColorBrush

    Private Sub hourSelect_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        Try
            ' FindResource throws if a key is missing. The Catch then gives both brushes fixed
            ' fallback colours, even if the first key was found.
            yellowBrush = New SolidColorBrush(FindResource("theme.color.yellow.normal"))
            whiteBrush = New SolidColorBrush(FindResource("theme.color.white.normal"))
        Catch ex As Exception
            yellowBrush = New SolidColorBrush(Color.FromArgb(255, 200, 196, 0))
            whiteBrush = New SolidColorBrush(Color.FromArgb(255, 255, 255, 255))

        End Try
    End Sub

    Private Sub hourSelect_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles Me.MouseEnter
        If txtDigit.Foreground IsNot yellowBrush Then txtDigit.Foreground = yellowBrush
    End Sub

    Private Sub hourSelect_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles Me.MouseLeave
        If txtDigit.Foreground IsNot whiteBrush Then txtDigit.Foreground = whiteBrush
    End Sub

    Private Sub hourSelect_MouseWheel(sender As Object, e As Input.MouseWheelEventArgs) Handles Me.MouseWheel
        ' This call is late-bound, so the DataContext must expose fv.adjustHour at run time. The
        ' raw Delta carries the direction, for example -120 for one notch down.
        Me.DataContext.fv.adjustHour.Execute(e.Delta)
    End Sub
End Class
End Namespace
