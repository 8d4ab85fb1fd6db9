' WPF binding converters that turn view-model values into visibility, brushes, booleans and
' display strings, and a few of them back again. Three of them test a bound enum against a member
' name passed as the converter parameter, which suits radio-style choices; two format a location's
' latitude or longitude as degrees, minutes and seconds; two multi-value converters derive a range
' label and an opacity from several bound inputs. Every Convert method catches all exceptions, and
' all but InverseBooleanConverter then return Nothing, so bad input shows as an empty binding. The
' ConvertBack methods that have no Try let their exceptions reach the binding engine.
Option Compare Text
Option Explicit On
Option Infer On

Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows
Imports System.Windows.Media
Imports AviationMath

Namespace Converters
    Public Class InverseVisibleConverter
        Implements IValueConverter

        ''' <summary>
        ''' Hides the element when the bound value is True and shows it otherwise. The comparison is
        ''' late-bound because value is an Object, so a value that cannot be compared with a Boolean
        ''' throws, is caught, and gives Nothing.
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, cultureInfo As CultureInfo) As Object Implements IValueConverter.Convert

            Try
                If value = True Then
                    ' Hidden, unlike Collapsed, keeps the element's layout space.
                    Return Visibility.Hidden
                Else
                    Return Visibility.Visible
                End If

            Catch ex As Exception

            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Visible maps back to False; any other value, including Hidden and Collapsed, maps to
        ''' True.
        ''' </summary>
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, cultureInfo As CultureInfo) As Object Implements IValueConverter.ConvertBack
            If value = Visibility.Visible Then Return False
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Spreads text out by putting a space after every character and turning each whitespace
    ''' character into three spaces, and ConvertBack undoes this. For example, "AB C" becomes "A B
    ''' C ", with four spaces between B and C, and converting that back yields "AB C".
    ''' </summary>
    Public Class ExpndedTextConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

            Try
                Dim str As String = TryCast(value, String)
                Dim modify As String = String.Empty

                ' Null or non-string input gives an empty string, not Nothing.
                If Not str Is Nothing Then
                    Dim c As Char
                    For Each c In str
                        If Char.IsWhiteSpace(c) Then ' if whitespace add three spaces and ignore the char
                            modify &= "   "
                        Else
                            modify &= c & " "
                        End If
                    Next
                End If
                Return modify
            Catch ex As Exception

            End Try
            Return Nothing
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Try
                Dim str As String = TryCast(value, String)
                Dim modify As String = String.Empty

                If Not str Is Nothing Then
                    ' Three-space runs mark the original whitespace, so they are parked as null
                    ' characters while the single separator spaces are stripped. In a four-space
                    ' run, the first three become the marker and the leftover separator is
                    ' removed. Whitespace other than a plain space comes back as a space.
                    modify = Replace(str, "   ", vbNullChar)
                    modify = Replace(modify, " ", "")
                    modify = Replace(modify, vbNullChar, " ")
                End If
                ' Trim also drops any whitespace that stood at the start or end of the original
                ' text.
                Return modify.Trim
            Catch ex As Exception

            End Try
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Returns a Boolean that says whether the bound enum value is the member named by the
    ''' converter parameter. ConvertBack returns the parameter's member, parsed into the binding's
    ''' target type, whatever value it receives.
    ''' </summary>
    Public Class GraphModeConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Try

                Dim modeStr As String = TryCast(parameter, String)
                If modeStr Is Nothing Then
                    Return DependencyProperty.UnsetValue
                End If

                ' A value that is not a defined member of its own enum type, such as an
                ' out-of-range number, gives UnsetValue. A Nothing value throws at GetType and is
                ' caught, giving Nothing.
                If [Enum].IsDefined(value.[GetType](), value) = False Then
                    Return DependencyProperty.UnsetValue
                End If
                ' Enum.Parse is case-sensitive here and also accepts numeric strings. An unknown
                ' name throws, and the method then returns Nothing.
                Dim newTarget As Object = [Enum].Parse(value.[GetType](), modeStr)
                Return newTarget.Equals(value)
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Dim modeStr As String = TryCast(parameter, String)
            If modeStr Is Nothing Then
                Return DependencyProperty.UnsetValue
            End If
            ' With no Try here, a parameter that names no member of targetType throws to the
            ' caller.
            Return [Enum].Parse(targetType, modeStr)
        End Function
    End Class

    ''' <summary>
    ''' Uses the same parameter match as GraphModeConverter but returns a brush: dark grey
    ''' (45,45,45) for the matching member, and light grey (190,190,190) for other members, a
    ''' missing parameter or an undefined value.
    ''' </summary>
    Public Class MapModeConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Try
                Dim modeStr As String = TryCast(parameter, String)
                If modeStr Is Nothing Then
                    Return New SolidColorBrush(Color.FromRgb(190, 190, 190))
                End If

                If [Enum].IsDefined(value.[GetType](), value) = False Then
                    Return New SolidColorBrush(Color.FromRgb(190, 190, 190))
                End If

                Dim ParameterValue As Object = [Enum].Parse(value.[GetType](), modeStr)

                ' The = operator on two Objects is late-bound, so two members of the same enum
                ' compare by their underlying values.
                If ParameterValue = value Then
                    Return New SolidColorBrush(Color.FromRgb(45, 45, 45))
                End If

                Return New SolidColorBrush(Color.FromRgb(190, 190, 190))
            Catch ex As Exception

            End Try
            Return Nothing
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Dim modeStr As String = TryCast(parameter, String)
            If modeStr Is Nothing Then
                Return DependencyProperty.UnsetValue
            End If
            Return [Enum].Parse(targetType, modeStr)
        End Function
    End Class

    ''' <summary>
    ''' Uses the same match again, showing the element only when the bound enum equals the
    ''' parameter's member.
    ''' </summary>
    Public Class DataModeConverter
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Try
                Dim modeStr As String = TryCast(parameter, String)
                If modeStr Is Nothing Then
                    Return Visibility.Hidden
                End If

                If [Enum].IsDefined(value.[GetType](), value) = False Then
                    Return Visibility.Hidden
                End If

                Dim ParameterValue = [Enum].Parse(value.[GetType](), modeStr)

                If ParameterValue = value Then
                    Return Visibility.Visible
                End If

                Return Visibility.Hidden
            Catch ex As Exception

            End Try
            Return Nothing
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Dim modeStr As String = TryCast(parameter, String)
            If modeStr Is Nothing Then
                Return DependencyProperty.UnsetValue
            End If
            Return [Enum].Parse(targetType, modeStr)
        End Function
    End Class

    ''' <summary>
    ''' Formats decimal degrees; Fix truncates the degrees and minutes. Zero counts as N. For
    ''' example, -33.8688 gives S 33° 52' 07.68".
    ''' </summary>
    Public Class LatitudeToStringConverter : Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

            Try

                ' A value that is not a Location skips the formatting and returns Nothing.
                Dim loc As Location = TryCast(value, Location)
                Dim lat As Double

                If Not loc Is Nothing Then

                    Dim latDir As String
                    Dim latDeg, latMin As Integer
                    Dim latSec As Double
                    lat = loc.Lat
                    latDir = CType(IIf(lat >= 0, "N", "S"), String)
                    ' The hemisphere is read before Abs, so every part below is non-negative and
                    ' Fix acts as a floor. The seconds come from the remaining fraction of
                    ' minutes, not from rounded minutes.
                    lat = Math.Abs(lat)
                    latDeg = Fix(lat)
                    latMin = Fix((lat - latDeg) * 60)
                    latSec = ((lat - latDeg) * 60 - latMin) * 60

                    ' Chr(176) is the degree sign, and the doubled quote emits one double-quote
                    ' character as the seconds mark. ToString without a provider uses the current
                    ' culture, so the seconds' decimal separator can vary.
                    Dim latString As String = latDir & " " & latDeg.ToString("##0") & Chr(176) & " " & latMin.ToString("00") & "' " & latSec.ToString("00.00") & """"
                    Return latString
                End If

            Catch ex As Exception

            End Try
            Return Nothing

        End Function

        ''' <summary>
        ''' One-way only: nothing is parsed back.
        ''' </summary>
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Same scheme for longitude, with zero counting as E. For example, 151.2093 gives E 151° 12'
    ''' 33.48".
    ''' </summary>
    Public Class LongitudeToStringConverter : Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

            Try

                ' A non-Location value returns Nothing, as in the latitude converter.
                Dim loc As Location = TryCast(value, Location)
                Dim lon As Double

                If Not loc Is Nothing Then

                    Dim lonDir As String
                    Dim lonDeg, lonMin As Integer
                    Dim lonSec As Double
                    lon = loc.Lon
                    lonDir = CType(IIf(lon >= 0, "E", "W"), String)
                    lon = Math.Abs(lon)
                    lonDeg = Fix(lon)
                    lonMin = Fix((lon - lonDeg) * 60)
                    lonSec = ((lon - lonDeg) * 60 - lonMin) * 60

                    Dim lonString As String = lonDir & " " & lonDeg.ToString("##0") & Chr(176) & " " & lonMin.ToString("00") & "' " & lonSec.ToString("00.00") & """"
                    Return lonString
                End If

            Catch ex As Exception

            End Try

            Return Nothing

        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Builds a distance label from a zoom index and a size by scaling the width by 21600 over a
    ''' per-index divisor, then cutting the result down to whole hundreds.
    ''' </summary>
    Public Class RangeConverter : Implements IMultiValueConverter


        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert

            Try

                ' values(0) goes through CStr and Integer.Parse, so it may arrive as a number or a
                ' string. values(1) must be a System.Drawing.Size, not a WPF Size, or the cast
                ' throws and Nothing is returned.
                Dim index As Integer = Integer.Parse(CStr(values(0)))
                Dim minVal As Integer = 0
                Dim wh As System.Drawing.Size = DirectCast(values(1), System.Drawing.Size)
                ' Index 0, 1 and 2 map to 2700, 5400 and 10800. Any other index, negative ones
                ' included, uses 21600, which leaves the width unscaled.
                Select Case index
                    Case 0
                        minVal = 2700
                    Case 1
                        minVal = 5400
                    Case 2
                        minVal = 10800
                    Case Else
                        minVal = 21600
                End Select

                ' Index 1 and width 500 give 500 * 21600 / 5400 = 2000, shown as "2000 nm". Index
                ' 0 and width 333 give 2664, which the next line turns into 2600.
                Dim new_diameter As Double = wh.Width * 21600 / minVal
                new_diameter = CLng(new_diameter) \ 100 * 100
                Dim output = new_diameter.ToString & " nm"

                Return output
            Catch ex As Exception

            End Try
            Return Nothing
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Return Nothing
        End Function
    End Class


    ''' <summary>
    ''' Maps a position within a min-to-max range to an opacity scaled by a maximum, optionally
    ''' inverted.
    ''' </summary>
    Public Class SliderOpacityConverter : Implements IMultiValueConverter

        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert

            Try
                ' Each of the first four values passes through CStr and Double.Parse in the
                ' current culture.
                Dim width As Double = Double.Parse(CStr(values(0))) ' actual width
                Dim min As Double = Double.Parse(CStr(values(1))) ' minimum
                Dim max As Double = Double.Parse(CStr(values(2))) ' maximum
                Dim maxOpacity As Double = Double.Parse(CStr(values(3))) ' max Opacity
                Dim inverse As Boolean = CType(values(4), Boolean) ' inverse? 

                Dim binding As Double
                ' With width 150, min 100, max 200 and maxOpacity 0.8, the result is 50 / 100 *
                ' 0.8 = 0.4, or 0.6 when inverted.
                Dim theRange As Double = max - min
                binding = width - min

                ' A width equal to min skips the division and yields 0, or 1 when inverted.
                If binding <> 0 Then
                    Dim opacity As Double = binding / theRange * maxOpacity
                    ' The cap at 1 covers a maxOpacity above 1, a width past max, and equal min
                    ' and max with a width above them, where the Double division gives Infinity.
                    opacity = Math.Min(1.0, opacity)
                    If inverse Then
                        Return 1.0 - opacity
                    Else
                        Return opacity
                    End If

                End If

                If inverse Then Return 1.0
                Return 0.0

            Catch ex As Exception

            End Try
            Return Nothing
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
            Return Nothing
        End Function
    End Class


    Public Class InverseBooleanConverter
        Implements IValueConverter

        ''' <summary>
        ''' Negates a Boolean. Any exception, such as a value that cannot compare with True, yields
        ''' True rather than Nothing.
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, cultureInfo As CultureInfo) As Object Implements IValueConverter.Convert

            Try
                If value = True Then
                    Return False
                Else
                    Return True
                End If

            Catch ex As Exception

            End Try
            Return True
        End Function

        ''' <summary>
        ''' Only False turns into True; every other value gives False.
        ''' </summary>
        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, cultureInfo As CultureInfo) As Object Implements IValueConverter.ConvertBack
            If value = False Then Return True
            Return False
        End Function
    End Class

End Namespace
