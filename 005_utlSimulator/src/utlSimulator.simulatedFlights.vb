' Runs the simulated flight list on each tick. Finished flights are pruned, flights that are due
' advance their own positions, and the results are rebuilt, under PadLock, into the map's draw
' list and the departure or arrival status board. A second path serves the flight simulator: at
' start it caches the limit lists, loads schedules and spawns ground, flight-plan and touch-and-go
' aircraft. On each update it repeats the flight advance, does airport work once a minute and
' hands nearby in-flight traffic out through fs_enrouteAircraftReady. Cruise altitudes are chosen
' from the route's heading and then lowered to what the trip length allows.
Imports System.Xml.Serialization
Imports NodaTime
Imports DataContainers
Imports DataContainers.FltSim
Imports DataContainers.fltinfo
Imports DataContainers.UI
Imports DataContainers.simulation


Partial Class utlSimulator
    Inherits PropertyChange

#Region "Events"
#End Region


#Region "Private Variables"
#End Region


#Region "Private Subs"
    Public Function get_cruise_altitude(ByRef sf As simFlight) As Integer
        If Not sf.flightPlan Is Nothing Then
            ' Headings from 0 up to but not including 180 ask target_altitude for odd thousands of
            ' feet; every other heading asks for even thousands.
            Dim head As Double = AviationMath.AviationMath.HeadingBetweenPoints(sf.dep.loc, sf.arr.loc)
            Dim crzAlt As Integer = target_altitude(sf.equip.crzAlt, IIf(head >= 0 And head < 180, True, False))

            ' If finalize_altitude throws, the heading-adjusted altitude is still used. Only a
            ' flight without a flight plan keeps the equipment's raw cruise altitude.
            Try
                Return finalize_altitude(crzAlt, sf.dep.alt, sf.flightPlan.distance, sf.equip.crzSpd)
            Catch

            End Try

            Return crzAlt
        End If

        Return sf.equip.crzAlt
    End Function
    ''' <summary>
    ''' Lowers the target in 2000 ft steps until the climb fits the trip, then may shift it by 2000
    ''' ft. Both moves keep the odd or even thousands set by target_altitude. Example: target 35000,
    ''' depAlt 0, dist 200, crzSpd 450 gives distRate (120 / 450) * 60 = 16. The ratio 35000 / 1500
    ''' = 23.3 is too high, and so is every step down to 25000 (16.7). At 23000 the ratio is 15.3,
    ''' which fits, so the result is 21000, 23000 or 25000.
    ''' </summary>
    Private Function finalize_altitude(ByVal target As Integer, ByVal depAlt As Integer, ByVal dist As Double, ByVal crzSpd As Double) As Integer
        Dim lenAlt As Integer = target - depAlt
        Dim ratio As Double = lenAlt / 1500.0
        ' If crzSpd is zero the Double division gives Infinity rather than an exception, so no
        ' step-down happens.
        Dim distRate As Double = ((dist * 0.6) / crzSpd) * 60

        If ratio > distRate Then
            target -= 2000
            Return finalize_altitude(target, depAlt, dist, crzSpd)
        End If

        Randomize()
        ' Rnd returns a value from 0 up to but not including 1, so check is 1, 2 or 3, each about
        ' equally likely.
        Dim check As Integer = Int(3 * Rnd() + 1)

        ' Below 21000 ft the stepped-down altitude is returned unchanged, with no random shift.
        If target >= 21000 Then
            Select Case check
                Case 1
                    Return target - 2000
                Case 2
                    Return target
                Case Else
                    Return target + 2000
            End Select
        End If

        Return target
    End Function
    Private Function target_altitude(ByVal crzAlt As Integer, ByVal useOdd As Boolean) As Integer
        ' Assigning the Double quotient to an Integer rounds it, with halves going to the even
        ' number. So 35500 gives 36 and 34500 gives 34.
        Dim crzTest As Integer = crzAlt / 1000

        ' Example: 34000 with useOdd becomes 35000, and 34000 without useOdd stays 34000. Raising
        ' by 1000 never lowers the altitude.
        Select Case useOdd
            Case True
                If IsOdd(crzTest) Then
                    Return crzAlt
                Else
                    Return crzAlt + 1000
                End If
            Case False
                If IsOdd(crzTest) Then
                    Return crzAlt + 1000
                Else
                    Return crzAlt
                End If
        End Select

        ' Only reached if neither case matches, which a Boolean can't do.
        Return crzAlt
    End Function
    Private Sub update_simulated_flights()
        Try

            ' Flights are advanced from 30 minutes before their scheduled departure on; those due
            ' later in the 120-minute load window keep the status they were made with. A flight
            ' is placed at once, then advanced half a minute at its own second and 30 seconds later.
            Dim minZulu As Integer = limit_time(zulu + 30)

            ' Cleaning runs first, so removed flights are neither advanced nor counted in
            ' numFlights.
            clean_simflights()
            For Each sf As simFlight In (From flight In flights
                                           Where Not time_in_range(limit_time(minZulu + 1), limit_time(zulu + 120), flight.times.zulu.schedDeparture) _
                                           And flight.isComplete = False And (flight.updateSecond = zSec Mod 30 Or Not flight.posCreated)).ToList

                ' Each selected flight advances from the current zulu minute on its own.
                sf.update_simulated_flight(zulu)
            Next

            ' The draw list and board are built after every flight has advanced, so both show this
            ' tick's positions.
            generate_draw_flights()
            ' The board event is raised only when zSec is 0, once per minute, though the board
            ' list is rebuilt on every call.
            generate_board_flights(IIf(zSec = 0, True, False))
            numFlights = flights.Count

        Catch ex As Exception
            ' Any failure pauses simClock before the message box is shown, so the simulation stops
            ' rather than keep failing on each tick.
            simClock.isPaused = True
            Dim errStr As String = "Ultimate Traffic Live encountered an error in the simulation update routine, " & _
                "ex: " & ex.ToString

            MsgBox(errStr, MsgBoxStyle.Critical, "Ultimate Traffic Live")
        End Try
    End Sub
    ''' <summary>
    ''' Every exception is swallowed. The RemoveAll calls run in order, so a failure in a later one
    ''' keeps the removals already done.
    ''' </summary>
    Private Sub clean_simflights()
        Try

            'clean complete flights
            flights.RemoveAll(Function(match) (match.isComplete = True))
            flights.RemoveAll(Function(match) (match.status = flight_phase.remove))
            flights.RemoveAll(Function(match) (match.simIsRunning = False))
            flights.RemoveAll(Function(match) (match.status = flight_phase.timed_out))

        Catch ex As Exception

        End Try

    End Sub
    Private Sub generate_draw_flights()
        Try

            ' drawFlights is cleared and refilled while PadLock is held, so code that also locks
            ' PadLock never sees it half built.
            SyncLock PadLock
                Dim eqpList As List(Of String) = create_limit_list(settings.onlyEquipment)
                Dim acList As List(Of String) = create_limit_list(settings.onlyAirline)
                Dim aptList As List(Of String) = create_limit_list(settings.onlyAirport)
                Dim not_eqpList As List(Of String) = create_limit_list(settings.notEquipment)
                Dim not_acList As List(Of String) = create_limit_list(settings.notAirline)
                Dim not_aptList As List(Of String) = create_limit_list(settings.notAirport)
                drawFlights.Clear()

                ' INCLUDE uses only the only* lists and EXCLUDE only the not* lists.
                Select Case settings.limitType
                    ' A flight must pass every non-empty list. Its airport passes if either end is
                    ' listed. If limitType is neither INCLUDE nor EXCLUDE, drawFlights stays
                    ' empty.
                    Case simLimitType.INCLUDE
                        ' Only flights in the air have a position to draw.
                        Dim dFlights As List(Of simFlight) = (From flight In flights
                                                              Where flight.status = flight_phase.in_flight).ToList

                        ' When doUnconnected is off, GA flights are dropped. Turning off both
                        ' showDomestic and showInternational leaves nothing to draw.
                        If Not settings.doUnconnected Then dFlights = (From sflt In dFlights Where sflt.isGA = False).ToList
                        If Not settings.showDomestic Then dFlights = (From sflt In dFlights Where sflt.intl = True).ToList
                        If Not settings.showInternational Then dFlights = (From sflt In dFlights Where sflt.intl = False).ToList
                        If Not eqpList Is Nothing Then dFlights = (From sflt In dFlights Where eqpList.Contains(sflt.equip.code) = True).ToList
                        If Not acList Is Nothing Then dFlights = (From sflt In dFlights Where acList.Contains(sflt.car.code) = True).ToList
                        If Not aptList Is Nothing Then dFlights = (From sflt In dFlights Where aptList.Contains(sflt.dep.icao) = True Or aptList.Contains(sflt.arr.icao)).ToList

                        For Each sf As simFlight In dFlights
                            Dim title As String = sf.dep.iata & " - " & sf.arr.iata

                            drawFlights.Add(New aircraft_drawing_information(sf.acID, sf.callsign, sf.equip.drawSize, sf.curSimPos,
                                                                             sf.equip.code, title))
                        Next
                    ' A flight is dropped if it matches any list. For airports, both the departure
                    ' and the arrival must be absent from the list.
                    Case simLimitType.EXCLUDE
                        Dim dFlights As List(Of simFlight) = (From flight In flights
                                                              Where flight.status = flight_phase.in_flight).ToList

                        If Not settings.doUnconnected Then dFlights = (From sflt In dFlights Where sflt.isGA = False).ToList
                        If Not settings.showDomestic Then dFlights = (From sflt In dFlights Where sflt.intl = True).ToList
                        If Not settings.showInternational Then dFlights = (From sflt In dFlights Where sflt.intl = False).ToList
                        If Not not_eqpList Is Nothing Then dFlights = (From sflt In dFlights Where not_eqpList.Contains(sflt.equip.code) = False).ToList
                        If Not not_acList Is Nothing Then dFlights = (From sflt In dFlights Where not_acList.Contains(sflt.car.code) = False).ToList
                        If Not not_aptList Is Nothing Then dFlights = (From sflt In dFlights Where not_aptList.Contains(sflt.dep.icao) = False And not_aptList.Contains(sflt.arr.icao) = False).ToList

                        For Each sf As simFlight In dFlights
                            Dim title As String = sf.dep.iata & " - " & sf.arr.iata

                            drawFlights.Add(New aircraft_drawing_information(sf.acID, sf.callsign, sf.equip.drawSize, sf.curSimPos, sf.equip.code, title))
                        Next
                End Select

                ' Kept in step with drawFlights inside the same lock.
                numDrawFlights = drawFlights.Count

            End SyncLock

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Nothing means "no limit" to every caller. In Visual Basic a Nothing string equals
    ''' String.Empty, so an unset setting also gives Nothing. Entries are split on commas only and
    ''' not trimmed, so "A, B" yields "A" and " B".
    ''' </summary>
    Private Function create_limit_list(ByVal inString As String) As List(Of String)
        If inString = String.Empty Then Return Nothing
        Dim outList As List(Of String) = inString.Split(",").ToList

        Return outList
    End Function
    Private Sub generate_board_flights(ByVal passEvent As Boolean)
        Try
            ' sbFlights is shared in the same way as drawFlights. The event is raised only after
            ' the lock is released.
            SyncLock PadLock
                sbFlights.Clear()

                If Not boardAirport Is Nothing Then
                    Dim icao As String = boardAirport.icao
                    Dim bType As StatusBoardType = boardType
                    ' With doUnconnected on, flights whose local scheduled time is as low as -99
                    ' are kept; otherwise only times of 0 or more are kept.
                    Dim timeOffset As Integer = IIf(settings.doUnconnected, -99, 0)

                    Select Case boardType
                        Case StatusBoardType.DEPARTURE_BOARD
                            For Each sf As simFlight In (From flight In flights
                                                         Where flight.dep.icao = icao _
                                                         And flight.times.local.schedDeparture >= timeOffset).ToList
                                ' Ground phases are always listed on the departure board; a flight
                                ' in the air only for a while after its departure.
                                Select Case sf.status
                                    Case flight_phase.on_ground, flight_phase.delayed_on_ground, flight_phase.boarding,
                                         flight_phase.taxi_out
                                        sbFlights.Add(newBoardFlight(sf, bType))
                                    Case flight_phase.in_flight
                                        ' Airborne flights stay on the departure board for 30
                                        ' minutes after scheduled departure. The end time wraps
                                        ' past 10080 to the start of the range.
                                        Dim empDep As Integer = sf.times.zulu.schedDeparture + 30
                                        If empDep > 10080 Then empDep -= 10080

                                        If empDep < sf.times.zulu.schedDeparture Then
                                            ' And binds tighter than Or, so this reads as (sched
                                            ' to 10080) or (0 to empDep). Example: sched 10070
                                            ' gives empDep 20, so the flight shows while zulu is
                                            ' 10070–10080 or 0–20.
                                            If zulu >= sf.times.zulu.schedDeparture And zulu <= 10080 Or zulu >= 0 And zulu <= empDep Then
                                                sbFlights.Add(newBoardFlight(sf, bType))
                                            End If
                                        Else
                                            If zulu >= sf.times.zulu.schedDeparture And zulu <= empDep Then
                                                sbFlights.Add(newBoardFlight(sf, bType))
                                            End If
                                        End If
                                End Select
                            Next

                        Case StatusBoardType.ARRIVAL_BOARD
                            For Each sf As simFlight In (From flight In flights
                                                         Where flight.arr.icao = icao _
                                                         And flight.times.local.schedArrival >= timeOffset).ToList
                                ' An arrival is listed from the ground phases before departure
                                ' until deplaning. Any other status leaves it off the board.
                                Select Case sf.status
                                    Case flight_phase.on_ground, flight_phase.delayed_on_ground, flight_phase.boarding,
                                        flight_phase.taxi_out
                                        sbFlights.Add(newBoardFlight(sf, bType))
                                    Case flight_phase.in_flight, flight_phase.taxi_in, flight_phase.deplaning
                                        sbFlights.Add(newBoardFlight(sf, bType))
                                End Select
                            Next

                    End Select
                End If
            End SyncLock

            If passEvent Then RaiseEvent sb_boardUpdated()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds one board row. The city and time shown come from the end opposite the board:
    ''' departures show the arrival city and scheduled departure time, and arrivals show the
    ''' reverse.
    ''' </summary>
    Private Function newBoardFlight(ByRef flt As simFlight, bType As StatusBoardType) As DataContainers.simulation.sb_flight_info
        Dim sbf As New sb_flight_info
        With sbf
            .acID = flt.acID
            .car = flt.car
            .oper = flt.oper
            .fltNum = flt.fltNum
            .times = flt.times
            .status = flt.status
            .fsStatus = flt.fsState
            .tailNumber = flt.tailNumber
            ' IIf evaluates both branches, so both dep and arr are read whatever bType is.
            .display_city = IIf(bType = StatusBoardType.DEPARTURE_BOARD, flt.arr.location_name, flt.dep.location_name)
            .display_time = IIf(bType = StatusBoardType.DEPARTURE_BOARD, flt.times.local.schedDeparture, flt.times.local.schedArrival)
            .equip_code = flt.equip.useCode
            .equip_name = flt.equip.name
            .bType = bType
        End With


        Return sbf
    End Function
    Private Sub reset_simulation()
        ' When flights is already empty, drawFlights is left as it is.
        If flights.Count > 0 Then
            flights.Clear()
            drawFlights.Clear()
        End If
    End Sub
    Private Sub restart_simulator()
        ' The clock stays paused while schedules reload and resumes only after the load returns.
        simClock.isPaused = True
        load_scheduled_flights(flight_category.SCHEDULED)
        simClock.isPaused = False
        isRunning = True
        ' Passes True so the board event is raised now rather than waiting for second 0.
        generate_board_flights(True)
    End Sub
    Private Sub fs_update_active_flights()
        Try
            ' Both steps share one Try, so if the flight-plan step throws, enroute aircraft are
            ' skipped for this call.
            generate_flightplan_aircraft()
            generate_enroute_aircraft()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub fs_update_simulated_flights()
        Try
            ' Selects flights exactly as update_simulated_flights does, but builds no draw list.
            Dim minZulu As Integer = limit_time(zulu + 30)

            clean_simflights()
            For Each sf As simFlight In (From flight In flights
                                           Where Not time_in_range(limit_time(minZulu + 1), limit_time(zulu + 120), flight.times.zulu.schedDeparture) _
                                           And flight.isComplete = False And (flight.updateSecond = zSec Mod 30 Or Not flight.posCreated)).ToList

                sf.update_simulated_flight(zulu)
            Next

            ' _prevMinute is set only after all three calls succeed. If one throws, the catch
            ' skips the assignment and the per-minute work runs again on the next call.
            If _prevMinute <> zMin Then
                update_distance_to_airports()
                generate_ground_aircraft()
                generate_touch_and_go_aircraft()

                _prevMinute = zMin
            End If

            If fsBoard = True Then
                ' The simulator board is rebuilt and sent on every call while fsBoard is set, not
                ' only once per minute.
                generate_fs_board_flights()
                RaiseEvent fs_boardUpdated(sbDepFlights, sbArrFlights)
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub fs_start_utl_simulation()
        ' Must come first: generate_enroute_aircraft filters against the cached limits, and it
        ' reads them only through this call.
        generate_limits()
        update_distance_to_airports()
        load_scheduled_flights(flight_category.SCHEDULED)
        generate_flight_report(100)
        generate_ground_aircraft()
        generate_flightplan_aircraft()
        generate_touch_and_go_aircraft()
    End Sub
#End Region


#Region "Enroute Aircraft Functions"
    ''' <summary>
    ''' Caches the parsed limit lists once. Later changes to the settings take effect only when this
    ''' runs again.
    ''' </summary>
    Private Sub generate_limits()
        With limits
            .eqpList = create_limit_list(settings.onlyEquipment)
            .airList = create_limit_list(settings.onlyAirline)
            .aptList = create_limit_list(settings.onlyAirport)
            .not_eqpList = create_limit_list(settings.notEquipment)
            .not_airList = create_limit_list(settings.notAirline)
            .not_aptList = create_limit_list(settings.notAirport)
        End With
    End Sub
    Private Sub generate_enroute_aircraft()
        Dim eroutes As New List(Of enroute_Information)
        ' connectID is the aircraft ID; -1 means the flight has no aircraft.
        Dim eflights As List(Of simFlight) = (From sf As simFlight In flights
                                              Where sf.isLanding = False And sf.isParked = False And sf.isSimAircraft = False And _
                                              sf.connectID >= 0 And sf.isDeparting = False).ToList
        ' Any zero latitude or longitude at either end removes the flight, including real
        ' coordinates on the equator or the prime meridian.
        eflights = (From sf As simFlight In eflights
                    Where sf.dep.loc.Lat <> 0 And sf.dep.loc.Lon <> 0).ToList
        eflights = (From sf As simFlight In eflights
                    Where sf.arr.loc.Lat <> 0 And sf.arr.loc.Lon <> 0).ToList

        eflights = (From sf As simFlight In eflights
                    Where sf.arr.subMode = 1).ToList

        eflights = (From sf As simFlight In eflights
                    Where sf.status = flight_phase.in_flight).ToList


        ' Limits apply here only when limitInSim is set. The airport lists check the departure
        ' airport only, and GA flights are not filtered out as they are for drawing.
        If settings.limitInSim Then
            Select Case settings.limitType
                Case simLimitType.INCLUDE
                    If Not settings.showDomestic Then eflights = (From sf In eflights Where sf.intl = True).ToList
                    If Not settings.showInternational Then eflights = (From sf In eflights Where sf.intl = False).ToList

                    If Not limits.eqpList Is Nothing Then
                        eflights = (From sf In eflights
                                    Where limits.eqpList.Contains(sf.equip.code)).ToList
                    End If

                    If Not limits.airList Is Nothing Then
                        eflights = (From sf In eflights
                                    Where limits.airList.Contains(sf.car.code)).ToList
                    End If

                    If Not limits.aptList Is Nothing Then
                        eflights = (From sf In eflights
                                    Where limits.aptList.Contains(sf.dep.icao)).ToList
                    End If

                Case simLimitType.EXCLUDE
                    If Not settings.showDomestic Then eflights = (From sf In eflights Where sf.intl = True).ToList
                    If Not settings.showInternational Then eflights = (From sf In eflights Where sf.intl = False).ToList

                    If Not limits.not_eqpList Is Nothing Then
                        eflights = (From sf In eflights
                                    Where Not limits.not_eqpList.Contains(sf.equip.code)).ToList
                    End If

                    If Not limits.not_airList Is Nothing Then
                        eflights = (From sf In eflights
                                    Where Not limits.not_airList.Contains(sf.car.code)).ToList
                    End If

                    If Not limits.not_aptList Is Nothing Then
                        eflights = (From sf In eflights
                                    Where Not limits.not_aptList.Contains(sf.dep.icao)).ToList
                    End If
            End Select
        End If

        For Each sf As simFlight In eflights
            Dim dist As Double = AviationMath.AviationMath.DistanceBetweenPoints(userLocation, sf.curSimPos.loc)

            ' Only flights between 5 and 50 from userLocation, in the units DistanceBetweenPoints
            ' returns, are offered. fsCount is set to 2 for every flight in that range, even one
            ' later rejected for a missing title or plan.
            If dist >= 5 And dist <= 50 Then
                sf.fsCount = 2
                Dim newEnroute As New enroute_Information
                With newEnroute
                    .cCode = sf.car.code
                    .oCode = sf.oper.code
                    .eCode = sf.equip.code
                    .icao = sf.dep.icao
                    .arr = sf.arr.icao
                    .fltnum = sf.fltNum
                    .acftID = sf.connectID
                    .simID = sf.acID
                    .tailNumber = sf.tailNumber
                    .title = retrieve_repaint(sf.car.code, sf.oper.code, sf.equip.code)
                    ' The flight plan is written for every in-range flight before the empty-name
                    ' checks decide whether it is sent.
                    .planName = write_ai_flight_plan(sf)
                    .pct = sf.curSimPos.pct
                    .isGA = sf.isGA
                    .density = sf.density
                    ' GA flights get an empty callsign. Others use the operator's callsign in
                    ' upper case.
                    .callsign = IIf(sf.isGA, String.Empty, sf.oper.callsign.ToUpper)
                    .dist = dist

                End With

                If newEnroute.title <> String.Empty And newEnroute.planName <> String.Empty Then eroutes.Add(newEnroute)

            End If

        Next

        ' The event is raised only when at least one aircraft passed all checks, never with an
        ' empty list.
        If eroutes.Count > 0 Then RaiseEvent fs_enrouteAircraftReady(eroutes)
    End Sub
#End Region


End Class
