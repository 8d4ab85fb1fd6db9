Namespace UI
''' <summary>
''' What the drawing controls share: the typefaces, the folder of the program's images, and one set
''' of pens and brushes.
''' </summary>
Public Class variables
    Public Property NormalTypeFace As New Typeface(New FontFamily("Segoe UI"), FontStyles.Normal, FontWeights.Normal, FontStretches.Normal)
    Public Property ItalicTypeFace As New Typeface(New FontFamily("Segoe UI"), FontStyles.Italic, FontWeights.Normal, FontStretches.Normal)
    Public Property SemiBoldTypeFace As New Typeface(New FontFamily("Segoe UI"), FontStyles.Normal, FontWeights.SemiBold, FontStretches.Normal)
    Public Property BoldTypeFace As New Typeface(New FontFamily("Segoe UI"), FontStyles.Normal, FontWeights.Bold, FontStretches.Normal)
    Public Property fvNormalTypeFace As New Typeface(New FontFamily("Segoe UI"), FontStyles.Normal, FontWeights.Normal, FontStretches.Condensed)
    Public Property fvItalicTypeFace As New Typeface(New FontFamily("Segoe UI"), FontStyles.Italic, FontWeights.Normal, FontStretches.Condensed)
    Public Property fvSemiBoldTypeFace As New Typeface(New FontFamily("Segoe UI"), FontStyles.Normal, FontWeights.SemiBold, FontStretches.Condensed)
    ''' <summary>
    ''' The Imagery folder beside the program (flags under Imagery\Flags).
    ''' </summary>
    Public Property ImageDirectory As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Imagery")
    Public Property utlPens As New drawing_objects.DrawingPens
    Public Property utlBrushes As New drawing_objects.DrawingBrushes
End Class
End Namespace
