' Derives an opacity from where a value sits on a slider. The five bound values are the position,
' the slider's bottom and top, a scale factor, and a flag that inverts the result so the bottom
' end is opaque.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converters
Public Class SliderOpacityConverter
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Try
            Dim Lat As Double = Double.Parse(values(0))
            Dim SliderBottom As Double = Double.Parse(values(1))
            Dim SliderTop As Double = Double.Parse(values(2))
            Dim MaxValue As Double = Double.Parse(values(3))
            Dim OpaqueBottom As Boolean = values(4)
            Dim SliderHeight As Double = SliderTop - SliderBottom
            Dim LineHeight As Double = Lat - SliderBottom
            Dim value As Double
            ' A position exactly at the bottom skips the division and returns the end value
            ' straight away: 1 when the bottom is opaque, otherwise 0.
            If LineHeight <> 0 Then
                ' With bottom 0, top 100, scale 2 and position 25, the opacity is 25 / 100 × 2 =
                ' 0.5; anything above 1 is capped at 1 before the optional inversion.
                Dim opacityPercent As Double = LineHeight / SliderHeight * MaxValue
                value = Math.Min(1, opacityPercent)
                If OpaqueBottom Then
                    Return 1 - value
                Else
                    Return value
                End If
            Else
                If OpaqueBottom Then Return 1.0 Else Return 0.0
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
End Namespace
