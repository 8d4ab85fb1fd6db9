' Negates a Boolean in both directions of a binding.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Public Class InverseBooleanConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Try
            ' A value that cannot be compared with True throws, and the catch falls through to
            ' return True.
            If value = True Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception

        End Try
        Return True
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Unlike Convert there is no Try here, so a value that cannot be compared with False
        ' raises out of the converter.
        If value = False Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
End Namespace
