' Formats the latitude of an AviationMath.Location as N or S followed by degrees, minutes and
' seconds with a degree sign; anything that is not a Location gives Nothing, and the conversion is
' one-way.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Public Class LatitudeToStringConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Try
            Dim loc As AviationMath.Location = TryCast(value, AviationMath.Location)
            If Not loc Is Nothing Then
                Dim lat As Double = loc.Lat
                Dim direction As String = IIf(lat >= 0, "N", "S")
                lat = Math.Abs(lat)
                Dim degrees As Integer = Fix(lat)
                ' Minutes and seconds come from the fractional degree: for 47.5125 the degrees are
                ' 47, 0.5125 × 60 = 30.75 gives 30 minutes, and 0.75 × 60 gives 45.00 seconds,
                ' shown as N 47° 30' 45.00".
                Dim minutes As Integer = Fix((lat - degrees) * 60)
                Dim seconds As Double = (((lat - degrees) * 60) - minutes) * 60
                Dim value_string As String = direction & " " & degrees.ToString("##0") & Chr(176) & " " & minutes.ToString("00") & "' " & seconds.ToString("00.00") & """"
                Return value_string
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        'We will never convert back from this, so just return a null value
        Return Nothing
    End Function
End Class
End Namespace
