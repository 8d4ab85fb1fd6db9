' Formats the longitude of an AviationMath.Location as E or W followed by degrees, minutes and
' seconds; values that are not a Location give Nothing, and ConvertBack returns Nothing.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Public Class LongitudeToStringConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Try
            Dim loc As AviationMath.Location = TryCast(value, AviationMath.Location)
            If Not loc Is Nothing Then
                Dim lon As Double = loc.Lon
                Dim direction As String = IIf(lon >= 0, "E", "W")
                ' The direction letter is chosen before Abs, so Fix then truncates a positive
                ' number; for -122.25 the result is W 122° 15' 00.00", and "##0" prints
                ' three-digit degrees in full.
                lon = Math.Abs(lon)
                Dim degrees As Integer = Fix(lon)
                Dim minutes As Integer = Fix((lon - degrees) * 60)
                Dim seconds As Double = (((lon - degrees) * 60) - minutes) * 60
                Dim value_string As String = direction & " " & degrees.ToString("##0") & Chr(176) & " " & minutes.ToString("00") & "' " & seconds.ToString("00.00") & """"
                Return value_string
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
End Namespace
