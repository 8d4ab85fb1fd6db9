Imports System.Windows.Data

Namespace Converters
''' <summary>
''' True when an enum value is the member named by the converter parameter (an alias names its
''' member's value); a checked radio button sets that member.
''' </summary>
Public Class EnumBooleanConverter
    Implements IValueConverter
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing OrElse parameter Is Nothing Then Return False
        Return [Enum].Parse(value.GetType, CStr(parameter)).Equals(value)
    End Function

    Public Function ConvertBack(ByVal value As System.Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        If CBool(value) Then Return [Enum].Parse(targetType, CStr(parameter))
        Return Binding.DoNothing
    End Function
End Class
End Namespace
