' Keeps the active traffic simulation running. It creates unique tail numbers, looks aircraft up
' by ID, runs the per-second and per-minute update cycle, applies the states reported back by the
' flight simulator, and builds the departure and arrival board for one airport. Every ID lookup is
' a binary search over aircraft or a passed list, so those lists must stay sorted ascending by
' acftID or lookups silently miss. Moving an aircraft to its next leg follows one pattern in three
' places: pick the next index with wraparound, shift an overdue leg with
' utl_push_aircraft_back_by_time, then set boarding and call set_current_flight.
Imports DataContainers
Imports DataContainers.fltinfo
Imports DataContainers.simulation
Imports DataContainers.utlGlobal


Partial Public Class utlActiveSimulator
    Inherits PropertyChange

#Region "Simulation - Support Procs"
    ''' <summary>
    ''' Builds a tail by walking tailCountry.rules in order and appending one piece per non-empty
    ''' rule. A rule is a ':'-separated set of alternatives, and one is picked at random; Fix(Count
    ''' * Rnd()) gives an index from 0 to Count - 1. An alternative containing '-' is a range, and
    ''' anything else is appended literally. For example, rules "N", "1-9" and "A-C:Z" can give
    ''' "N4B" or "N7Z".
    ''' </summary>
    Private Function generate_tail_number(ByVal tailCountry As country_information, ByVal testCount As Integer) As String

        Dim sb As New System.Text.StringBuilder
        Dim sb_test As String

        Dim rule_arr As String()

        For Each r As String In tailCountry.rules
            If (r <> String.Empty) Then
                rule_arr = r.Split(":")
                If rule_arr.Count > 0 Then
                    Dim idx As Integer
                    Dim rule As String

                    Randomize()
                    rule = rule_arr(Fix(rule_arr.Count * Rnd()))

                    ' A '-' anywhere in the chosen alternative makes it a range rather than
                    ' literal text.
                    idx = InStr(1, rule, "-", CompareMethod.Text)
                    If idx > 0 Then
                        Dim start_end As String()
                        Dim int_start As Integer
                        Dim int_end As Integer
                        Dim text_start As Integer
                        Dim text_end As Integer

                        ' Only the first two pieces are read; text after a second '-' is ignored.
                        start_end = rule.Split("-")
                        If (IsNumeric(start_end(0)) And IsNumeric(start_end(1))) Then
                            int_start = start_end(0)
                            int_end = start_end(1)

                            Randomize()
                            ' Rnd is in [0, 1), so "1-9" gives Int(9 * Rnd + 1), which is 1
                            ' through 9 with both ends reachable.
                            sb.Append(Int(((int_end - int_start) + 1) * Rnd() + int_start))
                        Else
                            ' Asc reads only the first character, so each non-numeric end
                            ' contributes just its first letter's code, and the result is a random
                            ' character between them inclusive.
                            text_start = Asc(Trim(start_end(0)))
                            text_end = Asc(Trim(start_end(1)))
                            Randomize()
                            sb.Append(Chr(Int(((text_end - text_start) + 1) * Rnd() + text_start)))
                        End If

                    Else
                        sb.Append(rule)
                    End If
                End If
            End If
        Next

        ' A tail already in tails is rejected and the whole rule walk is redone with fresh random
        ' draws. Each clash raises testCount, and once it has reached 9 the result is
        ' String.Empty, so a call starting at 0 gets at most ten attempts.
        sb_test = sb.ToString
        If (tailAlreadyExists(sb_test)) Then
            If (testCount < 9) Then
                testCount += 1
                generate_tail_number = generate_tail_number(tailCountry, testCount)
            Else
                generate_tail_number = String.Empty
            End If
        Else
            generate_tail_number = sb.ToString
        End If

    End Function
    ''' <summary>
    ''' Scans every entry of tails with an exact string comparison and stops at the first match.
    ''' </summary>
    Private Function tailAlreadyExists(ByVal testTail As String) As Boolean

        For Each tN As tail_number_values In tails
            If tN.tailNumber = testTail Then
                tailAlreadyExists = True
                Exit Function
            End If
        Next

        tailAlreadyExists = False

    End Function
    ''' <summary>
    ''' Finds the aircraft by binary search on acftID and sets one field chosen by valueToUpdate,
    ''' matched after trimming and lowercasing. An unknown key or an absent ID changes nothing.
    ''' fsCount is parsed as Integer and the flags go through CBool. "havesent" writes to the leg at
    ''' curFlight_idx, not to the aircraft itself.
    ''' </summary>
    Private Sub update_simAircraft_value(ByVal acftID As Integer, ByVal valueToUpdate As String, ByVal param As Object)

        Dim start As Integer = 0
        Dim stp As Integer = aircraft.Count - 1

        Do While (start <= stp)

            Dim mid As Integer = (start + stp) \ 2
            If acftID = aircraft(mid).acftID Then
                ' found it...

                Select Case valueToUpdate.Trim.ToLower
                    Case "fscount"
                        aircraft(mid).fsCount = Integer.Parse(param)
                    Case "removefs"
                        aircraft(mid).removedFromFS = CBool(param)
                    Case "infs"
                        aircraft(mid).inFS = CBool(param)
                    Case "havesent"
                        aircraft(mid).flights(aircraft(mid).curFlight_idx).haveSent = CBool(param)
                End Select

                Exit Sub

            ElseIf acftID < aircraft(mid).acftID Then
                stp = mid - 1
            Else
                start = mid + 1
            End If

        Loop

    End Sub

    ''' <summary>
    ''' Moves an aircraft to its next leg. If that leg's boarding time passed at most 240 minutes
    ''' ago, counting across the week boundary, the leg is first shifted so it boards one minute
    ''' after zulu rather than starting already overdue.
    ''' </summary>
    Private Sub update_simAircraft_Increment(ByVal acftID As Integer)

        Dim start As Integer = 0
        Dim stp As Integer = aircraft.Count - 1

        Do While (start <= stp)

            Dim mid As Integer = (start + stp) \ 2
            If acftID = aircraft(mid).acftID Then
                ' found it...
                With aircraft(mid)

                    Dim ci As Integer
                    Dim nci As Integer

                    ' Wraps to leg 0 after the last leg, so the leg list repeats.
                    nci = IIf(.curFlight_idx = .flights.Count - 1, 0, .curFlight_idx + 1)
                    ci = .times(nci).zulu.board
                    Dim minutes As Integer = 0

                    ' A board time later than zulu is read as last week's. For example, board =
                    ' utMinutesInWeek - 10 and zulu = 20 is 30 minutes overdue and gives minutes =
                    ' 31.
                    If (.times(nci).zulu.board > zulu) Then
                        If (((utMinutesInWeek - ci) + zulu) <= 240) Then
                            minutes = ((utMinutesInWeek - ci) + zulu) + 1
                        End If
                    Else
                        ' Within the same week, board 600 and zulu 650 give minutes = 51. A leg
                        ' boarding exactly at zulu, or more than 240 minutes ago, is not shifted.
                        If ci < zulu Then
                            If (zulu - ci) <= 240 Then
                                minutes = (zulu - ci) + 1
                            End If
                        End If
                    End If

                    If minutes > 0 Then
                        utl_push_aircraft_back_by_time(.acftID, minutes, nci)
                    End If

                    .curFlight_idx = nci
                    .status = flight_phase.boarding

                    ' Runs after curFlight_idx and status change, so it loads the new leg.
                    .set_current_flight(info, _plansDictionary)

                End With
                Exit Sub

            ElseIf acftID < aircraft(mid).acftID Then
                stp = mid - 1
            Else
                start = mid + 1
            End If

        Loop

    End Sub

    ''' <summary>
    ''' Binary search over theList by acftID, so theList must be sorted ascending on that field.
    ''' Returns String.Empty when the ID is absent. The list is passed ByRef but only read.
    ''' </summary>
    Public Function TailNumberByID(ByRef theList As List(Of tail_number_values), ByVal key As Integer) As String

        Dim start As Integer = 0
        Dim stp As Integer = theList.Count - 1

        Do While (start <= stp)

            Dim mid As Integer = (start + stp) \ 2
            If (key = theList(mid).acftID) Then
                ' found it...
                Return theList(mid).tailNumber

            ElseIf key < theList(mid).acftID Then
                stp = mid - 1
            Else
                start = mid + 1
            End If

        Loop

        Return String.Empty

    End Function

    ''' <summary>
    ''' The same binary search over aircraft. It returns Nothing for an absent ID, which both board
    ''' builders test before adding a row.
    ''' </summary>
    Public Function SimAircraftByID(ByVal key As Integer) As simAircraft

        Dim start As Integer = 0
        Dim stp As Integer = aircraft.Count - 1

        Do While (start <= stp)

            Dim mid As Integer = (start + stp) \ 2
            If (key = aircraft(mid).acftID) Then
                ' found it...
                Return aircraft(mid)
            ElseIf key < aircraft(mid).acftID Then
                stp = mid - 1
            Else
                start = mid + 1
            End If

        Loop

        Return Nothing

    End Function

    ''' <summary>
    ''' Looks under filePath\Flight Plans\Flight Simulator\ for a ready-made .pln and returns the
    ''' first that exists, from most to least specific. The order is departure_arrival_ with
    ''' operator code plus flight number, then operator code alone, then equipment code, then cruise
    ''' altitude. Returns String.Empty when none exists.
    ''' </summary>
    Private Function find_existing_plan(ByVal filePath As String, ByRef sa As simAircraft, ByVal crz As Integer) As String

        Dim path_pln_fltsim As String = filePath & "\Flight Plans\Flight Simulator\"
        Dim file_dep_arr_opercode_fltnum As String = path_pln_fltsim & _
                                                     sa.dep.icao.Trim & "_" & sa.arr.icao.Trim & "_" & sa.oper.code.Trim & sa.fltNum.ToString.Trim & ".pln"
        Dim file_dep_arr_opercode As String = path_pln_fltsim & _
                                              sa.dep.icao.Trim & "_" & sa.arr.icao.Trim & "_" & sa.oper.code.Trim & ".pln"
        Dim file_dep_arr_equipcode As String = path_pln_fltsim & _
                                               sa.dep.icao.Trim & "_" & sa.arr.icao.Trim & "_" & sa.equip.code.Trim & ".pln"
        ' crz is zero-padded to five digits, so 9000 becomes "09000" and 35000 stays "35000".
        Dim file_dep_arr_crz As String = path_pln_fltsim & _
                                         sa.dep.icao.Trim & "_" & sa.arr.icao.Trim & "_" & crz.ToString("00000") & ".pln"

        If (My.Computer.FileSystem.FileExists(file_dep_arr_opercode_fltnum)) Then
            Return file_dep_arr_opercode_fltnum
        ElseIf (My.Computer.FileSystem.FileExists(file_dep_arr_opercode)) Then
            Return file_dep_arr_opercode
        ElseIf (My.Computer.FileSystem.FileExists(file_dep_arr_equipcode)) Then
            Return file_dep_arr_equipcode
        ElseIf (My.Computer.FileSystem.FileExists(file_dep_arr_crz)) Then
            Return file_dep_arr_crz
        Else
            Return String.Empty
        End If

    End Function
#End Region

#Region "Simulation - Global Procs"
    Private Sub utl_start_simulator(ByVal curZulu As Integer)
        initialize_simulation(curZulu)
    End Sub

    Private Sub utl_reset_simulator()

        ' Rebuilds the aircraft list from scratch before the flags below are cleared.
        create_simAircraft()
        ' Touch-and-go traffic is sent again, as at start.
        For Each apt In info.airports
            apt.tgSet = False
        Next
        ' Puts _prevMinute back to -1 so the next utl_update_simulator finds it different from
        ' zMin and reruns the per-minute generators.
        _prevMinute = -1
        _prevSecond = -1

    End Sub

    Private Sub utl_update_active_flights()

        ' Flight-plan aircraft are generated before en-route aircraft, in this call order.
        generate_flightplan_aircraft()
        generate_enroute_aircraft()

    End Sub

    ''' <summary>
    ''' Each call updates only the aircraft whose updateSecond falls between the previous and
    ''' current second, spreading the fleet's work across the minute. It then drops aircraft flagged
    ''' removedFromFS, runs the per-minute generators when the minute changes, and rebuilds the
    ''' board when fsBoard is set.
    ''' </summary>
    Private Sub utl_update_simulator()

        ' Shifting both seconds by 30 (mod 60) keeps a window that crosses the minute boundary in
        ' one piece. Previous 58 and current 2 become 28 and 32, so aircraft with updateSecond 59,
        ' 0, 1 or 2, shifted to 29 through 32, are picked.
        Dim ps = _prevSecond - 30
        Dim cs = zSec - 30

        If (ps < 0) Then
            ps += 60
        End If

        If (cs < 0) Then
            cs += 60
        End If

        For Each sa In aircraft.Where(Function(pa)
                                          ' Each aircraft is updated at its own second of the minute.
                                          Dim psT As Integer = pa.updateSecond - 30
                                          Dim csT As Integer = pa.updateSecond + 30

                                          If (psT < 0) Then
                                              psT += 60
                                          End If

                                          If (csT > 60) Then
                                              csT -= 60
                                          End If

                                          If (ps = _prevSecond) Then
                                              Return False
                                          Else
                                              Return (psT >= ps And psT <= cs) Or (csT >= ps And csT <= cs)
                                          End If

                                      End Function).ToList

            ' A failure while updating one aircraft marks only that aircraft as error, and the
            ' loop goes on to the rest.
            Try
                sa.update_simAircraft(zulu, info, _plansDictionary)
            Catch ex As Exception
                sa.status = flight_phase.error
            End Try

        Next

        ' Removal runs after the loop over the full list, so aircraft flagged during this pass are
        ' gone before the per-minute generators and the board run.
        aircraft.RemoveAll(Function(a) a.removedFromFS = True)

        If _prevMinute <> zMin Then

            ' Distances to airports are refreshed before ground and touch-and-go generation, once
            ' per change of zMin.
            update_distance_to_airports()

            generate_ground_aircraft()

            generate_touch_and_go_aircraft()

            _prevMinute = zMin

        End If

        If (fsBoard) Then
            ' The board lists are refilled under PadLock before the event hands them out.
            generate_fs_board_flights_new()
            RaiseEvent fs_boardUpdated(sbDepFlights, sbArrFlights)
        End If

    End Sub

    ''' <summary>
    ''' Moves every zulu and local time of one leg later by amount minutes, passing each through
    ''' limit_time. An fltIdx of -1 means the aircraft's current leg. The next leg, wrapping to 0
    ''' after the last, is then checked for overlap and shifted by the same amount through a
    ''' recursive call with its own index.
    ''' </summary>
    Private Sub utl_push_aircraft_back_by_time(ByVal acftID As Integer, ByVal amount As Integer, ByVal fltIdx As Integer)

        Dim start As Integer = 0
        Dim stp As Integer = aircraft.Count - 1

        Do While (start <= stp)

            Dim mid As Integer = (start + stp) \ 2
            If acftID = aircraft(mid).acftID Then

                ' set current flt and next flight
                ' verify current flt departure time
                ' short circuit do nothing
                ' otherwise
                ' push ci back x minutes
                ' push ni back to departure time of ci

                Dim ci As Integer = IIf(fltIdx = -1, aircraft(mid).curFlight_idx, fltIdx)
                Dim ni As Integer = ci + 1
                Dim arrTime As Integer
                Dim depTime As Integer

                If ni >= aircraft(mid).flights.Count Then
                    ni = 0
                End If

                With aircraft(mid)

                    With .times(ci).zulu
                        .arrive = limit_time(.arrive + amount)
                        .board = limit_time(.board + amount)
                        .cancel = limit_time(.cancel + amount)
                        .complete = limit_time(.complete + amount)
                        .depart = limit_time(.depart + amount)
                        .land = limit_time(.land + amount)
                        .load = limit_time(.load + amount)
                        .takeoff = limit_time(.takeoff + amount)
                    End With

                    With .times(ci).local
                        .arrive = limit_time(.arrive + amount)
                        .board = limit_time(.board + amount)
                        .cancel = limit_time(.cancel + amount)
                        .complete = limit_time(.complete + amount)
                        .depart = limit_time(.depart + amount)
                        .land = limit_time(.land + amount)
                        .load = limit_time(.load + amount)
                        .takeoff = limit_time(.takeoff + amount)
                    End With

                    ' Read after the shift, so the overlap test compares the next leg with this
                    ' leg's new completion time.
                    arrTime = .times(ci).zulu.complete
                    depTime = .times(ni).zulu.board

                End With

                ' The next leg moves by the same amount only if it now boards before this leg
                ' completes, both counted from this leg's boarding around the week. Example:
                ' board 550, complete 700, next board 690 cascades; the first leg of the next
                ' week, or the leg itself when it is the only one, does not.
                Dim brdTime As Integer = aircraft(mid).times(ci).zulu.board
                If ni <> ci AndAlso safe_ut_time(depTime - brdTime) < safe_ut_time(arrTime - brdTime) Then
                    utl_push_aircraft_back_by_time(acftID, amount, ni)
                End If

                Exit Sub

            ElseIf acftID < aircraft(mid).acftID Then
                stp = mid - 1
            Else
                start = mid + 1
            End If

        Loop

    End Sub

    ''' <summary>
    ''' Binary search for the aircraft, then passes its list index to utl_update_aircraft_ai_data;
    ''' an absent ID is ignored.
    ''' </summary>
    Private Sub utl_link_aircraft(ByVal acftID As Integer, ByVal fsInfo As DataContainers.FltSim.aiAircaft_Information)

        Dim start As Integer = 0
        Dim stp As Integer = aircraft.Count - 1

        Do While (start <= stp)

            Dim mid As Integer = (start + stp) \ 2
            If (acftID = aircraft(mid).acftID) Then
                ' found it...
                utl_update_aircraft_ai_data(mid, fsInfo)
                Exit Sub
            ElseIf acftID < aircraft(mid).acftID Then
                stp = mid - 1
            Else
                start = mid + 1
            End If

        Loop

    End Sub

    ''' <summary>
    ''' Copies the gate, runway, altitude, speed, heading, position and state reported by the flight
    ''' simulator onto the aircraft and marks it inFS with fsCount 4. It then maps the reported
    ''' state text, trimmed and lowercased, to fsControlled and a flight_phase. readyToIncrement
    ''' links the states: taxi-in and any unlisted state set it, and the next sleep, shutdown or
    ''' postflight report uses it to remove a single-flight aircraft by tail or to move the aircraft
    ''' to its next leg.
    ''' </summary>
    Private Sub utl_update_aircraft_ai_data(ByVal acftIDX As Integer, ByVal fsInfo As DataContainers.FltSim.aiAircaft_Information)

        With aircraft(acftIDX)

            .inFS = True
            .fsCount = 4
            .fsFreq = fsInfo.fsFreq
            .fsState = fsInfo.state.Trim
            .fsGate = fsInfo.park.Trim
            .fsRunway = fsInfo.runway.Trim
            .fsAlt = fsInfo.alt
            .fsSpd = fsInfo.ias
            .fsHdg = fsInfo.mag
            .fsLat = fsInfo.lat
            .fsLon = fsInfo.lon
            .fsWpt = fsInfo.wpt

            Select Case .fsState.Trim.ToLower
                Case "init"
                    .fsControlled = False
                Case "sleep"
                    .fsControlled = False

                    ' Nothing on the single-flight path clears readyToIncrement.
                    If .readyToIncrement Then
                        If .singleFlight Then
                            RaiseEvent fs_removeAircraftByTailNumber(.tailNumber.Trim)
                        Else
                            .readyToIncrement = False
                            ' The same leg advance as update_simAircraft_Increment, and the same
                            ' 240-minute rule. A change to that rule belongs in all three copies.
                            .fsRunway = String.Empty

                            Dim ci As Integer
                            Dim nci As Integer

                            nci = IIf(.curFlight_idx = .flights.Count - 1, 0, .curFlight_idx + 1)
                            ci = .times(nci).zulu.board
                            Dim minutes As Integer = 0

                            If (.times(nci).zulu.board > zulu) Then
                                If (((utMinutesInWeek - ci) + zulu) <= 240) Then
                                    minutes = ((utMinutesInWeek - ci) + zulu) + 1
                                End If
                            Else
                                If ci < zulu Then
                                    If (zulu - ci) <= 240 Then
                                        minutes = (zulu - ci) + 1
                                    End If
                                End If
                            End If

                            If minutes > 0 Then
                                utl_push_aircraft_back_by_time(.acftID, minutes, nci)
                            End If

                            .curFlight_idx = nci
                            .status = flight_phase.boarding

                            .set_current_flight(info, _plansDictionary)

                            ' Raised after set_current_flight, so listeners get the airports and
                            ' the plan of the new leg.
                            .flights(nci).haveSent = True
                            ' The plan is written from the aircraft after set_current_flight, so
                            ' it describes the new leg.
                            RaiseEvent fs_updateAircraftPlan(.tailNumber.Trim, .flights(nci).dep.Trim, .flights(nci).arr.Trim, write_ai_flight_plan(aircraft(acftIDX)))

                        End If
                    ' Reached only when readyToIncrement is not set.
                    ElseIf .status = flight_phase.boarding AndAlso Not .havesent Then
                        ' Parked without a plan (created parked) and its leg is boarding: the
                        ' simulator gets the leg's plan before its departure time.
                        .flights(.curFlight_idx).haveSent = True
                        RaiseEvent fs_updateAircraftPlan(.tailNumber.Trim, .dep.icao.Trim, .arr.icao.Trim, write_ai_flight_plan(aircraft(acftIDX)))
                    End If
                ' Pre-departure states put the aircraft under the simulator's control with status
                ' clearance.
                Case "flt plan", "startup", "preflight support", "clearance"
                    .fsControlled = True
                    .status = flight_phase.clearance
                Case "push back 1", "push back 2", "pre taxi out", "taxi out"
                    .fsControlled = True
                    .status = flight_phase.push_start
                ' Landing roll and taxi-in arm readyToIncrement, so the following shutdown or
                ' sleep report moves the aircraft to its next leg.
                Case "rollout", "taxi in"
                    .fsControlled = False
                    .readyToIncrement = True
                    .status = flight_phase.disembark
                Case "shutdown", "postflight support"
                    .fsControlled = False
                    ' Unlike the sleep case, this case has no branch that sends a plan to a parked
                    ' boarding aircraft.
                    If .readyToIncrement Then
                        If .singleFlight Then
                            RaiseEvent fs_removeAircraftByTailNumber(.tailNumber.Trim)
                        Else
                            .readyToIncrement = False
                            .fsRunway = String.Empty

                            Dim ci As Integer
                            Dim nci As Integer

                            nci = IIf(.curFlight_idx = .flights.Count - 1, 0, .curFlight_idx + 1)
                            ci = .times(nci).zulu.board
                            Dim minutes As Integer = 0

                            If (.times(nci).zulu.board > zulu) Then
                                If (((utMinutesInWeek - ci) + zulu) <= 240) Then
                                    minutes = ((utMinutesInWeek - ci) + zulu) + 1
                                End If
                            Else
                                If ci < zulu Then
                                    If (zulu - ci) <= 240 Then
                                        minutes = (zulu - ci) + 1
                                    End If
                                End If
                            End If

                            If minutes > 0 Then
                                utl_push_aircraft_back_by_time(.acftID, minutes, nci)
                            End If

                            .curFlight_idx = nci
                            .status = flight_phase.boarding

                            .set_current_flight(info, _plansDictionary)

                            .flights(nci).haveSent = True
                            RaiseEvent fs_updateAircraftPlan(.tailNumber.Trim, .flights(nci).dep.Trim, .flights(nci).arr.Trim, write_ai_flight_plan(aircraft(acftIDX)))

                        End If
                    End If
                ' Any state not listed here is treated as after pushback: controlled, armed to
                ' increment, and status before_takeoff.
                Case Else
                    .fsControlled = True
                    .readyToIncrement = True
                    .status = flight_phase.before_takeoff
            End Select

        End With

    End Sub

    ''' <summary>
    ''' Clears only inFS and fsCount for the aircraft; the other fs fields keep their last reported
    ''' values. An absent ID is ignored.
    ''' </summary>
    Private Sub utl_unlink_aircraft(ByVal acftID As Integer)

        Dim start As Integer = 0
        Dim stp As Integer = aircraft.Count - 1

        Do While (start <= stp)

            Dim mid As Integer = (start + stp) \ 2
            If (acftID = aircraft(mid).acftID) Then
                ' found it...
                With aircraft(mid)
                    .inFS = False
                    .fsCount = 0
                End With
                Exit Sub
            ElseIf acftID < aircraft(mid).acftID Then
                stp = mid - 1
            Else
                start = mid + 1
            End If

        Loop

    End Sub

    ''' <summary>
    ''' Builds departures from live aircraft and arrivals from the schedule. utl_update_simulator
    ''' calls generate_fs_board_flights_new instead.
    ''' </summary>
    Private Sub generate_fs_board_flights()

        SyncLock (PadLock)

            sbDepFlights.Clear()
            sbArrFlights.Clear()

            If (boardAirport IsNot Nothing) Then
                Dim aList_fsFlights As List(Of simAircraft)
                Dim aList_fsSched As List(Of flight_schedule)

                Dim mod_zulu As Integer = zulu
                ' zulu plus 360 minutes (six hours), wrapped once at utMinutesInWeek.
                Dim mod_12_zulu As Integer = mod_zulu + 360
                If mod_12_zulu >= utMinutesInWeek Then mod_12_zulu -= utMinutesInWeek

                Dim currentAirport As String = boardAirport.icao

                ' take any aircraft where the status is between grndfuel and taxi out
                aList_fsFlights = aircraft.Where(Function(sa) sa.removedFromFS = False AndAlso
                                                              sa.dep.icao.Trim = currentAirport.Trim).ToList
                ' Legs whose schedDeparture is -1 are left off.
                aList_fsFlights = aList_fsFlights.Where(Function(sa) sa.times(sa.curFlight_idx).zulu.schedDeparture <> -1).ToList
                aList_fsFlights = limit_query_with_lists(aList_fsFlights)

                For Each sa In aList_fsFlights
                    ' Aircraft in the ground phases from check_for_update to push_start always
                    ' appear. Any other status appears only through the before_takeoff test below.
                    Select Case sa.status
                        Case flight_phase.check_for_update, flight_phase.boarding, flight_phase.loading, _
                            flight_phase.final_load, flight_phase.accepting_boarders, flight_phase.clearance, flight_phase.push_start
                            sbDepFlights.Add(newFSBoardFlight(sa, StatusBoardType.onDeparture))
                        Case flight_phase.before_takeoff
                            ' before_takeoff stays listed until 15 minutes after scheduled
                            ' departure. If that end passes the week boundary, for example
                            ' schedDeparture = utMinutesInWeek - 5 giving sched_time 10, the test
                            ' splits into zulu from schedDeparture to the week end, or zulu from 0
                            ' to 10.
                            Dim sched_time As Integer = sa.times(sa.curFlight_idx).zulu.schedDeparture + 15
                            If sched_time > utMinutesInWeek Then
                                sched_time -= utMinutesInWeek
                            End If
                            ' test for passed midnight
                            If (sched_time < sa.times(sa.curFlight_idx).zulu.schedDeparture) Then
                                Dim isPrevious As Integer = IIf(zulu >= sa.times(sa.curFlight_idx).zulu.schedDeparture And zulu <= utMinutesInWeek, 1, 0)
                                Dim isNext As Integer = IIf(zulu >= 0 And zulu <= sched_time, 1, 0)
                                ' Each IIf yields 0 or 1, so the Or acts as a logical or and 0
                                ' means the row is not shown.
                                If (isPrevious Or isNext) Then
                                    sbDepFlights.Add(newFSBoardFlight(sa, StatusBoardType.onDeparture))
                                End If
                            Else
                                ' test for not passed midnight
                                If zulu >= sa.times(sa.curFlight_idx).zulu.schedDeparture And zulu <= sched_time Then
                                    sbDepFlights.Add(newFSBoardFlight(sa, StatusBoardType.onDeparture))
                                End If
                            End If
                    End Select
                Next

                ' take all flights scheduled to arrive in the next 6 hours 
                aList_fsSched = sched.flight.Where(Function(fs) fs.arr.Trim = currentAirport.Trim AndAlso fs.aZulu <> -1).ToList
                aList_fsSched = aList_fsSched.Where(Function(fs) isTimeBetween(mod_zulu, mod_12_zulu, fs.aZulu)).ToList
                aList_fsSched = limit_query_with_lists(aList_fsSched)

                If (aList_fsSched.Count > 0) Then
                    ' had to change this one because the aircraft have already arrived and should
                    ' have been removed from FSLINK and the active sim... 
                    Dim acft As simAircraft
                    Dim tList_simAircraft As New List(Of simAircraft)

                    ' A scheduled flight whose aircraft is no longer in aircraft gets no row.
                    For Each fs In aList_fsSched
                        acft = SimAircraftByID(fs.acftID)
                        If (acft IsNot Nothing) Then
                            sbArrFlights.Add(newFSBoardFlight(fs, acft, StatusBoardType.onArrival))
                        End If
                    Next
                End If

            End If

        End SyncLock

    End Sub

    ''' <summary>
    ''' Builds both board lists from the schedule alone. It looks up each flight's aircraft by
    ''' acftID and skips flights that have no live aircraft.
    ''' </summary>
    Private Sub generate_fs_board_flights_new()

        SyncLock (PadLock)

            sbDepFlights.Clear()
            sbArrFlights.Clear()

            If (boardAirport IsNot Nothing) Then
                Dim aList_fsSched As List(Of flight_schedule)
                Dim aList_fsSchedArrivals As List(Of flight_schedule)


                ' The departure window runs from 30 minutes before zulu to 360 minutes after, each
                ' end wrapped across the week; zulu 10 gives a start of utMinutesInWeek - 20.
                Dim mod_zulu As Integer = IIf(zulu - 30 < 0, zulu - 30 + utMinutesInWeek, zulu - 30)
                Dim mod_12_zulu As Integer = IIf(zulu + 360 >= utMinutesInWeek, zulu + 360 - utMinutesInWeek, zulu + 360)
                Dim currentAirport As String = boardAirport.icao

                ' ==============================================================
                ' (1) flights that have departed (really we are on the 15 min walk back
                ' from schedule y blocks etc...) 
                ' ==============================================================
                aList_fsSched = sched.flight.Where(Function(fs) fs.dep.Trim = currentAirport.Trim).ToList
                ' Testing dZulu against that window keeps a departure listed for half an hour
                ' after its scheduled time.
                aList_fsSched = aList_fsSched.Where(Function(fs) isTimeBetween(mod_zulu, mod_12_zulu, fs.dZulu)).ToList
                aList_fsSched = limit_query_with_lists(aList_fsSched)

                If (aList_fsSched.Count > 0) Then
                    Dim thisSimAircraft As simAircraft
                    Dim tList_simAircraft As New List(Of simAircraft)

                    For Each fs In aList_fsSched
                        thisSimAircraft = SimAircraftByID(fs.acftID)
                        If (thisSimAircraft IsNot Nothing) Then
                            sbDepFlights.Add(newFSBoardFlight(fs, thisSimAircraft, StatusBoardType.onDeparture))
                        End If
                    Next
                End If

                ' ==============================================================
                ' (2) flights that have arrived and will be deplaning 30 + 
                ' get all flights scheduled to arrive in the past hour within the next 6 hours
                ' ==============================================================
                aList_fsSchedArrivals = sched.flight.Where(Function(fs) fs.arr.Trim = currentAirport.Trim).ToList
                ' The arrival window starts an hour back instead, so a flight stays listed for 60
                ' minutes after its scheduled arrival.
                aList_fsSchedArrivals = aList_fsSchedArrivals.Where(Function(fs) isTimeBetween(safe_ut_time(zulu - 60), mod_12_zulu, fs.aZulu)).ToList
                aList_fsSchedArrivals = limit_query_with_lists(aList_fsSchedArrivals)

                If (aList_fsSchedArrivals.Count > 0) Then
                    Dim thisSimAircraft As simAircraft
                    Dim tList_simAircraft As New List(Of simAircraft)

                    For Each fs In aList_fsSchedArrivals
                        thisSimAircraft = SimAircraftByID(fs.acftID)
                        If (thisSimAircraft IsNot Nothing) Then
                            sbArrFlights.Add(newFSBoardFlight(fs, thisSimAircraft, StatusBoardType.onArrival))
                        End If
                    Next
                End If

            End If

        End SyncLock

    End Sub
#End Region


End Class
