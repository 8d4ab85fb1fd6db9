' Applies weather delays, builds weekly aircraft rotations, merges new reference data, switches
' addon schedules and drives the viewer's clock, all on shared state of the utlSimulator class. A
' weather delay reads each simFlight's departure and arrival METAR, falling back to the nearest
' report, and shifts all its times once. Rotation building groups sched.flight by trimmed cCode,
' oCode and eCode. For each unassigned flight it runs a depth-first search until a chain returns
' to that flight within one 10080-minute week. The search uses pID as the back link, the shared
' foundRoundRobin flag to stop every level, and acftID to mark finished rotations. Viewer calls
' pause simClock while changing it, then copy its day, hour and minute into the property-changing
' time fields.
Imports System.Xml
Imports System.Xml.Serialization
Imports AviationMath
Imports DataContainers
Imports DataContainers.fltinfo
Imports DataContainers.fltinfo.Weather
Imports DataContainers.FltSim
Imports DataContainers.utlGlobal
Imports DataContainers.visualization.flightview
Imports NodaTime
Imports NodaTime.Extensions
Imports utlSimulator.sort.ascending
Imports utlSimulator.search


Partial Public Class utlSimulator
    Inherits PropertyChange
    'The UTLive simulator
    Private Shared PadLock As New Object()

#Region "Definitions"
#Region "Variables"
#End Region
#End Region

