' Computes a sun longitude from an hour of the day and a declination from the system date, and
' turns a base longitude and a declination into a list of map coordinates that trace a curve
' around the globe. slPoly samples one quarter of a great circle whose highest latitude is 90
' minus the absolute declination, then mirrors and shifts it four times to go all the way round.
' It splits the curve once where it passes 180 degrees. sunLinePoly instead lays out 89 latitudes
' from fitted polynomials along four 90-degree legs and closes the outline along a pole row. The
' class keeps no state, so each method depends only on its arguments and, for the declination, the
' system clock.
Imports System
Imports System.Collections.Generic
Imports AviationMath
Imports AviationMath.AviationMath

Namespace visualization.flightview
Public Class SunLine
    ''' <summary>
    ''' Maps the hour onto 15 degrees per hour, shifted so that hour 0 gives -180 before the sign
    ''' test below.
    ''' </summary>
    Function findSunLongitude(ByVal gmtHour As Double) As Double
        Dim tempLon As Double = 0

        tempLon = 360 * gmtHour / 24 - 180
        ' For any gmtHour below 24 the value is below 180, so the sign always flips and the result
        ' is 180 - 15 * gmtHour: hour 0 gives 180, hour 12 gives 0 and hour 18 gives -90. From
        ' hour 24 on, 15 * gmtHour - 180 is returned unchanged.
        If tempLon < 180 Then tempLon = tempLon * -1

        Return tempLon
    End Function

    ''' <summary>
    ''' Evaluates a trigonometric series in a fractional-year angle and returns degrees. The day
    ''' number comes from the current local date of the system clock, so gmtHour only places the
    ''' moment within that day. With no As clause the function returns Object holding a Double.
    ''' </summary>
    Function findSunDeclination(ByVal gmtHour As Double)
        Dim declination As Double = 0
        Dim decRad As Double = 0

        Dim gammaAngle As Double = 0
        Dim d As Double = 0


        ' The angle covers 0 to 2π over 365 days and is 0 at noon of day 1. Each hour moves it by
        ' 2π/(365·24).
        gammaAngle = 2 * Math.PI / 365 * (Now.DayOfYear - 1 + (gmtHour - 12) / 24)

        ' The series yields radians. At gammaAngle 0 only the cosine terms remain: 0.006918 -
        ' 0.399912 - 0.006758 - 0.002697 = -0.402449 rad, about -23.06 degrees after the
        ' conversion below.
        declination = 0.006918 - 0.399912 * Math.Cos(gammaAngle) + 0.070257 * Math.Sin(gammaAngle) - 0.006758 * Math.Cos(2 * gammaAngle) + 0.000907 * Math.Sin(2 * gammaAngle) - 0.002697 * Math.Cos(3 * gammaAngle) + 0.00148 * Math.Sin(3 * gammaAngle)

        declination = declination / Math.PI * 180

        Return declination
    End Function

    ''' <summary>
    ''' Works in two stages. First one quarter of a great circle is sampled into a (latitudes) and b
    ''' (longitude offsets). That quarter is then reused four times, mirrored in order and sign, at
    ''' 0, 90, 180 and 270 degrees east of baseLongitude. The result holds 4 × 361 points plus at
    ''' most two at the 180 meridian. The last point of each quarter and the first point of the next
    ''' lie at the same place.
    ''' </summary>
    Function slPoly(ByVal baseLongitude As Double, ByVal declination As Double) As List(Of sunLineCoordinates)
        Dim polygonPoints As New List(Of sunLineCoordinates)

        Dim a(), b() As Double
        Dim latitude, curLongitude As Double
        Dim index As Integer
        Dim xVector, zVector, xDistance, zDistance As Double
        Dim xFactor, zFactor, longitudeDifference, previousLatitude As Double
        Dim crossOver As Boolean

        ' r is the highest latitude the circle reaches; declination -20 gives 70.
        Dim r As Double = 90 - Math.Abs(declination)

        ' Indices 0..360 hold the 361 samples made as r2 goes from 0 to 90 in steps of 0.25.
        ReDim a(360)
        ReDim b(360)

        index = -1
        Dim radius As Double = 100

        Dim r2 As Double = 0
        Dim longitude As Double
        Do
            index = index + 1

            ' With R = radius and s = r2, the point is (R sin s, R cos s cos r, R cos s sin r),
            ' which lies on the sphere of radius R. So a = asin(cos s · sin r) and b = 90 -
            ' atan(cos r / tan s). At s = 0 this is latitude r at offset 0; at s = 90 it is
            ' latitude 0 at offset 90.
            xVector = Math.Sin(DegreesToRadians(r2)) * radius
            xDistance = Math.Cos(DegreesToRadians(r2)) * radius
            zDistance = Math.Cos(DegreesToRadians(r)) * xDistance

            ' Near s = 90, cos s leaves a tiny nonzero remainder. Kept, it could push the value
            ' under the square root just below zero, and Math.Sqrt would return NaN. With
            ' declination 0, r is 90 and this clamp zeroes zDistance at every step. b is then 90
            ' from the second sample on, and the quarter lies along a single meridian.
            If zDistance < 0.00000001 Then zDistance = 0
            zVector = Math.Sqrt(Math.Pow(radius, 2) - Math.Pow(xVector, 2) - Math.Pow(zDistance, 2))

            a(index) = RadiansToDegrees(Math.Asin(zVector / radius))

            ' At s = 0 xVector is 0, so the division is skipped and offset 0 is used, the limit of
            ' b as s approaches 0.
            If xVector = 0 Then
                b(index) = 0
            Else
                b(index) = 90 - RadiansToDegrees(Math.Atan(zDistance / xVector))
            End If

            r2 = r2 + 0.25
        Loop While r2 <= 90

        ' crossOver permits only one split at the 180 meridian for the whole curve. In both
        ' branches the quarters run eastward through offsets 0-90, 90-180, 180-270 and 270-360.
        ' For negative declination the latitudes go r, 0, -r, 0, r; zero or positive declination
        ' negates each of them.
        crossOver = False
        If declination < 0 Then
            '----------------------------------------------------
            longitude = baseLongitude
            For index = 0 To 360
                curLongitude = longitude + b(index)
                latitude = a(index)

                ' The first step past 180 is split. xFactor is the fraction of the step from the
                ' previous longitude to 180 (the ×100 and ÷100 cancel), and zFactor is the
                ' latitude interpolated there. Example: previous (10, 179) and current (12, 181)
                ' give xFactor 0.5 and zFactor 11. So (11, 180) and (11, -180) are added, and the
                ' current point becomes (12, -179).
                If curLongitude > 180 And crossOver = False Then
                    xFactor = (180 - longitudeDifference) * 100 / (curLongitude - longitudeDifference) / 100
                    zFactor = previousLatitude + (latitude - previousLatitude) * xFactor
                    polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(zFactor, 180)})
                    polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(zFactor, -180)})
                    crossOver = True
                    curLongitude = curLongitude - 360
                ElseIf curLongitude > 180 And crossOver = True Then
                    curLongitude = curLongitude - 360
                ElseIf curLongitude < -180 Then
                    curLongitude = curLongitude + 360
                End If
                polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(latitude, curLongitude)})
                ' These carry the last added point, already wrapped, into the next step and across
                ' quarter boundaries, for the interpolation above.
                longitudeDifference = curLongitude
                previousLatitude = latitude
            Next
            '----------------------------------------------------
            longitude = baseLongitude + 90
            ' A single ±360 step brings each quarter's start longitude back toward -180..180
            ' before its offsets are added.
            If longitude > 180 Then longitude = longitude - 360
            ' Runs the samples backwards and adds 90 - b, so longitude climbs from base+90 to
            ' base+180 while latitude falls from 0 to -r.
            For index = 360 To 0 Step -1
                curLongitude = longitude + (90 - b(index))
                latitude = a(index) * -1

                If curLongitude > 180 And crossOver = False Then
                    xFactor = (180 - longitudeDifference) * 100 / (curLongitude - longitudeDifference) / 100
                    zFactor = previousLatitude + (latitude - previousLatitude) * xFactor
                    polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(zFactor, 180)})
                    polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(zFactor, -180)})
                    crossOver = True
                    curLongitude = curLongitude - 360
                ElseIf curLongitude > 180 And crossOver = True Then
                    curLongitude = curLongitude - 360
                ElseIf curLongitude < -180 Then
                    curLongitude = curLongitude + 360
                End If
                polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(latitude, curLongitude)})
                longitudeDifference = curLongitude
                previousLatitude = latitude
            Next
            '----------------------------------------------------
            longitude = baseLongitude + 180
            If longitude > 180 Then longitude = longitude - 360
            ' Same order as the first quarter with latitudes negated: -r at base+180 rising to 0
            ' at base+270.
            For index = 0 To 360
                curLongitude = longitude + b(index)
                latitude = a(index) * -1

                If curLongitude > 180 And crossOver = False Then
                    xFactor = (180 - longitudeDifference) * 100 / (curLongitude - longitudeDifference) / 100
                    zFactor = previousLatitude + (latitude - previousLatitude) * xFactor
                    polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(zFactor, 180)})
                    polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(zFactor, -180)})
                    crossOver = True
                    curLongitude = curLongitude - 360
                ElseIf curLongitude > 180 And crossOver = True Then
                    curLongitude = curLongitude - 360
                ElseIf curLongitude < -180 Then
                    curLongitude = curLongitude + 360
                End If
                polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(latitude, curLongitude)})
                longitudeDifference = curLongitude
                previousLatitude = latitude
            Next
            '----------------------------------------------------
            longitude = baseLongitude - 90
            If longitude < -180 Then longitude = longitude + 360
            ' Backwards again, written from base-90: latitude rises from 0 at base+270 to r at
            ' baseLongitude, where the curve started.
            For index = 360 To 0 Step -1
                curLongitude = longitude + (90 - b(index))
                latitude = a(index)

                If curLongitude > 180 And crossOver = False Then
                    xFactor = (180 - longitudeDifference) * 100 / (curLongitude - longitudeDifference) / 100
                    zFactor = previousLatitude + (latitude - previousLatitude) * xFactor
                    polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(zFactor, 180)})
                    polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(zFactor, -180)})
                    crossOver = True
                    curLongitude = curLongitude - 360
                ElseIf curLongitude > 180 And crossOver = True Then
                    curLongitude = curLongitude - 360
                ElseIf curLongitude < -180 Then
                    curLongitude = curLongitude + 360
                End If
                polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(latitude, curLongitude)})
                longitudeDifference = curLongitude
                previousLatitude = latitude
            Next
        Else
            '----------------------------------------------------
            longitude = baseLongitude
            ' The same four quarters with every latitude negated: -r at baseLongitude, 0 at +90, r
            ' at +180, 0 at +270, and -r again at the end.
            For index = 0 To 360
                curLongitude = longitude + b(index)
                latitude = a(index) * -1

                If curLongitude > 180 And crossOver = False Then
                    xFactor = (180 - longitudeDifference) * 100 / (curLongitude - longitudeDifference) / 100
                    zFactor = previousLatitude + (latitude - previousLatitude) * xFactor
                    polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(zFactor, 180)})
                    polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(zFactor, -180)})
                    crossOver = True
                    curLongitude = curLongitude - 360
                ElseIf curLongitude > 180 And crossOver = True Then
                    curLongitude = curLongitude - 360
                ElseIf curLongitude < -180 Then
                    curLongitude = curLongitude + 360
                End If
                polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(latitude, curLongitude)})
                longitudeDifference = curLongitude
                previousLatitude = latitude
            Next
            '----------------------------------------------------
            longitude = baseLongitude + 90
            If longitude > 180 Then longitude = longitude - 360
            For index = 360 To 0 Step -1
                curLongitude = longitude + (90 - b(index))
                latitude = a(index)

                If curLongitude > 180 And crossOver = False Then
                    xFactor = (180 - longitudeDifference) * 100 / (curLongitude - longitudeDifference) / 100
                    zFactor = previousLatitude + (latitude - previousLatitude) * xFactor
                    polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(zFactor, 180)})
                    polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(zFactor, -180)})
                    crossOver = True
                    curLongitude = curLongitude - 360
                ElseIf curLongitude > 180 And crossOver = True Then
                    curLongitude = curLongitude - 360
                ElseIf curLongitude < -180 Then
                    curLongitude = curLongitude + 360
                End If
                polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(latitude, curLongitude)})
                longitudeDifference = curLongitude
                previousLatitude = latitude
            Next
            '----------------------------------------------------
            longitude = baseLongitude + 180
            If longitude > 180 Then longitude = longitude - 360
            For index = 0 To 360
                curLongitude = longitude + b(index)
                latitude = a(index)

                If curLongitude > 180 And crossOver = False Then
                    xFactor = (180 - longitudeDifference) * 100 / (curLongitude - longitudeDifference) / 100
                    zFactor = previousLatitude + (latitude - previousLatitude) * xFactor
                    polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(zFactor, 180)})
                    polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(zFactor, -180)})
                    crossOver = True
                    curLongitude = curLongitude - 360
                ElseIf curLongitude > 180 And crossOver = True Then
                    curLongitude = curLongitude - 360
                ElseIf curLongitude < -180 Then
                    curLongitude = curLongitude + 360
                End If
                polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(latitude, curLongitude)})
                longitudeDifference = curLongitude
                previousLatitude = latitude
            Next
            '----------------------------------------------------
            longitude = baseLongitude - 90
            If longitude < -180 Then longitude = longitude + 360
            For index = 360 To 0 Step -1
                curLongitude = longitude + (90 - b(index))
                latitude = a(index) * -1

                If curLongitude > 180 And crossOver = False Then
                    xFactor = (180 - longitudeDifference) * 100 / (curLongitude - longitudeDifference) / 100
                    zFactor = previousLatitude + (latitude - previousLatitude) * xFactor
                    polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(zFactor, 180)})
                    polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(zFactor, -180)})
                    crossOver = True
                    curLongitude = curLongitude - 360
                ElseIf curLongitude > 180 And crossOver = True Then
                    curLongitude = curLongitude - 360
                ElseIf curLongitude < -180 Then
                    curLongitude = curLongitude + 360
                End If
                polygonPoints.Add(New sunLineCoordinates With {.loc = New Location(latitude, curLongitude)})
                longitudeDifference = curLongitude
                previousLatitude = latitude
            Next
        End If

        Return polygonPoints
    End Function

    ''' <summary>
    ''' Builds the outline from 89 sampled latitudes instead of spherical geometry. Each latitude
    ''' blends two fitted polynomials in residual, chosen and weighted by the absolute declination.
    ''' The list is then made non-increasing. The values are laid out at one-degree steps along four
    ''' 90-degree legs, mirrored in sign and order. Each leg opens with an anchor point, and two
    ''' corner points on a pole row close the outline.
    ''' </summary>
    Function sunLinePoly(ByVal baseLongitude As Double, ByVal declination As Double) As List(Of sunLineCoordinates)
        ' t(scale - 1) holds the latitude for scale 1..89, one per degree of longitude along a
        ' leg.
        Dim t(88), residual, returnValue As Double
        Dim polygonPoints As New List(Of sunLineCoordinates)
        Dim pntLst As New List(Of sunLineCoordinates)
        Dim baseLat, endLat, baseBaseLon, endBaseLon, baseLon, endLon, outerLon, innerLon As Double
        '------------------------------------------------------------

        If declination < 0 Then
            ' For negative declination the legs with the ±t samples start at baseLongitude and
            ' +180, and the anchors use 90 + declination. Otherwise they start at +180 and
            ' baseLongitude and use 90 - declination, so declination 20 gives baseLat 70 and
            ' endLat -70.
            baseLat = (90) + (declination)
            endLat = (-90) - (declination)

            baseLon = baseLongitude
            endLon = baseLongitude + 90

            baseBaseLon = baseLongitude + 180
            endBaseLon = baseLongitude - 90
        Else
            baseLat = (90) - (declination)
            endLat = (-90) + (declination)

            baseLon = baseLongitude + 180
            endLon = baseLongitude + 270

            baseBaseLon = baseLongitude
            endBaseLon = baseLongitude + 90
        End If

        ' Each start longitude is wrapped by one ±360 step. For example, baseLongitude 120 with
        ' declination 10 gives baseLon 300 → -60 and endLon 390 → 30.
        If baseLon > 180 Then baseLon = baseLon - 360
        If endLon > 180 Then endLon = endLon - 360

        If baseBaseLon > 180 Then baseBaseLon = baseBaseLon - 360
        If endBaseLon > 180 Then endBaseLon = endBaseLon - 360

        If baseLon < -180 Then baseLon = baseLon + 360
        If endLon < -180 Then endLon = endLon + 360

        If baseBaseLon < -180 Then baseBaseLon = baseBaseLon + 360
        If endBaseLon < -180 Then endBaseLon = endBaseLon + 360

        Dim scale As Integer = 1

        '------------------------------------------------------------
        Do While scale <= 89
            ' scale 1..89 maps to residual = scale·6/90 + 1, so the polynomials are evaluated on
            ' 1.067..6.933; scale 45 gives 4.
            residual = ((scale * 6) / 90) + 1

            ' Each band blends two curves. returnValue is the curve for the band's lower
            ' declination and outerLon the curve for its upper one, weighted by innerLon, the
            ' position within the band. Each band's upper curve is the next band's lower curve,
            ' and the bands cover abs(declination) up to 23.5, with values below 1 held at 1.
            Select Case Math.Abs(declination)
                Case Is < 5
                    Dim value2 As Double = 0
                    ' In the lowest band the lower curve is evaluated at residual raised to at
                    ' least 5, so it has one value for every scale below 60. The upper curve uses
                    ' residual itself.
                    If residual < 5 Then
                        value2 = 5
                    Else
                        value2 = residual
                    End If
                    returnValue = -0.3188 * Math.Pow(value2, 5) + 5.4697 * Math.Pow(value2, 4) - _
                                        35.088 * Math.Pow(value2, 3) + 103.46 * Math.Pow(value2, 2) - _
                                        137.54 * value2 + 153.11

                    outerLon = -0.0479 * (Math.Pow(residual, 6)) + _
                               0.9396 * (Math.Pow(residual, 5)) - _
                               7.3438 * (Math.Pow(residual, 4)) + _
                                29.052 * (Math.Pow(residual, 3)) - _
                                61.108 * (Math.Pow(residual, 2)) + _
                                64.008 * (residual) + 59.5

                    ' For example, declination -3 gives innerLon 0.5, and declination 0.5 gives 0,
                    ' which leaves the lower curve alone.
                    innerLon = (Math.Max(Math.Abs(declination), 1) - 1) / 4
                Case Is < 10
                    returnValue = -0.0479 * (Math.Pow(residual, 6)) + _
                                    0.9396 * (Math.Pow(residual, 5)) - _
                                    7.3438 * (Math.Pow(residual, 4)) + _
                                     29.052 * (Math.Pow(residual, 3)) - _
                                     61.108 * (Math.Pow(residual, 2)) + _
                                     64.008 * (residual) + 59.5

                    outerLon = -0.0326 * (Math.Pow(residual, 6)) + _
                                0.6563 * (Math.Pow(residual, 5)) - _
                                5.316 * (Math.Pow(residual, 4)) + _
                                21.844 * (Math.Pow(residual, 3)) - _
                                47.651 * (Math.Pow(residual, 2)) + _
                                51 * (residual) + 59.5

                    innerLon = (Math.Abs(declination) - 5) / 5
                Case Is < 15
                    returnValue = -0.0326 * (Math.Pow(residual, 6)) + _
                                    0.6563 * (Math.Pow(residual, 5)) - _
                                    5.316 * (Math.Pow(residual, 4)) + _
                                    21.844 * (Math.Pow(residual, 3)) - _
                                    47.651 * (Math.Pow(residual, 2)) + _
                                    51 * (residual) + 59.5

                    outerLon = -0.0194 * (Math.Pow(residual, 6)) + _
                                0.4042 * (Math.Pow(residual, 5)) - _
                                3.4236 * (Math.Pow(residual, 4)) + _
                                14.688 * (Math.Pow(residual, 3)) - _
                                33.557 * (Math.Pow(residual, 2)) + _
                                37.408 * residual + 59.5

                    innerLon = (Math.Abs(declination) - 10) / 5
                Case Is < 20
                    returnValue = -0.0194 * (Math.Pow(residual, 6)) + _
                                    0.4042 * (Math.Pow(residual, 5)) - _
                                    3.4236 * (Math.Pow(residual, 4)) + _
                                    14.688 * (Math.Pow(residual, 3)) - _
                                    33.557 * (Math.Pow(residual, 2)) + _
                                    37.408 * residual + 59.5

                    outerLon = -0.0758 * (Math.Pow(residual, 4)) + _
                                0.6566 * (Math.Pow(residual, 3)) - _
                                2.9167 * (Math.Pow(residual, 2)) + _
                                4.5653 * residual + 67.714

                    innerLon = (Math.Abs(declination) - 15) / 5
                Case Is < 23.5
                    returnValue = -0.0758 * (Math.Pow(residual, 4)) + _
                                    0.6566 * (Math.Pow(residual, 3)) - _
                                    2.9167 * (Math.Pow(residual, 2)) + _
                                    4.5653 * residual + 67.714

                    outerLon = -0.0398 * (Math.Pow(residual, 4)) + _
                                0.2614 * (Math.Pow(residual, 3)) - _
                                1.6458 * (Math.Pow(residual, 2)) + _
                                3.0887 * residual + 64.857

                    innerLon = (Math.Abs(declination) - 20) / 5
                ' Exactly 23.5 uses the same curve twice with weight 1. An absolute declination
                ' above 23.5 matches no case. returnValue, outerLon and innerLon then keep their
                ' previous values, which start at 0, so every entry of t is 0.
                Case 23.5
                    returnValue = -0.0398 * (Math.Pow(residual, 4)) + _
                                    0.2614 * (Math.Pow(residual, 3)) - _
                                    1.6458 * (Math.Pow(residual, 2)) + _
                                    3.0887 * residual + 64.857

                    outerLon = -0.0398 * (Math.Pow(residual, 4)) + _
                                0.2614 * (Math.Pow(residual, 3)) - _
                                1.6458 * (Math.Pow(residual, 2)) + _
                                3.0887 * residual + 64.857

                    innerLon = 1
            End Select

            ' Linear blend: declination 12.5 gives innerLon 0.5, so t is the midpoint of the two
            ' curves at this residual.
            t(scale - 1) = returnValue + ((outerLon - returnValue) * innerLon)

            scale = scale + 1
        Loop

        '------------------------------------------------------------
        Dim tempFill As Double = -999
        ' A running maximum from the last entry backwards raises each t to the largest value at
        ' its own or any later index, making t non-increasing. For example, 60, 70, 65 becomes 70,
        ' 70, 65.
        For scale = 89 To 1 Step -1
            If t(scale - 1) > tempFill Then
                tempFill = t(scale - 1)
            End If
            If t(scale - 1) < tempFill Then
                t(scale - 1) = tempFill
            End If
        Next

        '------------------------------------------------------------
        Dim POL_1o, POL_2o, POL_3o, POL_4o As sunLineCoordinates
        Dim POL_1i, POL_2i, POL_3i, POL_4i As sunLineCoordinates

        ' Positive declination: the legs start at baseLongitude (-t), +90 (t in reverse), +180 (t)
        ' and +270 (-t in reverse). Their anchors sit at latitudes endLat, 0, baseLat and 0,
        ' giving 4 + 4 × 89 + 2 = 362 points.
        If declination > 0 Then


            POL_2o = New sunLineCoordinates
            POL_2o.loc = New Location(endLat, baseBaseLon)
            polygonPoints.Add(POL_2o)
            For scale = 1 To 89
                POL_3i = New sunLineCoordinates
                POL_3i.loc = New Location(-1 * t(scale - 1), baseBaseLon + scale)
                ' Only the sampled points need wrapping here, since the anchors were wrapped
                ' above.
                polygonPoints.Add(bound_loopCoordinate(POL_3i))
            Next

            POL_4i = New sunLineCoordinates
            POL_4i.loc = New Location(0, endBaseLon)
            polygonPoints.Add(POL_4i)
            Dim thisBase As Integer = 0
            For scale = 89 To 1 Step -1
                thisBase = thisBase + 1
                POL_4o = New sunLineCoordinates
                POL_4o.loc = New Location(t(scale - 1), endBaseLon + thisBase)
                polygonPoints.Add(bound_loopCoordinate(POL_4o))
            Next

            POL_1o = New sunLineCoordinates
            POL_1o.loc = New Location(baseLat, baseLon)
            polygonPoints.Add(POL_1o)
            For scale = 1 To 89
                POL_2i = New sunLineCoordinates
                POL_2i.loc = New Location(t(scale - 1), baseLon + scale)
                polygonPoints.Add(bound_loopCoordinate(POL_2i))
            Next

            POL_3o = New sunLineCoordinates
            POL_3o.loc = New Location(0, endLon)
            polygonPoints.Add(POL_3o)
            Dim baseScale As Integer = 270
            thisBase = 0
            For scale = 89 To 1 Step -1
                thisBase = thisBase + 1
                baseScale = 270 + thisBase
                POL_1i = New sunLineCoordinates
                POL_1i.loc = New Location(-1 * t(scale - 1), endLon + thisBase)
                polygonPoints.Add(bound_loopCoordinate(POL_1i))
            Next

            Dim TL1 As New sunLineCoordinates
            ' The two corner points run along latitude -90 from -180 to 180, so the outline
            ' includes the bottom edge of the map.
            TL1.loc = New Location(-90, -180)
            polygonPoints.Add(TL1)

            Dim TL2 As New sunLineCoordinates
            TL2.loc = New Location(-90, 180)
            polygonPoints.Add(TL2)

            '------------------------------------------------------------
        ElseIf declination < 0 Then
            ' Negative declination mirrors the layout: legs start at baseLongitude (t), +90 (-t in
            ' reverse), +180 (-t) and +270 (t in reverse), and the outline closes along latitude
            ' 90. Declination exactly 0 takes neither branch, so the list comes back empty.
            POL_4o = New sunLineCoordinates
            POL_4o.loc = New Location(baseLat, baseLon)
            polygonPoints.Add(POL_4o)
            For scale = 1 To 89
                POL_4i = New sunLineCoordinates
                POL_4i.loc = New Location(t(scale - 1), baseLon + scale)
                polygonPoints.Add(bound_loopCoordinate(POL_4i))
            Next

            POL_2i = New sunLineCoordinates
            POL_2i.loc = New Location(0, endLon)
            polygonPoints.Add(POL_2i)
            Dim baseScale As Integer = 90
            Dim thisBase As Integer = 0
            For scale = 89 To 1 Step -1
                thisBase = thisBase + 1
                baseScale = 90 + thisBase
                POL_3i = New sunLineCoordinates
                POL_3i.loc = New Location(-1 * t(scale - 1), endLon + thisBase)
                polygonPoints.Add(bound_loopCoordinate(POL_3i))
            Next

            POL_1o = New sunLineCoordinates
            POL_1o.loc = New Location(endLat, baseBaseLon)
            polygonPoints.Add(POL_1o)
            For scale = 1 To 89
                POL_1i = New sunLineCoordinates
                POL_1i.loc = New Location(-1 * t(scale - 1), baseBaseLon + scale)
                polygonPoints.Add(bound_loopCoordinate(POL_1i))
            Next

            POL_2o = New sunLineCoordinates
            POL_2o.loc = New Location(0, endBaseLon)
            polygonPoints.Add(POL_2o)
            baseScale = 270
            thisBase = 0
            For scale = 89 To 1 Step -1
                thisBase = thisBase + 1
                baseScale = 270 + thisBase
                POL_4i = New sunLineCoordinates
                POL_4i.loc = New Location(t(scale - 1), endBaseLon + thisBase)
                polygonPoints.Add(bound_loopCoordinate(POL_4i))
            Next

            Dim TL1 As New sunLineCoordinates
            TL1.loc = New Location(90, -180)
            polygonPoints.Add(TL1)

            Dim TL2 As New sunLineCoordinates
            TL2.loc = New Location(90, 180)
            polygonPoints.Add(TL2)
        End If

        Return polygonPoints
    End Function

    ''' <summary>
    ''' Wraps Lon by at most one ±360 step, which suffices for the calls above: they add at most 89
    ''' to a longitude already in -180..180, so 250 becomes -110. It changes Lon on the given
    ''' coordinate and returns that same coordinate.
    ''' </summary>
    Private Function bound_loopCoordinate(ByRef loopCoord As sunLineCoordinates) As sunLineCoordinates
        If loopCoord.loc.Lon > 180 Then loopCoord.loc.Lon = loopCoord.loc.Lon - 360
        If loopCoord.loc.Lon < -180 Then loopCoord.loc.Lon = loopCoord.loc.Lon + 360

        Return loopCoord
    End Function

End Class
End Namespace
