' Shows txtDigit in yellow while hovered and in white otherwise, and sends each wheel turn to the
' hour adjust command of the bound data context. Both brushes are created when the control
' initializes, so the hover handlers find them already set.
Namespace UserControl
Public Class hourSelect_Large
    ''' <summary>
    ''' Brush objects are built once, so the hover checks can test identity instead of color values.
    ''' </summary>
    Private whiteBrush, yellowBrush As Windows.Media.SolidColorBrush

    Private Sub hourSelect_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        Try
            ' A missing resource key or a value that is not a Color throws, and then both brushes
            ' fall back to fixed colors.
            Me.yellowBrush = New Windows.Media.SolidColorBrush(DirectCast(Me.FindResource("theme.color.yellow.normal"), Windows.Media.Color))
            Me.whiteBrush = New Windows.Media.SolidColorBrush(DirectCast(Me.FindResource("theme.color.white.normal"), Windows.Media.Color))
        Catch ex As Exception
            'Forget the above code. We can settle using plan B to define our uncompromising brush
            Me.yellowBrush = New Windows.Media.SolidColorBrush(Windows.Media.Color.FromArgb(255, 200, 196, 0))
            Me.whiteBrush = New Windows.Media.SolidColorBrush(Windows.Media.Color.FromArgb(255, 255, 255, 255))
        End Try
    End Sub

    Private Sub hourSelect_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles Me.MouseEnter
        If Me.txtDigit.Foreground IsNot Me.yellowBrush Then Me.txtDigit.Foreground = Me.yellowBrush
    End Sub

    Private Sub hourSelect_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles Me.MouseLeave
        If Me.txtDigit.Foreground IsNot Me.whiteBrush Then Me.txtDigit.Foreground = Me.whiteBrush
    End Sub

    Private Sub hourSelect_MouseWheel(sender As Object, e As Input.MouseWheelEventArgs) Handles Me.MouseWheel
        ' Late-bound call through the Object DataContext; Delta keeps its sign, positive when the
        ' wheel turns away from the user, so the command can tell the direction.
        Me.DataContext.fv.adjustHour.Execute(e.Delta)
    End Sub

End Class
End Namespace
