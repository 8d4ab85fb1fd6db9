' Maps an enum value to a Visibility: Convert shows the element only when the bound enum equals
' the enum member named by the converter parameter, and ConvertBack parses that parameter name
' into a member of the target enum type.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converters
Public Class DataModeConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Try
            Dim stringValue As String = TryCast(parameter, String)
            If stringValue Is Nothing Then Return Visibility.Hidden
            ' A Nothing value throws on GetType, and an unparsable parameter throws in Enum.Parse;
            ' both reach the catch and end as Hidden.
            If Not [Enum].IsDefined(value.GetType(), value) Then Return Visibility.Hidden
            Dim parameterValue As Object = [Enum].Parse(value.GetType(), stringValue)
            If parameterValue = value Then
                Return Visibility.Visible
            Else
                Return Visibility.Hidden
            End If

        Catch ex As Exception

        End Try
        Return Visibility.Hidden
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim strString As String = TryCast(parameter, String)
        If strString Is Nothing Then Return DependencyProperty.UnsetValue
        Return [Enum].Parse(targetType, strString)
    End Function
End Class
End Namespace
