' One-way converter that loads a bitmap from a string URI. It yields Nothing instead of raising an
' error when the image can't be made.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media.Imaging

Namespace Converters
Public Class ImageConverter
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Try
            ' The single-argument Uri constructor needs an absolute URI, so a relative path or
            ' Nothing throws and ends in the Catch below.
            Return New BitmapImage(New Uri(CType(value, String)))
        Catch ex As Exception
            ' too many drawings get wrecked, dont tell the user
            Return Nothing
        End Try
    End Function

    Public Function ConvertBack(ByVal value As System.Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
End Namespace
