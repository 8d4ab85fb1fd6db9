' Turns txtDigit yellow while the pointer is over the control and white when it leaves, and passes
' each mouse-wheel turn to the day adjust command on the bound data context. The brushes are built
' once at initialization, before any hover event.
Namespace UserControl
Public Class daySelect_Large
    ''' <summary>
    ''' Kept as fields so the same brush objects are reused, which lets the hover handlers compare
    ''' them by reference.
    ''' </summary>
    Private whiteBrush, yellowBrush As Windows.Media.SolidColorBrush

    Private Sub hourSelect_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        Try
            ' If either key is not found, or its value is not a Color, an exception sends both
            ' brushes to the fixed colors in the Catch.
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
        ' DataContext is Object, so fv.adjustDay is resolved late, at run time; the signed Delta
        ' is passed on unchanged.
        Me.DataContext.fv.adjustDay.Execute(e.Delta)
    End Sub

End Class
End Namespace
