' Highlights txtDigit yellow on mouse enter and restores white on leave, and forwards mouse-wheel
' input to the minute adjust command on the data context. The Initialized handler creates the two
' brushes, from theme resources or fixed fallbacks, before the hover handlers use them.
Namespace UserControl
Public Class minuteSelect
    ''' <summary>
    ''' One shared pair of brushes, compared by reference in the enter and leave handlers.
    ''' </summary>
    Private whiteBrush, yellowBrush As Windows.Media.SolidColorBrush

    Private Sub hourSelect_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        Try
            ' Either lookup can throw, and the Catch then replaces both brushes, even one already
            ' built from the theme.
            Me.yellowBrush = New Windows.Media.SolidColorBrush(DirectCast(Me.FindResource("theme.color.yellow.normal"), Windows.Media.Color))
            Me.whiteBrush = New Windows.Media.SolidColorBrush(DirectCast(Me.FindResource("theme.color.white.normal"), Windows.Media.Color))
        Catch ex As Exception
            'Forget the above code. We can settle using plan B to define our uncompromising brush
            Me.yellowBrush = New Windows.Media.SolidColorBrush(Windows.Media.Color.FromArgb(255, 200, 196, 0))
            Me.whiteBrush = New Windows.Media.SolidColorBrush(Windows.Media.Color.FromArgb(255, 255, 255, 255))
        End Try
    End Sub

    Private Sub hourSelect_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles Me.MouseEnter
        ' Assigns only when a different brush object is in place, skipping the set on a repeated
        ' enter.
        If Me.txtDigit.Foreground IsNot Me.yellowBrush Then Me.txtDigit.Foreground = Me.yellowBrush
    End Sub

    Private Sub hourSelect_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles Me.MouseLeave
        If Me.txtDigit.Foreground IsNot Me.whiteBrush Then Me.txtDigit.Foreground = Me.whiteBrush
    End Sub

    Private Sub hourSelect_MouseWheel(sender As Object, e As Input.MouseWheelEventArgs) Handles Me.MouseWheel
        ' Resolved at run time against DataContext; the wheel Delta goes to adjustMinute as is.
        Me.DataContext.fv.adjustMinute.Execute(e.Delta)
    End Sub
End Class
End Namespace
