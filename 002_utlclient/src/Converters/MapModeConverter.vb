' Colours a control by whether the bound enum matches the member named in the converter parameter:
' a dark grey brush for a match and a light grey one otherwise, while ConvertBack parses the
' parameter into the target enum type.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Namespace Converters
Public Class MapModeConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Try
            Dim stringValue As String = TryCast(parameter, String)
            If stringValue Is Nothing Then Return New SolidColorBrush(Color.FromRgb(190, 190, 190))
            ' A number not defined in its enum gets the light brush, but a Nothing value throws on
            ' GetType, and the catch then returns Nothing, so no brush is applied.
            If Not [Enum].IsDefined(value.GetType(), value) Then Return New SolidColorBrush(Color.FromRgb(190, 190, 190))
            Dim parameterValue As Object = [Enum].Parse(value.GetType(), stringValue)
            If parameterValue = value Then
                Return New SolidColorBrush(Color.FromRgb(45, 45, 45))
            Else
                Return New SolidColorBrush(Color.FromRgb(190, 190, 190))
            End If

        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim strString As String = TryCast(parameter, String)
        If strString Is Nothing Then Return DependencyProperty.UnsetValue
        Return [Enum].Parse(targetType, strString)
    End Function
End Class
End Namespace
