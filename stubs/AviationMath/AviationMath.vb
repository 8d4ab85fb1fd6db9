' Stand-in for the AviationMath library, which is not in the tree and which no registry serves.
' Only the members that the parts call, doing the real great-circle math on a sphere
' (distances in nautical miles, angles in degrees, latitude north and longitude east positive).
Namespace AviationMath

    Public Class Location
        Implements ICloneable

        Public Property Lat As Double
        Public Property Lon As Double

        Public Sub New()
        End Sub

        Public Sub New(lat As Double, lon As Double)
            Me.Lat = lat
            Me.Lon = lon
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            Return New Location(Lat, Lon)
        End Function
    End Class

    Public Module AviationMath

        Private Const EarthRadiusNm As Double = 3440.065

        Public Function DegreesToRadians(degrees As Double) As Double
            Return degrees * Math.PI / 180.0
        End Function

        Public Function RadiansToDegrees(radians As Double) As Double
            Return radians * 180.0 / Math.PI
        End Function

        ''' <summary>Great-circle distance in nautical miles.</summary>
        Public Function DistanceBetweenPoints(a As Location, b As Location) As Double
            Dim lat1 = DegreesToRadians(a.Lat), lat2 = DegreesToRadians(b.Lat)
            Dim dLat = lat2 - lat1, dLon = DegreesToRadians(b.Lon - a.Lon)
            Dim h = Math.Sin(dLat / 2) ^ 2 + Math.Cos(lat1) * Math.Cos(lat2) * Math.Sin(dLon / 2) ^ 2
            Return 2 * EarthRadiusNm * Math.Asin(Math.Min(1.0, Math.Sqrt(h)))
        End Function

        ''' <summary>Initial true course from a to b, 0 to 360 degrees.</summary>
        Public Function HeadingBetweenPoints(a As Location, b As Location) As Double
            Dim lat1 = DegreesToRadians(a.Lat), lat2 = DegreesToRadians(b.Lat)
            Dim dLon = DegreesToRadians(b.Lon - a.Lon)
            Dim y = Math.Sin(dLon) * Math.Cos(lat2)
            Dim x = Math.Cos(lat1) * Math.Sin(lat2) - Math.Sin(lat1) * Math.Cos(lat2) * Math.Cos(dLon)
            Return (RadiansToDegrees(Math.Atan2(y, x)) + 360.0) Mod 360.0
        End Function

        ''' <summary>The point reached from start on the given true course after distance nautical miles.</summary>
        Public Function LocationFromPointAndHeading(start As Location, heading As Double, distance As Double) As Location
            Dim lat1 = DegreesToRadians(start.Lat), lon1 = DegreesToRadians(start.Lon)
            Dim brg = DegreesToRadians(heading), d = distance / EarthRadiusNm
            Dim lat2 = Math.Asin(Math.Sin(lat1) * Math.Cos(d) + Math.Cos(lat1) * Math.Sin(d) * Math.Cos(brg))
            Dim lon2 = lon1 + Math.Atan2(Math.Sin(brg) * Math.Sin(d) * Math.Cos(lat1), Math.Cos(d) - Math.Sin(lat1) * Math.Sin(lat2))
            Return New Location(RadiansToDegrees(lat2), NormalizeLongitude(RadiansToDegrees(lon2)))
        End Function

        ''' <summary>Latitude at which the great circle through the two points crosses the 180th meridian.</summary>
        Public Function DateLineCrossing(lat1 As Double, lon1 As Double, lat2 As Double, lon2 As Double) As Double
            Dim p1 = DegreesToRadians(lat1), p2 = DegreesToRadians(lat2)
            Dim l1 = DegreesToRadians(lon1), l2 = DegreesToRadians(lon2), l = Math.PI
            Dim den = Math.Cos(p1) * Math.Cos(p2) * Math.Sin(l1 - l2)
            If Math.Abs(den) < 0.000000001 Then Return lat1
            Dim num = Math.Sin(p1) * Math.Cos(p2) * Math.Sin(l - l2) - Math.Sin(p2) * Math.Cos(p1) * Math.Sin(l - l1)
            Return RadiansToDegrees(Math.Atan(num / den))
        End Function

        ''' <summary>The point at a fraction (0 to 1) of the great-circle route from the first point to the second.</summary>
        Public Sub LatLonOnGcRoute(lat1 As Double, lon1 As Double, lat2 As Double, lon2 As Double, fraction As Double, ByRef lat As Double, ByRef lon As Double)
            Dim p1 = DegreesToRadians(lat1), p2 = DegreesToRadians(lat2)
            Dim l1 = DegreesToRadians(lon1), l2 = DegreesToRadians(lon2)
            Dim d = DistanceBetweenPoints(New Location(lat1, lon1), New Location(lat2, lon2)) / EarthRadiusNm
            If d < 0.000000001 Then
                lat = lat1 : lon = lon1 : Return
            End If
            Dim a = Math.Sin((1 - fraction) * d) / Math.Sin(d), b = Math.Sin(fraction * d) / Math.Sin(d)
            Dim x = a * Math.Cos(p1) * Math.Cos(l1) + b * Math.Cos(p2) * Math.Cos(l2)
            Dim y = a * Math.Cos(p1) * Math.Sin(l1) + b * Math.Cos(p2) * Math.Sin(l2)
            Dim z = a * Math.Sin(p1) + b * Math.Sin(p2)
            lat = RadiansToDegrees(Math.Atan2(z, Math.Sqrt(x * x + y * y)))
            lon = RadiansToDegrees(Math.Atan2(y, x))
        End Sub

        Private Function NormalizeLongitude(lon As Double) As Double
            While lon > 180.0 : lon -= 360.0 : End While
            While lon < -180.0 : lon += 360.0 : End While
            Return lon
        End Function

    End Module

End Namespace
