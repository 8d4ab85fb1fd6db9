' Multi-binding converters for schedule display, all one-way. DayConverter and ShortDayConverter
' map a day number (0 for Monday through 5 for Saturday, any other number for Sunday) to a full
' English name or to a text from a language_settings object. TimeConverter, ZuluToLocalConverter
' and CurTimeConverter format a time as "h:mm" in 24-hour mode, or add "a" or "p" in 12-hour mode,
' showing hour 0 as 12 with "a" and hour 12 with "p". The first two take Integer minutes,
' ZuluToLocalConverter after adding an offset; CurTimeConverter takes a TimeSpan. Each Convert
' returns Nothing on any exception.
Imports System.Windows
Imports System.Windows.Data

Namespace Converters
Public Class DayConverter
    Implements IMultiValueConverter
    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        Try
            Dim sep As String
            Dim day As Integer
            ' values(0) must convert with CInt; a missing element or a non-numeric value throws,
            ' and the Catch returns Nothing.
            day = CInt(values(0))
            sep = String.Empty
            Select Case day
                Case 0 : sep = "Mon|Monday"
                Case 1 : sep = "Tue|Tuesday"
                Case 2 : sep = "Wed|Wednesday"
                Case 3 : sep = "Thu|Thursday"
                Case 4 : sep = "Fri|Friday"
                Case 5 : sep = "Sat|Saturday"
                ' Case Else catches 6 and also any out-of-range number, negative or above 6, so
                ' all of these show as Sunday.
                Case Else : sep = "Sun|Sunday"
            End Select

            Dim tmp() As String
            tmp = sep.Split("|")

            ' Each entry is "short|long", and index 1 is the full name, so day 2 gives
            ' "Wednesday".
            Return tmp(1)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function ConvertBack(ByVal value As System.Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        'do not need to convert back
        Return Nothing
    End Function
End Class


Public Class ShortDayConverter
    Implements IMultiValueConverter
    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        Try
            Dim day As Integer
            Dim lang As DataContainers.UI.language_settings

            day = CInt(values(0))
            ' The second binding value must be a language_settings object or Nothing. Any other
            ' type fails this assignment, and the method returns Nothing.
            lang = values(1)

            If lang IsNot Nothing Then
                Dim txt As String
                txt = String.Empty
                ' Same day numbering as DayConverter, including Sunday for every out-of-range
                ' number.
                Select Case day
                    Case 0 : txt = lang.day_mon
                    Case 1 : txt = lang.day_tue
                    Case 2 : txt = lang.day_wed
                    Case 3 : txt = lang.day_thu
                    Case 4 : txt = lang.day_fri
                    Case 5 : txt = lang.day_sat
                    Case Else : txt = lang.day_sun
                End Select

                Return txt
            Else
                ' With no language object the result is an empty string, unlike the Nothing
                ' returned on errors.
                Return String.Empty
            End If

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function ConvertBack(ByVal value As System.Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        'do not need to convert back
        Return Nothing
    End Function
End Class


Public Class TimeConverter
    Implements IMultiValueConverter
    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        Try
            Dim time As Integer
            Dim minutes As Integer
            Dim timeString As Integer
            Dim use24H As Boolean
            Dim output As String
            time = CInt(values(0))
            use24H = CBool(values(1))

            'Note: no time should go above 1440, but in case it does, lets take care of it here

            Do While time > 1440
                time = time - 1440
            Loop

            ' Here minutes holds whole hours and timeString the leftover minutes, so 810 gives 13
            ' and 30. The loop above only reduces values over 1440, so 1440 itself reaches here as
            ' hour 24, while zero and negative values pass through unchanged.
            minutes = Fix(time / 60)
            timeString = time - (minutes * 60)

            ' 810 formats as "13:30" here and as "1:30p" in the 12-hour branch; the minutes part
            ' always shows two digits.
            If use24H = True Then
                output = minutes.ToString & ":" & timeString.ToString("00")
            Else
                'grab whether day or night
                '12-1159am
                '12-1259pm
                Dim suffix As String
                suffix = "a"
                ' Hours 13 to 23 drop by 12 and take "p", while hour 24, which comes only from
                ' exactly 1440, shows as "12:00a".
                If minutes >= 13 Then
                    If minutes = 24 Then
                        suffix = "a"
                        minutes = 12
                    Else
                        suffix = "p"
                        minutes = minutes - 12
                    End If
                Else
                    ' Hour 0 becomes 12 with "a", and hour 12 keeps its number with "p". This
                    ' gives "12:00a" for midnight and "12:00p" for noon, while hours 1 to 11 keep
                    ' "a".
                    If minutes = 0 Then
                        suffix = "a"
                        minutes = 12
                    ElseIf minutes = 12 Then
                        suffix = "p"
                    End If
                End If

                output = minutes.ToString & ":" & timeString.ToString("00") & suffix
            End If

            Return output
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function ConvertBack(ByVal value As System.Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        'do not need to convert back
        Return Nothing
    End Function
End Class


Public Class ZuluToLocalConverter
    Implements IMultiValueConverter
    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        Try
            Dim time As Integer
            Dim offset As Integer
            Dim minutes As Integer
            Dim timeString As Integer
            Dim use24H As Boolean
            Dim output As String
            ' values(0) is the time in minutes, values(1) is the offset in minutes added to it,
            ' and values(2) is the 24-hour flag.
            time = CInt(values(0))
            offset = CInt(values(1))
            use24H = CBool(values(2))

            'Note: we need to adjust the time by shifting the time by the offset specified in the zone settings
            time = time + offset

            ' The sum is wrapped once by a week of minutes (10080), so a result within a week
            ' either side lands in 0 to 10079. A sum further out stays out of range.
            If time < 0 Then
                time = time + (60 * 24 * 7)
            ElseIf time > (60 * 24 * 7) - 1 Then
                time = time - (60 * 24 * 7)
            End If

            ' The time is then reduced to within a day. For example, time 30 with offset -300
            ' gives -270, then 9810, then 1170, which shows as "19:30" or "7:30p".
            Do While time > 1440
                time = time - 1440
            Loop

            minutes = Fix(time / 60)
            timeString = time - (minutes * 60)

            If use24H = True Then
                output = minutes.ToString & ":" & timeString.ToString("00")
            Else
                'grab whether day or night
                '12-1159am
                '12-1259pm
                Dim suffix As String
                suffix = "a"
                If minutes >= 13 Then
                    If minutes = 24 Then
                        suffix = "a"
                        minutes = 12
                    Else
                        suffix = "p"
                        minutes = minutes - 12
                    End If
                Else
                    If minutes = 0 Then
                        suffix = "a"
                        minutes = 12
                    ElseIf minutes = 12 Then
                        suffix = "p"
                    End If
                End If

                output = minutes.ToString & ":" & timeString.ToString("00") & suffix
            End If

            Return output
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function ConvertBack(ByVal value As System.Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        'do not need to convert back
        Return Nothing
    End Function
End Class

Public Class CurTimeConverter
    Implements IMultiValueConverter
    Public Function Convert(ByVal values() As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        Try
            Dim curtime As TimeSpan
            ' values(0) must be a boxed TimeSpan; any other type throws, and the method returns
            ' Nothing. Only Hours and Minutes are read, so days and seconds are ignored and
            ' 1.14:05:30 shows as "14:05" or "2:05p".
            curtime = CType(values(0), TimeSpan)

            Dim hour, minute As Integer
            Dim use24H As Boolean
            Dim output As String
            use24H = CBool(values(1))

            hour = curtime.Hours
            minute = curtime.Minutes

            If use24H = True Then
                output = hour.ToString & ":" & minute.ToString("00")
            Else
                'grab whether day or night
                '12-1159am
                '12-1259pm
                Dim suffix As String
                suffix = "a"
                If hour >= 13 Then
                    If hour = 24 Then
                        suffix = "a"
                        hour = 12
                    Else
                        suffix = "p"
                        hour = hour - 12
                    End If
                Else
                    If hour = 0 Then
                        suffix = "a"
                        hour = 12
                    ElseIf hour = 12 Then
                        suffix = "p"
                    End If
                End If

                output = hour.ToString & ":" & minute.ToString("00") & suffix
                ' This checks curtime.Hours because hour has already been remapped to 12. In
                ' 12-hour mode an exact zero time shows "--:--", while 24-hour mode shows "0:00".
                If curtime.Hours = 0 And minute = 0 Then output = "--:--"
            End If

            Return output
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function ConvertBack(ByVal value As System.Object, ByVal targetTypes() As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        'do not need to convert back
        Return Nothing
    End Function
End Class
End Namespace
