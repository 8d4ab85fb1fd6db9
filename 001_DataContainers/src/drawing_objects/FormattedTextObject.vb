Namespace drawing_objects
''' <summary>
''' Text that the statistics and flight-map controls measure and draw.
''' </summary>
Public Class FormattedTextObject
    Inherits FormattedText

    Public Sub New(ByVal text As String, ByVal face As Typeface, ByVal size As Double, ByVal color As Brush)
        MyBase.New(text, Globalization.CultureInfo.CurrentUICulture, FlowDirection.LeftToRight, face, size, color)
    End Sub

    ''' <summary>
    ''' The width of the text, trailing spaces left out.
    ''' </summary>
    Public ReadOnly Property wid As Double
        Get
            Return Width
        End Get
    End Property

    ''' <summary>
    ''' The box that the text takes when drawn at the origin.
    ''' </summary>
    Public Function GetBoundingRect() As Rect
        Return New Rect(0, 0, WidthIncludingTrailingWhitespace, Height)
    End Function
End Class
End Namespace
