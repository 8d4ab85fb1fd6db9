' Drives the simulator's flight data in minutes of the week (0 to 10080). It shifts or removes a
' user-flown aircraft's flights, opens a status board at the airport nearest the user, builds
' general aviation round trips for every airport, and turns schedule legs near the current zulu
' time into simFlight objects. create_general_aviation_schedule runs create_genav once per size
' class; create_genav chains create_schedule round trips over seven days, moves them to zulu with
' calculate_zulu_offset and hands them to transfer_to_final. load_scheduled_flights pulls legs
' from get_scheduled_flights, which flags each one sim, and builds flights through
' create_flights_from_schedules. The shared flights list, the sim flags and the maintenance and
' update counters carry state between these calls.
Imports AviationMath
Imports DataContainers

Imports NodaTime

Imports utlSimulator.search

Partial Public Class utlSimulator
    Inherits PropertyChange


#Region "FS Simulator"
    ''' <summary>
    ''' Finds the first flight whose acID matches, marks it fs_end and moves all eight zulu and all
    ''' eight local times one minute later, wrapping through limit_time; e.g. a takeoff at 10080
    ''' becomes 10081 and wraps to 1. Only the first match is shifted, and any exception is
    ''' swallowed, so fields changed before a failure stay changed.
    ''' </summary>
    Public Sub fs_push_aircraft_back_one_minute(ByVal utlID As String)
        Try
            If flights.Count > 0 Then
                For Each sFlight As simFlight In flights
                    If sFlight.acID = utlID Then
                        sFlight.status = fltinfo.flight_phase.fs_end
                        With sFlight.times.zulu
                            .arrive = limit_time(.arrive + 1)
                            .board = limit_time(.board + 1)
                            .cancel = limit_time(.cancel + 1)
                            .complete = limit_time(.complete + 1)
                            .depart = limit_time(.depart + 1)
                            .land = limit_time(.land + 1)
                            .load = limit_time(.load + 1)
                            .takeoff = limit_time(.takeoff + 1)
                        End With
                        With sFlight.times.local
                            .arrive = limit_time(.arrive + 1)
                            .board = limit_time(.board + 1)
                            .cancel = limit_time(.cancel + 1)
                            .complete = limit_time(.complete + 1)
                            .depart = limit_time(.depart + 1)
                            .land = limit_time(.land + 1)
                            .load = limit_time(.load + 1)
                            .takeoff = limit_time(.takeoff + 1)
                        End With
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same as fs_push_aircraft_back_one_minute with a caller-chosen delay in minutes; a negative
    ''' delay moves times earlier, e.g. depart 3 with delay -5 gives -2, which limit_time turns into
    ''' 10078. Because limit_time adds or removes only one week, a delay beyond 10080 minutes leaves
    ''' times outside the week.
    ''' </summary>
    Public Sub fs_push_aircraft_back_time(ByVal utlID As String, ByVal delay As Integer)
        Try
            If flights.Count > 0 Then
                For Each sFlight As simFlight In flights
                    If sFlight.acID = utlID Then
                        sFlight.status = fltinfo.flight_phase.fs_end
                        With sFlight.times.zulu
                            .arrive = limit_time(.arrive + delay)
                            .board = limit_time(.board + delay)
                            .cancel = limit_time(.cancel + delay)
                            .complete = limit_time(.complete + delay)
                            .depart = limit_time(.depart + delay)
                            .land = limit_time(.land + delay)
                            .load = limit_time(.load + delay)
                            .takeoff = limit_time(.takeoff + delay)
                        End With
                        With sFlight.times.local
                            .arrive = limit_time(.arrive + delay)
                            .board = limit_time(.board + delay)
                            .cancel = limit_time(.cancel + delay)
                            .complete = limit_time(.complete + delay)
                            .depart = limit_time(.depart + delay)
                            .land = limit_time(.land + delay)
                            .load = limit_time(.load + delay)
                            .takeoff = limit_time(.takeoff + delay)
                        End With
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the push-back methods, this removes every flight with the matching acID, not just the
    ''' first; the lambda captures the local copy removeID.
    ''' </summary>
    Public Sub fs_remove_aircraft_from_sim(ByVal utlID As String)
        Dim removeID As String = utlID
        flights.RemoveAll(Function(f) f.acID = removeID)
    End Sub

    Public Sub fs_initiate_statusboard()
        Try
            ' Scans every airport, storing its distance from userLocation in apt.dist as a side
            ' effect, and keeps a clone of the nearest; on a tie the earlier airport wins because
            ' the test is strict.
            Dim closestDist As Double = Double.PositiveInfinity
            Dim closeAirport As New fltinfo.airport_information

            For Each apt As fltinfo.airport_information In info.airports
                apt.dist = DistanceBetweenPoints(userLocation, apt.loc)
                If apt.dist < closestDist Then
                    closestDist = apt.dist
                    closeAirport = DirectCast(apt.Clone, fltinfo.airport_information)
                End If
            Next

            ' The board starts only when the nearest airport has an ICAO code; it then becomes
            ' boardAirport, fsBoard is set, board flights are generated and fs_boardUpdated
            ' carries the departure and arrival lists. Any exception is swallowed.
            If Not closeAirport.icao = String.Empty Then
                boardAirport = DirectCast(closeAirport.Clone, fltinfo.airport_information)
                fsBoard = True
                generate_fs_board_flights()
                RaiseEvent fs_boardUpdated(sbDepFlights, sbArrFlights)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Only stores the type; nothing here regenerates the board.
    ''' </summary>
    Public Sub fs_change_board_type(ByVal sbType As StatusBoardType)
        boardType = sbType
    End Sub
    ''' <summary>
    ''' Turns the board off and empties sbFlights; boardAirport and the departure and arrival lists
    ''' are left as they are.
    ''' </summary>
    Public Sub fs_cancel_statusboard()
        fsBoard = False
        sbFlights.Clear()
    End Sub
#End Region

#Region "General Aviation Flights"
    ''' <summary>
    ''' Runs the three size classes in turn with one shared counter, so aircraft numbers continue
    ''' from small to medium to large; since acftNum is ByVal here, the caller's value is not
    ''' advanced. Per class the arguments are turnaround minutes, the local minute of the day a
    ''' return leg must arrive before, the first local minute of the day, speed, size and equipment
    ''' code; e.g. small aircraft fly from minute 420 (07:00) until before 1200 (20:00) with 30
    ''' minutes on the ground.
    ''' </summary>
    Private Function create_general_aviation_schedule(ByVal acftNum As Integer) As List(Of fltinfo.flight_schedule)
        Dim retList As New List(Of fltinfo.flight_schedule)

        create_genav(acftNum, retList, 30, 1200, 420, 130, "sml", "GM0")
        create_genav(acftNum, retList, 45, 1200, 360, 200, "med", "GH0")
        create_genav(acftNum, retList, 60, 1320, 360, 400, "lrg", "BH0")

        Return retList
    End Function
    ''' <summary>
    ''' For every airport, takes the ramp count and destination list of the size class; airports on
    ''' the no-GA list (small, medium) or no-biz list (large) get -1 ramps and so no aircraft. Each
    ''' aircraft then gets a week of back-to-back round trips, moved to zulu and appended to sched
    ''' under a new acftNumber. ground here is the stagger between aircraft start times at one
    ''' airport, distinct from gnd, the turnaround between legs.
    ''' </summary>
    Private Sub create_genav(ByRef acftNumber As Integer, ByRef sched As List(Of fltinfo.flight_schedule), ByVal gnd As Integer, ByVal max As Integer, ByVal begin As Integer, ByVal spd As Integer, ByVal pSize As String, ByVal eCode As String)
        Dim ramps, dec, n, offset As Integer
        Dim destCodes As List(Of String)
        Dim ground As Integer = 30
        Dim genFlights As List(Of scheduleEntry)

        For Each apt As fltinfo.airport_information In info.airports
            ramps = 0
            destCodes = New List(Of String)

            Select Case pSize.Trim.ToLower
                Case "sml"
                    ramps = apt.parking.sml_ramp
                    destCodes = apt.smlDest
                    If settings.nogaList.Contains(apt.icao) Then
                        ramps = -1
                        destCodes.Clear()
                    End If
                Case "med"
                    ramps = apt.parking.med_ramp
                    destCodes = apt.medDest
                    If settings.nogaList.Contains(apt.icao) Then
                        ramps = -1
                        destCodes.Clear()
                    End If
                Case Else
                    ramps = apt.parking.lrg_ramp
                    destCodes = apt.lrgDest
                    If settings.nobizList.Contains(apt.icao) Then
                        ramps = -1
                        destCodes.Clear()
                    End If
            End Select

            ' Destinations on the matching exclusion list are dropped so no aircraft is sent to an
            ' excluded airport.
            If ramps > 0 Then
                If destCodes.Count > 0 Then
                    Select Case pSize.Trim.ToLower
                        Case "lrg"
                            destCodes.RemoveAll(Function(x) settings.nobizList.Contains(x))
                        Case Else
                            destCodes.RemoveAll(Function(x) settings.nogaList.Contains(x))
                    End Select

                    ' dec is the index of the last aircraft to create (aircraft 0 to dec), with -1
                    ' meaning none. One ramp gives one small or large aircraft but no medium one;
                    ' two ramps give one aircraft; three or four ramps give two, the second
                    ' starting 30 minutes later. ground is not reset per airport, but with a
                    ' single aircraft n is 0 so the stagger has no effect.
                    dec = -1

                    Select Case ramps
                        Case 1
                            If pSize = "sml" Or pSize = "lrg" Then dec = 0
                        Case 2
                            dec = 0
                            ground = 0
                        Case 3, 4
                            dec = 1
                            ground = 30
                        Case Else
                            ' Taken from the size class's ramps and capped at 10 aircraft.
                            ' Example: 8 ramps give Fix(6.0) = 6 aircraft, so dec = 5, each
                            ' starting 15 minutes after the previous one.
                            Dim calc As Integer = CInt(Math.Min(10, Fix(ramps * 0.75)))
                            dec = calc - 1
                            ground = 15
                    End Select

                    ' The removal above can empty the list, and create_schedule needs a destination.
                    If dec >= 0 AndAlso destCodes.Count > 0 Then
                        For n = 0 To dec
                            genFlights = New List(Of scheduleEntry)
                            Dim day As Integer
                            For day = 0 To 6
                                Dim rTime As Integer
                                ' Example: small class with 3 ramps, aircraft n = 1 on day 2
                                ' starts at 2*1440 + 420 + 30*1 = 3330, and round trips are added
                                ' until one would not finish before 2*1440 + 1200 = 4080.
                                rTime = day * 1440 + begin + ground * n
                                Do While rTime < day * 1440 + max
                                    Dim sArray As List(Of scheduleEntry)
                                    sArray = create_schedule(apt, destCodes, rTime, day * 1440 + max, gnd, spd, acftNumber)
                                    If sArray Is Nothing Then Exit Do
                                    ' The next round trip may start only gnd minutes after the
                                    ' previous return arrival; create_schedule returning Nothing
                                    ' ends that day.
                                    rTime = sArray.Last.aTime + gnd
                                    genFlights.AddRange(sArray)
                                Loop
                            Next

                            If genFlights.Count > 0 Then
                                ' One offset, taken at the first departure, converts this
                                ' aircraft's whole week from local to zulu; e.g. at UTC+2 the
                                ' offset is 120, so a local departure of 425 becomes 305, and a
                                ' local 60 becomes -60 and wraps to 10020. An unknown zone gives
                                ' offset 0, leaving the times unchanged.
                                offset = calculate_zulu_offset(genFlights.First.dTime, apt)
                                For Each sEntry As scheduleEntry In genFlights
                                    sEntry.dTime = limit_time(sEntry.dTime - offset)
                                    sEntry.aTime = limit_time(sEntry.aTime - offset)
                                Next

                                ' Large aircraft cycle their equipment code per aircraft; because
                                ' eCode is ByVal and keeps its value across airports, the passed
                                ' BH0 yields BL0, BM0, BH0, BL0 and so on. Small and medium
                                ' aircraft keep the code passed in.
                                If pSize = "lrg" Then
                                    If eCode = "BL0" Then
                                        eCode = "BM0"
                                    ElseIf eCode = "BM0" Then
                                        eCode = "BH0"
                                    Else
                                        eCode = "BL0"
                                    End If
                                End If

                                transfer_to_final(sched, genFlights, eCode)
                                ' The number advances only for aircraft that got at least one leg,
                                ' so numbers stay contiguous.
                                acftNumber = acftNumber + 1
                            End If
                        Next
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds one round trip to a random destination: departure at sTime plus 0 to 14 random
    ''' minutes, distance / spd * 60 minutes each way, and gnd minutes on the ground at the
    ''' destination. Example: sTime 420, random 5, distance 130, spd 130 and gnd 30 give legs 425 to
    ''' 485 and 515 to 575. It returns Nothing when the return arrival would not come before
    ''' maxTime, else exactly two entries. destList must be non-empty, as GetRandom's upper bound is
    ''' exclusive.
    ''' </summary>
    Private Function create_schedule(ByRef apt As fltinfo.airport_information, ByVal destList As List(Of String), ByVal sTime As Integer, ByVal maxTime As Integer, ByVal gnd As Integer, ByVal spd As Integer, ByVal acftNum As Integer) As List(Of scheduleEntry)
        Dim destApt As fltinfo.airport_information
        Dim distance As Double
        Dim tempTime, eTime, spdTime, dIndex, randomValue, arrTime, srTime As Integer
        Dim newFlights As New List(Of scheduleEntry)

        dIndex = GetRandom(0, destList.Count)
        randomValue = GetRandom(0, 15)

        destApt = SearchRoutines.AirportByICAO(info.airports, destList(dIndex))

        distance = DistanceBetweenPoints(apt.loc, destApt.loc)
        srTime = sTime + randomValue
        ' CInt rounds the flight time to the nearest whole minute, with ties going to the even
        ' value.
        spdTime = CInt((distance / spd) * 60)
        tempTime = srTime + spdTime
        arrTime = tempTime + gnd
        eTime = arrTime + spdTime

        If eTime < maxTime Then
            newFlights.Add(New scheduleEntry With {
                           .dep = apt.icao,
                           .dISO = apt.iso,
                           .arr = destApt.icao,
                           .aISO = destApt.iso,
                           .dTime = srTime,
                           .aTime = tempTime,
                           .acftNum = acftNum,
                           .dTZ = apt.isoTZ,
                           .aTZ = destApt.isoTZ
                           })

            newFlights.Add(New scheduleEntry With {
            .dep = destApt.icao,
            .dISO = destApt.iso,
            .arr = apt.icao,
            .aISO = apt.iso,
            .dTime = arrTime,
            .aTime = eTime,
            .acftNum = acftNum,
            .dTZ = destApt.isoTZ,
            .aTZ = apt.isoTZ
            })

            Return newFlights
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Copies each entry into a flight_schedule with placeholder carrier and operator codes and
    ''' flight number -1; dLocal and aLocal receive the zulu times, as no zone conversion happens
    ''' here. acftNum becomes acftID, so every leg flown by one aircraft shares an ID.
    ''' </summary>
    Private Sub transfer_to_final(ByRef sched As List(Of fltinfo.flight_schedule), ByRef newFlights As List(Of scheduleEntry), ByVal eCode As String)
        Dim nFlight As fltinfo.flight_schedule

        For Each acft As scheduleEntry In newFlights

            nFlight = New fltinfo.flight_schedule With {.cCode = "XXX",
                                                        .oCode = "XXX",
                                                        .eCode = eCode,
                                                        .fltnum = -1,
                                                        .dep = acft.dep,
                                                        .dep_iso = acft.dISO,
                                                        .dZulu = acft.dTime,
                                                        .dLocal = acft.dTime,
                                                        .arr = acft.arr,
                                                        .arr_iso = acft.aISO,
                                                        .aZulu = acft.aTime,
                                                        .aLocal = acft.aTime,
                                                        .acftID = acft.acftNum
                                                        }
            sched.Add(nFlight)
        Next
    End Sub

    ''' <summary>
    ''' For each leg, looks up both airports and their tz database zones, takes each zone's UTC
    ''' offset at that leg's own time and adds it in minutes to the zulu time; e.g. dZulu 600 at an
    ''' airport on UTC-5 gives 600 - 300 = 300, passed through safe_ut_time. A missing airport only
    ''' beeps and leaves that leg unchanged; an unknown zone ID makes Tzdb.Item throw, and nothing
    ''' here catches it.
    ''' </summary>
    Private Sub update_schedule_local_times(ByRef theSchedule As List(Of fltinfo.flight_schedule))
        Dim zTime, aTime As Integer
        Dim offsetTime, aOffsetTime As Offset
        Dim thisZone, anAzone As DateTimeZone
        Dim dPort, aPort As fltinfo.airport_information
        Dim curTime, aCurrTime As Instant

        For Each afsch As fltinfo.flight_schedule In theSchedule
            dPort = SearchRoutines.AirportByICAO(info.airports, afsch.dep)
            aPort = SearchRoutines.AirportByICAO(info.airports, afsch.arr)

            If dPort IsNot Nothing AndAlso aPort IsNot Nothing Then
                zTime = afsch.dZulu
                aTime = afsch.aZulu
                With DateTimeZoneProviders.Tzdb
                    thisZone = .Item(dPort.isoTZ.Trim)
                    anAzone = .Item(aPort.isoTZ.Trim)
                End With
                curTime = Instant.FromUnixTimeSeconds(get_epoch_seconds(afsch.dZulu))
                aCurrTime = Instant.FromUnixTimeSeconds(get_epoch_seconds(afsch.aZulu))
                offsetTime = thisZone.GetUtcOffset(curTime)
                aOffsetTime = anAzone.GetUtcOffset(aCurrTime)

                afsch.dLocal = safe_ut_time(CInt(afsch.dZulu + offsetTime.ToTimeSpan.TotalMinutes))
                afsch.aLocal = safe_ut_time(CInt(afsch.aZulu + aOffsetTime.ToTimeSpan.TotalMinutes))
            Else
                Beep()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Shuffles a size class's destination list only where the airport has ramps of that class;
    ''' other lists keep their order.
    ''' </summary>
    Private Sub randomize_destinations()
        For Each apt As fltinfo.airport_information In info.airports
            If apt.parking.sml_ramp > 0 Then
                randomize_airport_destinations(apt.smlDest)
            End If
            If apt.parking.med_ramp > 0 Then
                randomize_airport_destinations(apt.medDest)
            End If
            If apt.parking.lrg_ramp > 0 Then
                randomize_airport_destinations(apt.lrgDest)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Fisher-Yates shuffle in place: position n swaps with a random index from n to the last, so
    ''' every order can result; an empty list leaves range at -1 and the loop does not run. The
    ''' shuffles below repeat this pattern.
    ''' </summary>
    Private Sub randomize_airport_destinations(ByRef aptList As List(Of String))
        Dim range As Integer = aptList.Count - 1
        Dim swap As String
        Dim r As New Random
        Dim n, rNum As Integer

        For n = 0 To range
            rNum = r.Next(n, range + 1)
            With aptList
                swap = .Item(rNum)
                .Item(rNum) = .Item(n)
                .Item(n) = swap
            End With
        Next
    End Sub

    ''' <summary>
    ''' Steps 5, 10, ..., 100 and then back to 5; from 0 the first value is 5, and from 100 the sum
    ''' 105 exceeds 100 so it restarts at 5.
    ''' </summary>
    Private Function nextPercentage(ByVal curPercentage As Integer) As Integer
        Return CInt(IIf(curPercentage + 5 > 100, 5, curPercentage + 5))
    End Function
    ''' <summary>
    ''' Same in-place shuffle, for the integer maintenance values.
    ''' </summary>
    Private Sub RandomizeMaintenance(ByRef maintenanceList As List(Of Integer))
        Dim range As Integer = maintenanceList.Count - 1
        Dim swap As Integer
        Dim r As New Random
        Dim n, rNum As Integer

        For n = 0 To range
            rNum = r.Next(n, range + 1)
            With maintenanceList
                swap = .Item(rNum)
                .Item(rNum) = .Item(n)
                .Item(n) = swap
            End With
        Next
    End Sub
    ''' <summary>
    ''' Same in-place shuffle, for a string bucket.
    ''' </summary>
    Private Sub RandomizeRepaintBucket(ByRef bucket As List(Of String))
        Dim range As Integer = bucket.Count - 1
        Dim swap As String
        Dim r As New Random
        Dim n, rNum As Integer

        For n = 0 To range
            rNum = r.Next(n, range + 1)
            With bucket
                swap = .Item(rNum)
                .Item(rNum) = .Item(n)
                .Item(n) = swap
            End With
        Next
    End Sub
    Private Sub RandomizePercentage(ByRef ids As List(Of Integer))
        Dim range As Integer = ids.Count - 1
        Dim swap As Integer
        Dim r As New Random
        Dim n, rNum As Integer

        For n = 0 To range
            rNum = r.Next(n, range + 1)
            swap = ids(rNum)
            ids(rNum) = ids(n)
            ids(n) = swap
        Next
    End Sub
    ''' <summary>
    ''' Same in-place shuffle; it reorders the passed list of schedule entries.
    ''' </summary>
    Private Sub RandomizeSchedule(ByRef flights As List(Of fltinfo.flight_schedule))
        Dim range As Integer = flights.Count - 1
        Dim swap As fltinfo.flight_schedule
        Dim r As New Random
        Dim n, rNum As Integer

        For n = 0 To range
            rNum = r.Next(n, range + 1)
            swap = flights(rNum)
            flights(rNum) = flights(n)
            flights(n) = swap
        Next
    End Sub
    Private Sub RandomizeStringList(ByRef theList As List(Of String))
        Dim range As Integer = theList.Count - 1
        Dim swap As String
        Dim r As New Random
        Dim n, rNum As Integer

        For n = 0 To range
            rNum = r.Next(n, range + 1)
            swap = theList(rNum)
            theList(rNum) = theList(n)
            theList(n) = swap
        Next
    End Sub

    ''' <summary>
    ''' Advances before reading and wraps at 100, so it reads indices 1 to 99 and then 0;
    ''' maintenanceList needs at least 100 entries.
    ''' </summary>
    Private Function nextMaintenanceValue() As Integer
        _curMaintenance += 1
        If _curMaintenance >= 100 Then _curMaintenance = 0
        Return maintenanceList(_curMaintenance)
    End Function
    ''' <summary>
    ''' Increments before returning and wraps at 30, so each call yields a value from 0 to 29 in
    ''' rotation.
    ''' </summary>
    Private Function nextUpdateValue() As Integer
        _curUpdateSecond += 1
        If _curUpdateSecond >= 30 Then _curUpdateSecond = 0
        Return _curUpdateSecond
    End Function
    ''' <summary>
    ''' Var And 1 is 1 for odd and 0 for even, negated to -1 or 0, which CBool maps to True or
    ''' False; a negative odd number also gives True because its low bit is set.
    ''' </summary>
    Private Function IsOdd(ByVal Var As Integer) As Boolean
        Return CBool(-(Var And 1))
    End Function
    ''' <summary>
    ''' Wraps a minute-of-week value by one week at most: 10081 becomes 1 and -1 becomes 10079;
    ''' 10080 itself is kept, and values more than a week outside the range stay outside.
    ''' </summary>
    Private Function limit_time(ByVal inTime As Integer) As Integer
        Dim retTime As Integer = inTime
        If retTime > 10080 Then retTime -= 10080
        If retTime < 0 Then retTime += 10080
        Return retTime
    End Function
    ''' <summary>
    ''' Uses the shared simRandom; min is inclusive and max exclusive, so GetRandom(0, 15) yields 0
    ''' to 14, and min greater than max throws.
    ''' </summary>
    Public Function GetRandom(min As Integer, max As Integer) As Integer
        Return simRandom.Next(min, max)
    End Function
    ''' <summary>
    ''' Converts the minute-of-week through get_epoch_seconds and returns the zone's UTC offset at
    ''' that instant in minutes, positive east of UTC; any failure, such as an unknown isoTZ, gives
    ''' 0.
    ''' </summary>
    Private Function calculate_zulu_offset(ByVal local As Integer, ByVal apt As fltinfo.airport_information) As Integer
        Try
            Dim Tz As IDateTimeZoneProvider = DateTimeZoneProviders.Tzdb
            Dim TimeZone As DateTimeZone = Tz.Item(apt.isoTZ.Trim)
            Dim curTime As Instant = Instant.FromUnixTimeSeconds(get_epoch_seconds(local))
            Dim zoneOffset As Offset = TimeZone.GetUtcOffset(curTime)
            Return CInt(zoneOffset.ToTimeSpan.TotalMinutes)
        Catch ex As Exception
            Return 0
        End Try
    End Function

#End Region

#Region "Load Schedule"

    ''' <summary>
    ''' Returns True if a stream to settings.connectivityAddress opens and False on any exception;
    ''' the Using blocks dispose the stream and client on both paths.
    ''' </summary>
    Private Function internetAvailable() As Boolean
        Try
            Using client As New System.Net.WebClient
                Using client.OpenRead(settings.connectivityAddress)
                    Return True
                End Using
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Any category other than active counts as a base load. If create_flights_from_schedules
    ''' returns Nothing, AddRange throws and the error reaches the message box below, as does any
    ''' failure in the tail lookup.
    ''' </summary>
    Private Sub load_scheduled_flights(ByVal fType As flight_category)
        Dim isBase As Boolean = (fType <> flight_category.active)
        Dim schedList As List(Of fltinfo.flight_schedule) = get_scheduled_flights(fType)
        Try
            If schedList IsNot Nothing Then
                ' A full load (All, SCHEDULED) replaces the whole flight list, and an active load
                ' is appended. Tail numbers are reassigned for every flight in the list, not only
                ' for the new ones.
                If isBase Then flights.Clear()
                flights.AddRange(create_flights_from_schedules(schedList))
                If flights.Count > 0 Then
                    For Each afsch As simFlight In flights
                        afsch.tailNumber = SearchRoutines.TailNumberByID(tails, afsch.connectID).tailNumber
                    Next
                End If
            End If
        Catch ex As Exception
            Dim errorMessage As String = "Ultimate Traffic Live has encountered as problem while loading the schedule data, error: " & ex.ToString
            MsgBox(errorMessage, MsgBoxStyle.Critical, "Ultimate Traffic Live")
        End Try
    End Sub

    ''' <summary>
    ''' The window is 120 minutes either side of zulu, wrapped into the week; e.g. zulu 60 gives
    ''' start 10020 and end 180, and zulu 10000 gives start 9880 and end 40. Any exception returns
    ''' Nothing.
    ''' </summary>
    Private Function get_scheduled_flights(ByVal fType As flight_category) As List(Of fltinfo.flight_schedule)
        Dim flightList As New List(Of fltinfo.flight_schedule)
        Dim startTime, endTime, n As Integer

        Try
            startTime = CInt(IIf(zulu - 120 < 0, zulu - 120 + 10080, zulu - 120))
            endTime = zulu
            endTime = CInt(IIf(zulu + 120 > 10079, zulu + 120 - 10080, zulu + 120))

            ' A leg is flagged sim once it is made into a flight. Every load but active starts
            ' afresh, and a leg that has left the window is freed for the next week.
            For Each s As fltinfo.flight_schedule In sched.flight
                If fType <> flight_category.active OrElse Not time_in_range(startTime, endTime, s.dZulu) Then s.sim = False
            Next

            Select Case fType
                Case flight_category.All, flight_category.SCHEDULED
                    flightList = (From sched As fltinfo.flight_schedule In sched.flight
                                    Where time_in_range(startTime, endTime, sched.dZulu) And Not (sched.sim)).ToList
                Case flight_category.active
                    flightList = (From sched As fltinfo.flight_schedule In sched.flight
                                    Where time_in_range(startTime, endTime, sched.dZulu) And Not (sched.sim)).ToList
            End Select
            ' Marking returned legs keeps the next active load from picking them again while they
            ' remain in the window.
            For Each s As fltinfo.flight_schedule In flightList
                s.sim = True
            Next

            Return flightList
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Sorts by zulu departure, then deals out 5, 10, ..., 100 in that order and repeats, so
    ''' consecutive departures get different levels and each run of 20 covers every level once.
    ''' </summary>
    Private Sub assign_traffic_percentage(ByRef theSchedules As List(Of fltinfo.flight_schedule))
        Dim percentage As Integer = 0
        theSchedules.Sort(Function(x, y) x.dZulu.CompareTo(y.dZulu))
        For Each sched As fltinfo.flight_schedule In theSchedules
            percentage = nextPercentage(percentage)
            sched.pct = percentage
        Next
    End Sub

    ''' <summary>
    ''' Each simFlight is built with the current zulu time and settings and takes one maintenance
    ''' value and one update value, even when it is then dropped as cancelled; such a leg stays
    ''' flagged sim from get_scheduled_flights, so active loads in the same window skip it. Any
    ''' exception shows a message box and returns Nothing.
    ''' </summary>
    Private Function create_flights_from_schedules(ByRef schedules As List(Of fltinfo.flight_schedule)) As List(Of simFlight)
        Dim flightList As New List(Of simFlight)
        Dim sFlight As simFlight

        Try
            For Each afsch As fltinfo.flight_schedule In schedules
                sFlight = New simFlight(afsch, zulu, settings.use24Hour, nextMaintenanceValue, maintenanceMax, nextUpdateValue, simRandom, info, productPath, _plansDictionary, settings.doWeatherDelay)
                If sFlight IsNot Nothing AndAlso Not sFlight.status = fltinfo.flight_phase.cancel Then _
                flightList.Add(sFlight)
            Next
            Return flightList
        Catch ex As Exception
            Dim errorMessage As String = "Ultimate Traffic Live has encountered as problem while creating flights, error: " & ex.ToString
            MsgBox(errorMessage, MsgBoxStyle.Critical, "Ultimate Traffic Live")
            Return Nothing
        End Try
    End Function
#End Region

End Class
