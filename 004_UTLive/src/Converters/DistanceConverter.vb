' One-way converter that shows a numeric value with one decimal place, and "0.0" for anything that
' is not numeric.
Imports System.Windows
Imports System.Windows.Data

Namespace Converters
Public Class DistanceConverter
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Try
            If IsNumeric(value) Then
                ' N1 rounds to one decimal and adds group separators using the current culture, so
                ' 1234.56 shows as "1,234.6" under en-US.
                Return CDbl(value).ToString("N1")
            Else
                Return "0.0"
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
