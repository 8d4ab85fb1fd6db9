' Builds a range label in nautical miles for a multi-binding whose first value is a picker mode
' and whose second is the map's Size.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converters
Public Class RangeConverter
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Try
            Dim pickerMode As Integer = Integer.Parse(values(0))
            Dim mapSize As Size = values(1)
            Dim longitudeWidth As Integer = 0

            Select Case pickerMode
                Case 0
                    longitudeWidth = 2700
                Case 1
                    longitudeWidth = 5400
                Case 2
                    longitudeWidth = 10800
                Case Else
                    longitudeWidth = 21600
            End Select
            ' Each mode sets a divisor, and any mode other than 0 to 2 uses 21600, so the width
            ' passes through unchanged; mode 1 with width 540 gives 540 × 21600 / 5400 = 2160,
            ' which the integer divide and multiply cut to "2100 nm".
            Dim nm As Double = mapSize.Width * 21600 / longitudeWidth
            nm = CLng(nm) \ 100 * 100

            Dim range As String = nm.ToString + " nm"

            Return range
        Catch ex As Exception

        End Try
        Return Nothing

    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
End Namespace
