Imports AviationMath
Imports DataContainers.fltinfo
Imports utlActiveSimulator.search

Partial Public Class utlActiveSimulator
    Inherits PropertyChange

#Region "Schedule and destination filters"
    ''' <summary>
    ''' A leg whose equipment is no longer in the reference data (a retired type) cannot be built
    ''' into an aircraft.
    ''' </summary>
    Private Function remove_retired_aircraft(ByVal f As flight_schedule) As Boolean
        Return SearchRoutines.AircraftByCode(info.aircraft, f.eCode) Is Nothing
    End Function

    ''' <summary>
    ''' Helicopters (equipment whose runway type is a helipad, "H" or "HELI...") are not injected.
    ''' </summary>
    Private Function remove_helicopters(ByVal f As flight_schedule) As Boolean
        Dim acft As aircraft_information = SearchRoutines.AircraftByCode(info.aircraft, f.eCode)
        If acft Is Nothing Then Return False
        Dim rwy As String = acft.rwyType.Trim.ToUpper
        Return rwy = "H" OrElse rwy.StartsWith("HELI")
    End Function

    ''' <summary>
    ''' A class of traffic whose density is set to 0 has no demand: GA legs (carrier "XXX") follow
    ''' densityGenAv, airline legs densityAirlines.
    ''' </summary>
    Private Function remove_no_demand(ByVal f As flight_schedule) As Boolean
        If f.cCode.Trim.ToUpper = "XXX" Then Return settings.densityGenAv <= 0
        Return settings.densityAirlines <= 0
    End Function

    ''' <summary>
    ''' GA destinations must be known airports and not on the no-GA list.
    ''' </summary>
    Private Function DestinationFilter(ByVal icao As String) As Boolean
        Return SearchRoutines.AirportByICAO(info.airports, icao) Is Nothing OrElse settings.nogaList.Contains(icao)
    End Function

    ''' <summary>
    ''' Business-jet destinations must be known airports and not on the no-business list.
    ''' </summary>
    Private Function LargeDestinationFilter(ByVal icao As String) As Boolean
        Return SearchRoutines.AirportByICAO(info.airports, icao) Is Nothing OrElse settings.nobizList.Contains(icao)
    End Function
#End Region

#Region "Ground traffic windows"
    Private _zStart As Integer = -1
    Private _zEnd As Integer = -1
    Private _zDepartures As New HashSet(Of String)
    Private _zArrivals As New HashSet(Of String)

    ''' <summary>
    ''' Collects once per window the airports with scheduled departures and arrivals between zStart
    ''' and zEnd (minutes of the week, wrapping).
    ''' </summary>
    Private Sub fill_z_window(ByVal zStart As Integer, ByVal zEnd As Integer)
        If zStart = _zStart AndAlso zEnd = _zEnd Then Exit Sub
        _zStart = zStart
        _zEnd = zEnd
        _zDepartures.Clear()
        _zArrivals.Clear()
        For Each f As flight_schedule In sched.flight
            If isTimeBetween(zStart, zEnd, f.dZulu) Then _zDepartures.Add(f.dep)
            If isTimeBetween(zStart, zEnd, f.aZulu) Then _zArrivals.Add(f.arr)
        Next
    End Sub

    ''' <summary>
    ''' The airport has departures between zTime and zTimePos (now and a day later).
    ''' </summary>
    Private Function CheckNoZ(ByVal icao As String, ByVal zTime As Integer, ByVal zTimePos As Integer) As Boolean
        fill_z_window(zTime, zTimePos)
        Return _zDepartures.Contains(icao)
    End Function

    ''' <summary>
    ''' The airport only receives traffic in the day up to zTimePos: arrivals and no departures.
    ''' </summary>
    Private Function CheckYesZ(ByVal icao As String, ByVal zTimePos As Integer) As Boolean
        fill_z_window(safe_ut_time(zTimePos - utMinutesInDay), zTimePos)
        Return _zArrivals.Contains(icao) AndAlso Not _zDepartures.Contains(icao)
    End Function
#End Region

#Region "User position and daylight"
    ''' <summary>
    ''' The country the user is in: the ISO code of the airport nearest userLocation.
    ''' </summary>
    Private Function user_country_iso() As String
        Dim nearest As String = String.Empty
        Dim nearestDist As Double = Double.PositiveInfinity
        For Each apt As airport_information In info.airports
            Dim d As Double = DistanceBetweenPoints(userLocation, apt.loc)
            If d < nearestDist Then
                nearestDist = d
                nearest = apt.iso
            End If
        Next
        Return nearest
    End Function

    ''' <summary>
    ''' Whether the sun is above the horizon at loc at the zulu minute of the week, from the sun's
    ''' longitude and declination that SunLine gives for the GMT hour.
    ''' </summary>
    Private Function is_daylight(ByVal loc As Location, ByVal zTime As Integer) As Boolean
        Dim gmtHour As Double = (safe_ut_time(zTime) Mod utMinutesInDay) / 60
        Dim sun As New DataContainers.visualization.flightview.SunLine
        Dim sunLon As Double = DegreesToRadians(sun.findSunLongitude(gmtHour))
        Dim dec As Double = DegreesToRadians(CDbl(sun.findSunDeclination(gmtHour)))
        Dim lat As Double = DegreesToRadians(loc.Lat)
        Dim lon As Double = DegreesToRadians(loc.Lon)
        Return Math.Sin(lat) * Math.Sin(dec) + Math.Cos(lat) * Math.Cos(dec) * Math.Cos(lon - sunLon) > 0
    End Function
#End Region

End Class

''' <summary>
''' The units of every schedule time: minutes of the week and of the day.
''' </summary>
Public Module utlConstants
    Public Const utMinutesInWeek As Integer = 10080
    Public Const utMinutesInDay As Integer = 1440
End Module
