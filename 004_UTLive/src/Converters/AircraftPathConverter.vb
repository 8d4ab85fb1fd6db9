' Multi-binding converter that turns a full path into a relative one. It replaces the folder text
' in values(0) with "..\" wherever it occurs in the path in values(1). Any failure, such as fewer
' than two values, yields an empty string.
Imports System.Windows
Imports System.Windows.Data

Namespace Converters
Public Class AircraftPathConverter
    Implements IMultiValueConverter
    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        Try
            Dim aircraft As String
            Dim path As String

            aircraft = values(0)
            path = values(1)

            ' Every match is replaced, not just a leading one. For example, aircraft
            ' "C:\Sim\Aircraft\" and path "C:\Sim\Aircraft\jet\a.bmp" give "..\jet\a.bmp".
            Return Replace(path, aircraft, "..\")
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Function ConvertBack(ByVal value As System.Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        'do not need to convert back
        Return Nothing
    End Function
End Class
End Namespace
