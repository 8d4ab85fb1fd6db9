' Two converters that turn a Boolean flag into a fixed word for display: CityTypeConverter picks
' "origin" or "destination", and TimeTypeConverter picks "arrives" or "departs". Any value not
' equal to True gives the second word, and a value that can't be compared yields Nothing. Both
' ConvertBack methods read the value as an integer, returning 0 for an empty string.
Imports System.Windows
Imports System.Windows.Data

Namespace Converters
Public Class CityTypeConverter
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Try
            If value = True Then
                Return "origin"
            Else
                Return "destination"
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Function ConvertBack(ByVal value As System.Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' There is no Try here, so a Nothing value, or text that CInt can't parse, raises its
        ' exception to the caller.
        If value.ToString.Length = 0 Then
            Return 0
        End If
        Return CInt(value)
    End Function
End Class


Public Class TimeTypeConverter
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Try
            If value = True Then
                Return "arrives"
            Else
                Return "departs"
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Function ConvertBack(ByVal value As System.Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Same rule as CityTypeConverter.ConvertBack: empty text becomes 0, and anything else must
        ' convert with CInt.
        If value.ToString.Length = 0 Then
            Return 0
        End If
        Return CInt(value)
    End Function
End Class
End Namespace
