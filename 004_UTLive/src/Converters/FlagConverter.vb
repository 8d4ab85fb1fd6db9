' One-way converter that maps a code string to a flag bitmap among the assembly's Images/Flags
' resources. An empty code falls back to the XXX image.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media.Imaging

Namespace Converters
Public Class FlagConverter
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Try

            Dim val As String
            Dim img_address As String

            val = CStr(value)
            ' VB string equality treats Nothing as empty, so a null value also falls back to
            ' "XXX".
            If val = String.Empty Then val = "XXX"

            img_address = "/UTLive;component/Images/Flags/{0}.png"
            img_address = String.Format(img_address, val)

            ' This builds a relative pack path such as "/UTLive;component/Images/Flags/GBR.png".
            ' Any creation error is swallowed and Nothing is returned.
            Return New BitmapImage(New Uri(img_address, UriKind.Relative))
        Catch ex As Exception
        End Try

        Return Nothing
    End Function

    Public Function ConvertBack(ByVal value As System.Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
End Namespace
