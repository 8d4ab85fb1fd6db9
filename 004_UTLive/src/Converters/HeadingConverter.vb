' One-way converter that shows a heading with one decimal place and a trailing Chr(176). It shows
' "---" when the value is negative or not numeric.
Imports System.Windows
Imports System.Windows.Data

Namespace Converters
Public Class HeadingConverter
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Try
            If IsNumeric(value) Then
                Dim num As Double
                num = CDbl(value)
                If num >= 0 Then
                    ' "##0.0" keeps at least one integer digit and exactly one decimal, so 270
                    ' gives "270.0" and 7.5 gives "7.5" before the suffix.
                    Return num.ToString("##0.0") & Chr(176)
                Else
                    Return "---"
                End If
            Else
                Return "---"
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Function ConvertBack(ByVal value As System.Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        'do not need to convert back
        Return Nothing
    End Function
End Class
End Namespace