#Region "Weather Logic"
    ''' <summary>
    ''' Adds a one-time random delay from the weather at both ends. Exceptions are swallowed; one
    ''' raised before hasDoneWeather is set leaves the flight eligible again on the next call.
    ''' </summary>
    Private Sub weather_delay_simflight(ByRef sf As simFlight)
        Try
            If Not sf.hasDoneWeather Then
                Dim depMETAR As New METAR, arrMETAR As New METAR
                ' An airport with no METAR of its own borrows the nearest report, so flights at
                ' unreported airports still get a category.
                If Not metars.TryGetValue(sf.dep.icao, depMETAR) Then
                    depMETAR = get_closest_metar(sf.dep.loc)
                End If
                If Not metars.TryGetValue(sf.arr.icao, arrMETAR) Then
                    arrMETAR = get_closest_metar(sf.arr.loc)
                End If
                Dim totalDelay As Integer = 0
                ' Only IFR and LIFR add delay; any other category adds nothing. The two ends add
                ' independently, so an LIFR departure with an IFR arrival draws from both ranges.
                Select Case depMETAR.flight_category.Trim.ToLower
                    Case "ifr"
                        totalDelay += GetRandom(0, 3)
                    Case "lifr"
                        totalDelay += GetRandom(5, 10)
                End Select
                Select Case arrMETAR.flight_category.Trim.ToLower
                    Case "ifr"
                        totalDelay += GetRandom(0, 3)
                    Case "lifr"
                        totalDelay += GetRandom(5, 10)
                End Select
                ' Every phase time in both the zulu and local sets shifts by the same minutes,
                ' keeping the flight's internal spacing; each sum passes through limit_time.
                If totalDelay > 0 Then
                    With sf.times.zulu
                        .arrive = limit_time(.arrive + totalDelay)
                        .board = limit_time(.board + totalDelay)
                        .cancel = limit_time(.cancel + totalDelay)
                        .complete = limit_time(.complete + totalDelay)
                        .depart = limit_time(.depart + totalDelay)
                        .land = limit_time(.land + totalDelay)
                        .load = limit_time(.load + totalDelay)
                        .takeoff = limit_time(.takeoff + totalDelay)
                    End With
                    With sf.times.local
                        .arrive = limit_time(.arrive + totalDelay)
                        .board = limit_time(.board + totalDelay)
                        .cancel = limit_time(.cancel + totalDelay)
                        .complete = limit_time(.complete + totalDelay)
                        .depart = limit_time(.depart + totalDelay)
                        .land = limit_time(.land + totalDelay)
                        .load = limit_time(.load + totalDelay)
                        .takeoff = limit_time(.takeoff + totalDelay)
                    End With
                End If
                ' Set only after the shift, so a flight is delayed once however often this is
                ' called.
                sf.hasDoneWeather = True
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Scheduling Logic"
    ''' <summary>
    ''' Linear scan using DistanceBetweenPoints. Only a strictly smaller distance replaces the best,
    ''' so ties keep the first report found; with no METARs loaded a new empty METAR is returned.
    ''' </summary>
    Private Function get_closest_metar(ByVal loc As Location) As METAR
        Dim minDistance As Double = Double.PositiveInfinity
        Dim foundMETAR As New METAR
        For Each m In metars
            Dim mLoc As New Location(m.Value.latitude, m.Value.longitude)
            Dim distance As Double = AviationMath.AviationMath.DistanceBetweenPoints(loc, mLoc)
            If distance < minDistance Then
                minDistance = distance
                foundMETAR = m.Value
            End If
        Next
        Return foundMETAR
    End Function
    ''' <summary>
    ''' Same nearest-point scan over info.airports, skipping airports with an empty fltCategory; if
    ''' none qualify, a new empty airport_information comes back.
    ''' </summary>
    Private Function find_closest_airport(ByVal loc As Location) As airport_information
        Dim minDistance As Double = Double.PositiveInfinity
        Dim foundAirport_Infromation As New airport_information
        For Each ap In info.airports
            If ap.fltCategory <> String.Empty Then
                Dim distance As Double = AviationMath.AviationMath.DistanceBetweenPoints(loc, ap.loc)
                If distance < minDistance Then
                    minDistance = distance
                    foundAirport_Infromation = ap
                End If
            End If
        Next
        Return foundAirport_Infromation
    End Function

    ''' <summary>
    ''' Rotations are connected first, so the corrected schedule is written only after every acftID
    ''' has been assigned.
    ''' </summary>
    Private Sub connect_flights(ByVal dataPath As String)
        full_schedule_connection()
        write_corrected_schedule()
    End Sub
    ''' <summary>
    ''' Gives each closed weekly rotation in a cCode/oCode/eCode group one acftID; flights that
    ''' never close a loop keep -1. The counter runs across all groups, so each rotation gets a
    ''' distinct number.
    ''' </summary>
    Private Sub full_schedule_connection()
        Dim acftID As Integer = 0
        Dim minGap As Integer = 0
        ' Clearing every acftID first means results of an earlier run never block a flight.
        For Each sf In sched.flight
            sf.acftID = -1
        Next
        Dim totalByCombos As List(Of bestGapInformation) = ReadCountsFile()
        ' Distinct works because Key fields on the anonymous type give value equality on the three
        ' trimmed codes.
        Dim uniqueCombos = (From c In sched.flight Select New With {Key .cCode = c.cCode.Trim, Key .oCode = c.oCode.Trim, Key .eCode = c.eCode.Trim}).Distinct.ToList
        If uniqueCombos IsNot Nothing Then
            For Each combo In uniqueCombos
                Dim curCount As Integer = uniqueCombos.IndexOf(combo)
                Dim cCode As String = combo.cCode.Trim
                Dim oCode As String = combo.oCode.Trim
                Dim eCode As String = combo.eCode.Trim
                ' Groups with any blank code are skipped, so their flights stay at -1.
                If cCode <> String.Empty AndAlso oCode <> String.Empty AndAlso eCode <> String.Empty Then
                    Dim foundCombo As Boolean = False
                    ' Either way minGap ends as 45 minutes, the turnaround added to each arrival
                    ' before a next departure can count.
                    For x = 0 To totalByCombos.Count - 1
                        If totalByCombos(x).cCode = cCode AndAlso totalByCombos(x).oCode = oCode AndAlso totalByCombos(x).eCode = eCode Then
                            minGap = 45
                            foundCombo = True
                            Exit For
                        End If
                    Next
                    If Not foundCombo Then
                        minGap = 45
                    End If

                    Dim equipFlights As List(Of flight_schedule) = (From s In sched.flight Where s.cCode.Trim = cCode AndAlso s.oCode.Trim = oCode AndAlso s.eCode.Trim = eCode).ToList
                    If equipFlights IsNot Nothing Then
                        ' Sorted in place before seeding, so unassigned flights start searches in
                        ' that order.
                        QuickSortScheduleByDepartureTime(0, equipFlights.Count - 1, equipFlights)
                        For Each sf In equipFlights
                            ' A flight already pulled into an earlier rotation is not used as a
                            ' seed again.
                            If sf.acftID = -1 Then
                                foundRoundRobin = False
                                Dim maxSit As Integer = 720
                                ' Each attempt clears leftover pID links on unassigned flights,
                                ' reruns the search and stamps the chain on success; maxSit rises
                                ' by 720 per attempt, at most 15 attempts from 720 to 10800.
                                Do
                                    reset_schedule_previous(equipFlights)
                                    Dim flightIndex As Integer = equipFlights.IndexOf(sf)
                                    recursive_connect_flights(flightIndex, -1, equipFlights, minGap, maxSit, flightIndex, True, 0, 0)
                                    If foundRoundRobin Then
                                        set_connected_aircraft(flightIndex, acftID, flightIndex, True, equipFlights)
                                        acftID += 1
                                        Exit Do
                                    End If
                                    maxSit = maxSit + (720)
                                Loop While maxSit <= 10800
                            End If
                        Next
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Only flights without an aircraft are cleared, so links inside finished rotations survive.
    ''' </summary>
    Private Sub reset_schedule_previous(ByRef flights As List(Of flight_schedule))
        For Each schedFlight In flights
            If schedFlight.acftID = -1 Then
                schedFlight.pID = -1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Walks backwards along pID from the seed, stamping equipID. The first call passes doContinue
    ''' True so it can leave the seed; later calls pass False, so reaching the seed again stamps it
    ''' and stops. A pID of -1 makes the index lookup throw, and the Catch quietly ends the walk.
    ''' </summary>
    Private Sub set_connected_aircraft(ByVal index As Integer, ByVal equipID As Integer, ByVal origIndex As Integer, ByVal doContinue As Boolean, ByRef flights As List(Of flight_schedule))
        Try
            flights(index).acftID = equipID
            If index = origIndex Then
                If doContinue Then
                    set_connected_aircraft(flights(index).pID, equipID, origIndex, False, flights)
                End If
            Else
                set_connected_aircraft(flights(index).pID, equipID, origIndex, False, flights)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Depth-first search for a chain that leaves and returns to flights(origIDX), recording each
    ''' visited flight's predecessor in pID. Links on dead ends are not undone, so a flight tried
    ''' once cannot be picked again in the same attempt; reset_schedule_previous clears them between
    ''' attempts.
    ''' </summary>
    Private Sub recursive_connect_flights(ByVal curIndex As Integer, ByVal prevIndex As Integer, ByRef flights As List(Of flight_schedule), ByVal minGap As Integer, ByVal maxSit As Integer, ByVal origIDX As Integer, ByVal initContinue As Boolean, ByVal groundTime As Integer, ByVal totalTime As Integer)
        ' Reaching the seed from another flight closes the loop, with the seed's pID pointing at
        ' the last leg. The first call passes initContinue True to skip this and sets the seed's
        ' pID to -1, keeping the seed a candidate for the closing leg.
        If curIndex = origIDX AndAlso initContinue = False Then
            flights(curIndex).pID = prevIndex
            foundRoundRobin = True
            Exit Sub
        End If
        ' Minutes from dZulu to aZulu within a 10080-minute week, wrapping past its end: dZulu
        ' 10000 and aZulu 100 give 80 + 100 = 180.
        Dim timeOnGround As Integer = IIf(flights(curIndex).aZulu > flights(curIndex).dZulu, flights(curIndex).aZulu - flights(curIndex).dZulu, (((24 * 60) * 7) - flights(curIndex).dZulu) + flights(curIndex).aZulu)
        Dim totalGoundTime As Integer = timeOnGround + groundTime
        Dim newTotalTime As Integer = totalTime + totalGoundTime
        ' Branches whose accumulated legs and waits would exceed one week are dropped, so a
        ' rotation fits in one week.
        If newTotalTime <= (((24 * 60) * 7)) Then
            If foundRoundRobin = False Then
                With flights(curIndex)
                    .pID = prevIndex
                End With
            End If
            If curIndex <> origIDX Or initContinue Then
                Dim destination As String = flights(curIndex).arr.Trim
                ' Earliest allowed next departure is arrival plus minGap, wrapped: aZulu 10060
                ' with a gap of 45 gives 25.
                Dim afterZulu As Integer = flights(curIndex).aZulu + minGap
                If afterZulu >= ((24 * 60) * 7) Then
                    afterZulu -= ((24 * 60) * 7)
                End If
                Dim prevZulu As Integer = flights(curIndex).aZulu
                ' Only flights from this arrival airport with no predecessor yet and acftID -1 can
                ' follow.
                Dim newDepartures = (From f In flights Where f.acftID = -1 AndAlso f.pID = -1 AndAlso f.dep.Trim = destination Select f).ToList
                ' Compares raw week minutes: with afterZulu 500, a departure at 100 is left out
                ' and one at 600 stays.
                newDepartures = (From nd In newDepartures Where nd.dZulu >= afterZulu Select nd).ToList
                For Each nd In newDepartures
                    Dim nextGroundTime As Integer = 0
                    ' Wait from this arrival to the next departure; a departure at or before the
                    ' arrival minute counts as next week, so arrival 10000 and departure 60 give
                    ' 80 + 60 = 140.
                    If nd.dZulu > prevZulu Then
                        nextGroundTime = nd.dZulu - prevZulu
                    Else
                        nextGroundTime = (((24 * 60) * 7) - prevZulu) + nd.dZulu
                    End If
                    Dim recurseIndex As Integer = flights.IndexOf(nd)
                    ' Once any branch closes the loop, no further siblings are tried, and the flag
                    ' is checked again after the call so this level exits too.
                    If foundRoundRobin = False Then
                        recursive_connect_flights(recurseIndex, curIndex, flights, minGap, maxSit, origIDX, False, nextGroundTime, newTotalTime)
                    End If
                    If foundRoundRobin Then
                        Exit For
                    End If
                Next
            Else
                If curIndex = origIDX Then
                    foundRoundRobin = True
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' True when moving forward from oldTime to depTime, wrapping at 10080, takes at most maxSit
    ''' minutes; oldTime 10000 and depTime 60 give 140. Equal times count as a full week apart.
    ''' </summary>
    Private Function valid_for_check(ByVal depTime As Integer, ByVal oldTime As Integer, ByVal maxSit As Integer) As Boolean
        If depTime > oldTime Then
            If depTime - oldTime > 0 AndAlso depTime - oldTime <= maxSit Then
                Return True
            End If
        Else
            If (((24 * 60) * 7) - oldTime) + depTime <= maxSit Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' A missing counts file yields an empty list, so no group finds a match.
    ''' </summary>
    Private Function ReadCountsFile() As List(Of bestGapInformation)
        Dim countFile As String = "D:\Quadavia Designs\UT Live Solution\UTLive\UTLive\bin\Release\Schedules\utl_counts.txt"
        Dim totalBest As New List(Of bestGapInformation)
        If Not IO.File.Exists(countFile) Then Return totalBest
        For Each line In Read_BaseFile(countFile)
            totalBest.Add(New bestGapInformation(line))
        Next
        Return totalBest
    End Function
    ''' <summary>
    ''' Keeps every line not starting with a semicolon; blank lines are kept because Left of an
    ''' empty string is empty.
    ''' </summary>
    Public Function Read_BaseFile(ByVal fileName As String) As List(Of String)
        Dim sRead As New IO.StreamReader(fileName)
        Dim readFile = New List(Of String)
        While Not sRead.EndOfStream
            Dim line As String = sRead.ReadLine
            If Left(line, 1) = ";" Then
                'do nuthin
            Else
                readFile.Add(line)
            End If
        End While
        sRead.Close()
        Return readFile
    End Function
    ''' <summary>
    ''' Merges a pending information_NEW.xml into info and saves it as information.xml. The backup
    ''' is written only when none exists, so it keeps the first pending file seen. Failures are
    ''' swallowed, and one after the merges leaves info changed in memory but unsaved.
    ''' </summary>
    Public Sub CheckUpdateNewInformation(ByVal doDelete As Boolean)
        Try
            Dim applicationPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive"
            Dim newInfoPath As String = applicationPath & "\Data\information_NEW.xml"
            If IO.File.Exists(newInfoPath) = True Then
                Dim newInfo As default_information
                Using newInfoStream As New IO.StreamReader(newInfoPath)
                    newInfo = DefaultInformation_Serializer.Deserialize(newInfoStream)
                End Using
                If newInfo IsNot Nothing Then
                    Dim userInfoPath As String = applicationPath & "\Data\information.xml"
                    Dim infoBackup As String = applicationPath & "\Data\information.utb"
                    If IO.File.Exists(infoBackup) = False Then IO.File.Copy(newInfoPath, infoBackup, True)

                    updateAirports(newInfo)
                    updateAircraft(newInfo)
                    updateAirlines(newInfo)
                    updateCountries(newInfo)
                    updateFallbacks(newInfo)

                    ' The whole merged info, not just the new entries, overwrites the user file.
                    Dim infoStream As New IO.StreamWriter(userInfoPath)
                    Dim infoSerialize As XmlSerializer = New XmlSerializer(info.GetType)
                    infoSerialize.Serialize(infoStream, info)
                    infoStream.Close()

                    ' With doDelete False the pending file stays and is merged again on the next
                    ' call.
                    If doDelete Then IO.File.Delete(newInfoPath)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Every old airport sharing an ICAO with a new one is removed before any new one is added, so
    ''' duplicate ICAOs within newInfo all remain; the list is then re-sorted by ICAO.
    ''' </summary>
    Private Sub updateAirports(ByRef newInfo As default_information)
        For Each nai In newInfo.airports
            info.airports.RemoveAll(Function(oldAirport) oldAirport.icao = nai.icao)
        Next
        For Each nai In newInfo.airports
            info.airports.Add(nai.Clone)
        Next
        SortRoutines.Airports_ByICAO(0, info.airports.Count - 1, info.airports)
    End Sub
    ''' <summary>
    ''' Same remove-then-add merge keyed on aircraft code, then re-sorted by code.
    ''' </summary>
    Private Sub updateAircraft(ByRef newInfo As default_information)
        For Each nai In newInfo.aircraft
            info.aircraft.RemoveAll(Function(oldAircraft) oldAircraft.code = nai.code)
        Next
        For Each nai In newInfo.aircraft
            info.aircraft.Add(nai.Clone)
        Next
        SortRoutines.Aircraft_ByCode(0, info.aircraft.Count - 1, info.aircraft)
    End Sub
    ''' <summary>
    ''' Unlike the other merges, an existing airline is updated in place, so objects already holding
    ''' it see the new fields; its rules are emptied and refilled. Unknown codes are added as
    ''' clones.
    ''' </summary>
    Private Sub updateAirlines(ByRef newInfo As default_information)
        For Each nai In newInfo.airlines
            Dim oldAL As airline_information = SearchRoutines.AirlineByCode(info.airlines, nai.code)
            If oldAL IsNot Nothing Then
                With oldAL
                    .code = nai.code
                    .iata = nai.iata
                    .name = nai.name
                    .callsign = nai.callsign
                    .country = nai.country
                End With
                oldAL.rules.Clear()
                For x = 0 To nai.rules.Count - 1
                    oldAL.rules.Add(nai.rules(x))
                Next
            Else
                info.airlines.Add(nai.Clone)
            End If
        Next
        SortRoutines.Airlines_ByCode(0, info.airlines.Count - 1, info.airlines)
    End Sub
    ''' <summary>
    ''' Remove-then-add merge keyed on iso, re-sorted by ISO.
    ''' </summary>
    Private Sub updateCountries(ByRef newInfo As default_information)
        For Each nci In newInfo.country_rules
            info.country_rules.RemoveAll(Function(oldCountry) oldCountry.iso = nci.iso)
        Next
        For Each nci In newInfo.country_rules
            info.country_rules.Add(nci.Clone)
        Next
        SortRoutines.CountryByISO(0, info.country_rules.Count - 1, info.country_rules)
    End Sub
    ''' <summary>
    ''' Remove-then-add merge keyed on fallback code, re-sorted by code.
    ''' </summary>
    Private Sub updateFallbacks(ByRef newInfo As default_information)
        For Each nfi In newInfo.fallbacks
            info.fallbacks.RemoveAll(Function(oldFallback) oldFallback.code = nfi.code)
        Next
        For Each nfi In newInfo.fallbacks
            info.fallbacks.Add(nfi.Clone)
        Next
        SortRoutines.Fallbacks_ByCode(0, info.fallbacks.Count - 1, info.fallbacks)
    End Sub

#End Region

    ''' <summary>
    ''' Discards the current repaints before loading them again.
    ''' </summary>
    Public Sub reload_repaints()
        repaintsInfo = New repaints_information
        load_repaints()
    End Sub
    ''' <summary>
    ''' Holds PadLock so the flag is not written while other code holding the lock walks flights;
    ''' exceptions are swallowed.
    ''' </summary>
    Public Sub setUse24(ByVal use24 As Boolean)
        Try
            SyncLock PadLock
                For Each sf In flights
                    sf.use24 = use24
                Next
            End SyncLock
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Matches the addon by trimmed, case-insensitive name and uses the first match only. Each
    ''' sched.flight entry that the addon's list Contains is removed; a restart happens only with
    ''' doReset set while running.
    ''' </summary>
    Public Sub remove_addon_schedule(ByVal name As String, ByVal doReset As Boolean)
        For Each addon In addons
            If addon.name.Trim.ToLower = name.Trim.ToLower Then
                sched.flight.RemoveAll(AddressOf addon.flight.Contains)
                Exit For
            End If
        Next
        If doReset AndAlso isRunning Then
            restart_simulator()
        End If
    End Sub
    Public Sub activate_addon_schedule(ByVal name As String)
        ' Removing first keeps the addon from being added twice when it is already active.
        remove_addon_schedule(name, False)
        For Each addon In addons
            If addon.name.Trim.ToLower = name.Trim.ToLower Then
                sched.flight.AddRange(addon.flight)
                Exit For
            End If
        Next
        ' Tails are made again, so an addon that was off at load gets them too.
        generate_tail_numbers()
        If isRunning Then
            restart_simulator()
        End If
    End Sub

#Region "BraveRo Viewer"
    ''' <summary>
    ''' Both pause calls do nothing when no clock exists.
    ''' </summary>
    Public Sub fv_pause_simClock()
        If simClock IsNot Nothing Then
            simClock.isPaused = True
        End If
    End Sub
    Public Sub fv_unpause_simClock()
        If simClock IsNot Nothing Then
            simClock.isPaused = False
        End If
    End Sub
    ''' <summary>
    ''' Only values below -1 are skipped, so -1 itself is written. The clock is paused during the
    ''' change and resumed only while the simulation is running, so a stopped one stays paused.
    ''' </summary>
    Public Sub fv_adjust_simClock(ByVal day As Integer, ByVal hr As Integer, ByVal min As Integer)
        If simClock IsNot Nothing Then
            simClock.isPaused = True
            If day >= -1 Then simClock.days = day
            If hr >= -1 Then simClock.hours = hr
            If min >= -1 Then simClock.minutes = min
            If isRunning Then simClock.isPaused = False
        End If
    End Sub

    ''' <summary>
    ''' Zeros mean keep the clock's values, so the restart begins from whatever time
    ''' reset_simulation left on it.
    ''' </summary>
    Public Sub fv_reset_simulation()
        reset_simulation()
        fv_start_simulation(0, 0, 0)
    End Sub
    ''' <summary>
    ''' A zero argument keeps the clock's current value for that field. The clock stays paused while
    ''' zulu is computed and flights load; with no clock nothing happens.
    ''' </summary>
    Public Sub fv_start_simulation(ByVal day As Integer, ByVal hr As Integer, ByVal min As Integer)
        If simClock IsNot Nothing Then
            simClock.isPaused = True
            If day <> 0 Then simClock.days = day
            If hr <> 0 Then simClock.hours = hr
            If min <> 0 Then simClock.minutes = min

            zDay = simClock.days
            zHr = simClock.hours
            zMin = simClock.minutes
            ' Minutes since the start of the week: day 2, hour 13, minute 5 give 2880 + 780 + 5 =
            ' 3665.
            zulu = (zDay * 1440) + (zHr * 60) + zMin
            load_scheduled_flights(DataContainers.flight_category.All)

            simClock.isPaused = False
            isRunning = True
            generate_board_flights(True)
        End If
    End Sub
    ''' <summary>
    ''' WithEvents, so handlers bound to _simClock follow whichever clock is currently assigned.
    ''' </summary>
    Private WithEvents _simClock As Clock
    Public Property simClock As Clock
        Get
            Return _simClock
        End Get
        Set(value As Clock)
            _simClock = value
            OnPropertyChanged("simClock")
        End Set
    End Property
#Region "Properties"
    ''' <summary>
    ''' Each setter calls OnPropertyChanged with its own name and makes no range checks.
    ''' </summary>
    Public Property zDay As Integer
        Get
            Return _zDay
        End Get
        Set(value As Integer)
            _zDay = value
            OnPropertyChanged("zDay")
        End Set
    End Property
    Public Property zHr As Integer
        Get
            Return _zHr
        End Get
        Set(value As Integer)
            _zHr = value
            OnPropertyChanged("zHr")
        End Set
    End Property
    Public Property zMin As Integer
        Get
            Return _zMin
        End Get
        Set(value As Integer)
            _zMin = value
            OnPropertyChanged("zMin")
        End Set
    End Property
    Public Property zSec As Integer
        Get
            Return _zSec
        End Get
        Set(value As Integer)
            _zSec = value
            OnPropertyChanged("zSec")
        End Set
    End Property
    ''' <summary>
    ''' Set by fv_start_simulation as minutes from the start of the week.
    ''' </summary>
    Public Property zulu As Integer
        Get
            Return _zulu
        End Get
        Set(value As Integer)
            _zulu = value
            OnPropertyChanged("zulu")
        End Set
    End Property
    Public Property lDay As Integer
        Get
            Return _lDay
        End Get
        Set(value As Integer)
            _lDay = value
            OnPropertyChanged("lDay")
        End Set
    End Property
    Public Property lHr As Integer
        Get
            Return _lHr
        End Get
        Set(value As Integer)
            _lHr = value
            OnPropertyChanged("lHr")
        End Set
    End Property
    Public Property lMin As Integer
        Get
            Return _lMin
        End Get
        Set(value As Integer)
            _lMin = value
            OnPropertyChanged("lMin")
        End Set
    End Property
    Public Property local As Integer
        Get
            Return _local
        End Get
        Set(value As Integer)
            _local = value
            OnPropertyChanged("local")
        End Set
    End Property

#End Region
#End Region
End Class
