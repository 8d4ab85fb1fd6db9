' Turns an enum binding into a Boolean for checkable controls: Convert yields True when the bound
' enum equals the member named by the converter parameter, and ConvertBack writes that member back
' only when the control reports True.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converters
Public Class GraphModeConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Try
            Dim stringValue As String = TryCast(parameter, String)
            If stringValue Is Nothing Then Return DependencyProperty.UnsetValue
            If Not [Enum].IsDefined(value.GetType(), value) Then Return DependencyProperty.UnsetValue
            Dim parameterValue As Object = [Enum].Parse(value.GetType(), stringValue)
            Return parameterValue.Equals(value)
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim strString As String = TryCast(parameter, String)
        If strString Is Nothing Then Return DependencyProperty.UnsetValue
        ' True.Equals rejects both False and Nothing, and Binding.DoNothing then leaves the source
        ' unchanged, so unchecking one option never overwrites the chosen mode.
        If Not True.Equals(value) Then Return Binding.DoNothing
        Return [Enum].Parse(targetType, strString)
    End Function
End Class
End Namespace
