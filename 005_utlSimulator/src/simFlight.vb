' Simulates one scheduled or general-aviation flight over a repeating week counted in minutes from
' 0 to 10079. The constructor resolves the airports, aircraft and airlines, builds the minute
' timeline, may add a weather delay, sets the starting phase and loads or builds a route,
' cancelling the flight on any missing piece or exception. The caller then drives
' update_simulated_flight with the current minute. It recomputes the phase from the timeline and,
' while airborne, first replays the route from takeoff and afterwards advances the stored position
' in fixed steps. Read-only properties expose the phase and readable local times to lists and
' screens.
Imports utlSimulator.search
Imports DataContainers.fltinfo
Imports System.Collections.Generic
Imports NodaTime

''' <summary>
''' Serializable marks the object for .NET serialization, so the types of its fields, such as
''' position and flight_times, must be serializable too.
''' </summary>
<Serializable()> _
Public Class simFlight
#Region "flight properties"
    ''' <summary>
    ''' Chooses "HH:mm" text or 12-hour text with an "a" or "p" suffix in the time properties below;
    ''' the constructor copies it from use24Hour.
    ''' </summary>
    Public Property use24 As Boolean = False
    ''' <summary>
    ''' Set to a new GUID string when the constructor gets through every step without cancelling.
    ''' </summary>
    Public Property acID As String = String.Empty
    Public Property dep As airport_information
    Public Property arr As airport_information
    Public Property equip As aircraft_information
    Public Property car As airline_information
    Public Property oper As airline_information
    ''' <summary>
    ''' The constructor fills it with the operating airline code and flight number, or with the
    ''' trimmed tailNumber when fltNum is -1.
    ''' </summary>
    Public Property callsign As String = String.Empty
    Public Property flightPlan As flight_plan
    Public Overrides Function ToString() As String
        Return (callsign & " " & [status].ToString)
    End Function
#End Region
#Region "simulation properties"
    Public Property planType As Integer = 0
    Public Property isIFR As Boolean = True
    ''' <summary>
    ''' -1 marks a general-aviation flight; the constructor sets isGA from it, and set_flight_times
    ''' then derives local times from time zones.
    ''' </summary>
    Public Property fltNum As Integer = -1
    ''' <summary>
    ''' Holds zulu and local copies of each milestone as minutes of the week. set_flight_times fills
    ''' them and set_weather_delay may shift them.
    ''' </summary>
    Public Property times As New flight_times
    Public Property status As New flight_phase
    Public Property simpos As New List(Of position)
    ''' <summary>
    ''' Latest position. find_incremental_position steps from it, so it must hold a position before
    ''' the first incremental call.
    ''' </summary>
    Public Property curSimPos As New position
    ''' <summary>
    ''' Turns true inside create_position. From then on update_simulated_flight stops replaying the
    ''' route and steps from curSimPos instead.
    ''' </summary>
    Public Property posCreated As Boolean = False
    Public Property updateSecond As Integer = -1
    ''' <summary>
    ''' Index in flightPlan.legs of the waypoint being flown toward. It is -1 until
    ''' find_intial_position runs, and next_active_remainder keeps it at most legs.Count - 1.
    ''' </summary>
    Private _curWaypointIndex As Integer = -1
    ''' <summary>
    ''' Distance per hour along the route, chosen in get_flight_plan. The replay divides it by 60
    ''' and the incremental step divides it by 120.
    ''' </summary>
    Public Property useSpeed As Double = 0.0
    Public Property connectID As Integer = -1
    Public Property inFS As Boolean = False
    Public Property fsControlled As Boolean = False
    Public Property fsState As String = String.Empty
    Public Property tailNumber As String = String.Empty
    ''' <summary>
    ''' Airborne minutes from takeoff to land. When land is below takeoff the span crosses the
    ''' week's end: takeoff 10000 and land 100 give 10080 - 10000 + 100 = 180.
    ''' </summary>
    Private ReadOnly Property scheduledMinutes As Integer
        Get
            If (times.zulu.land < times.zulu.takeoff) Then
                Return (10080 - times.zulu.takeoff + times.zulu.land)
            Else
                Return (times.zulu.land - times.zulu.takeoff)
            End If
        End Get
    End Property
    ''' <summary>
    ''' The same span in hours. The / operator on Integers gives a Double in Visual Basic, so 170
    ''' minutes yield about 2.83. get_flight_plan divides the route distance by this value.
    ''' </summary>
    Private ReadOnly Property scheduledHours As Double
        Get
            If (times.zulu.land < times.zulu.takeoff) Then
                Dim min As Integer = (10080 - times.zulu.takeoff + times.zulu.land)
                Return (min / 60)
            Else
                Return ((times.zulu.land - times.zulu.takeoff) / 60)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Counts down by one on each update while the flight is not in the simulator, and stops at
    ''' zero.
    ''' </summary>
    Public Property fsCount As Integer = 0
#Region "flightsim runtime information"
    Public Property fsGate As String = String.Empty
    Public Property fsRunway As String = String.Empty
    Public Property fsAlt As Integer = -1
    Public Property fsSpd As Integer = -1
    Public Property fsHdg As Integer = -1
#End Region
#End Region
#Region "screen information"
    Public Property density As Integer = 0
    Public Property isGA As Boolean = False
    ''' <summary>
    ''' The time strings read the local copies, so they show each airport's own clock, and only the
    ''' minute of the day is kept.
    ''' </summary>
    Public ReadOnly Property schedDepTime As String
        Get
            Return minute_to_readable_time(times.local.schedDeparture, use24)
        End Get
    End Property
    Public ReadOnly Property actDepTime As String
        Get
            Return "(" & minute_to_readable_time(times.local.depart, use24) & ")"
        End Get
    End Property
    Public ReadOnly Property schedArrTime As String
        Get
            Return minute_to_readable_time(times.local.schedArrival, use24)
        End Get
    End Property
    ''' <summary>
    ''' The estimate uses the local landing minute, not the arrival at the gate.
    ''' </summary>
    Public ReadOnly Property estArrTime As String
        Get
            Return ("eta " & minute_to_readable_time(times.local.land, use24))
        End Get
    End Property
#End Region

#Region "public utility functions"
    ''' <summary>
    ''' Folds a minute that left the week back in by one week. Only one wrap is applied, so input
    ''' must lie within a week on either side. Exactly 10080 passes through unchanged, unlike in
    ''' safe_ut_time.
    ''' </summary>
    Private Function limit_time(ByVal inTime As Integer) As Integer
        If (inTime > 10080) Then inTime -= 10080
        If (inTime < 0) Then inTime += 10080
        Return inTime
    End Function
    ''' <summary>
    ''' Random.Next excludes max, so GetRandom(0, 3) yields 0, 1 or 2.
    ''' </summary>
    Private Function GetRandom(ByVal min As Integer, ByVal max As Integer, ByRef simRandom As Random) As Integer
        Return (simRandom.Next(min, max))
    End Function
    ''' <summary>
    ''' Both ends are inclusive. When low exceeds high the window wraps past the week's end: low
    ''' 10000 and high 50 accept 10020 and 20 but reject 500.
    ''' </summary>
    Private Function time_in_range(ByVal low As Integer, ByVal high As Integer, ByVal test As Integer) As Boolean
        If (low > high) Then
            If ((low <= test) AndAlso (test <= 10080)) Then Return True
            If ((high >= test) AndAlso (test >= 0)) Then Return True
        Else
            If ((test >= low) AndAlso (test <= high)) Then Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Mod 1440 keeps the minute of the day, so 870 prints as "14:30" or "2:30p". Hour 0 prints as
    ''' 12 with "a", and hour 12 as 12 with "p". Any exception yields an empty string.
    ''' </summary>
    Private Function minute_to_readable_time(ByVal inTime As Integer, ByVal use24 As Boolean) As String
        Try
            Dim dayMinute As Integer = (inTime Mod 1440)
            Dim hour As Integer = (dayMinute \ 60)
            Dim minute As Integer = (dayMinute - hour * 60)
            If (use24) Then
                Return (hour.ToString("00") & ":" & minute.ToString("00"))
            End If
            Select Case hour
                Case 0
                    Return ("12:" & minute.ToString("00") & "a")
                Case 1 To 11
                    Return (hour.ToString & ":" & minute.ToString("00") & "a")
                Case 12
                    Return ("12:" & minute.ToString("00") & "p")
                Case Else
                    Return ((hour - 12).ToString & ":" & minute.ToString("00") & "p")
            End Select
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function
#End Region

#Region "constructors"
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Each step after the first checks status, so once any step cancels, the remaining lookups are
    ''' skipped. The order matters: the times need the airports' time zones, the weather delay needs
    ''' both airports and the times, and the flight plan needs the aircraft, the airports and the
    ''' scheduled hours.
    ''' </summary>
    Public Sub New(ByVal sched As flight_schedule, _
                   ByVal curZulu As Integer, _
                   ByVal use24Hour As Boolean, _
                   ByVal maintenanceValue As Integer, _
                   ByVal maintenanceMax As Integer, _
                   ByVal updateValue As Integer, _
                   ByRef simRandom As Random, _
                   ByRef info As default_information, _
                   ByVal thePath As String, _
                   ByRef plans As Dictionary(Of String, Dictionary(Of String, flight_plan_offset)), _
                   ByVal doWeatherDelay As Boolean)
        Try
            If (sched.acftID = -1) Then status = flight_phase.cancelled
            ' An arrival at or before departure is kept only when it wraps past the week's end by
            ' less than a day. Departure 10000 and arrival 200 give 280 minutes and pass, while
            ' departure 600 and arrival 500 give 9980 and cancel. Equal times give 10080 and
            ' cancel.
            If ((sched.aZulu <= sched.dZulu) AndAlso ((10080 - sched.dZulu + sched.aZulu) >= 1440)) Then status = flight_phase.cancelled
            density = sched.pct
            use24 = use24Hour
            updateSecond = updateValue
            fltNum = sched.fltnum
            If (fltNum = -1) Then isGA = True
            If (status <> flight_phase.cancelled) Then set_airport_information(sched, info)
            If (status <> flight_phase.cancelled) Then set_aircraft_information(sched, info)
            If (status <> flight_phase.cancelled) Then set_airline_information(sched, info)
            If (status <> flight_phase.cancelled) Then set_flight_times(sched, maintenanceValue, maintenanceMax, simRandom)
            If (status <> flight_phase.cancelled) Then If (doWeatherDelay) Then set_weather_delay(simRandom)
            If (status <> flight_phase.cancelled) Then set_initial_status(sched, curZulu)
            If (status <> flight_phase.cancelled) Then get_flight_plan(sched, plans)
            If (status <> flight_phase.cancelled) Then
                connectID = sched.acftID
                acID = Guid.NewGuid().ToString
                If (fltNum = -1) Then
                    callsign = tailNumber.Trim
                Else
                    callsign = (oper.code.Trim & " " & fltNum.ToString)
                End If
            End If
        Catch ex As Exception
            ' Any exception in the steps above leaves the flight cancelled instead of propagating
            ' to the caller.
            status = flight_phase.cancelled
        End Try
    End Sub
#End Region

#Region "update simulated flight"
    ''' <summary>
    ''' update the position, if any, in the active cycle
    ''' </summary>
    Public Sub update_simulated_flight(ByVal zulu As Integer)
        Try
            ' fsCount drops only while the flight is outside the simulator.
            If ((Not inFS) AndAlso (Me.fsCount > 0)) Then
                Me.fsCount -= 1
            End If
            ' The phase is updated first, so the branch below sees this minute's phase.
            set_flight_status(zulu)
            If ([status] = flight_phase.in_flight) Then
                ' The first airborne update, including one for a flight built mid-air, replays the
                ' route from takeoff. Later updates step from curSimPos. A Nothing result cancels
                ' the flight.
                If (Not posCreated) Then
                    Dim pos As position = find_intial_position(zulu)
                    If (pos IsNot Nothing) Then
                        curSimPos = pos.Clone
                    Else
                        [status] = flight_phase.cancelled
                    End If
                Else
                    Dim pos As position = find_incremental_position()
                    If (pos IsNot Nothing) Then
                        curSimPos = pos.Clone
                    Else
                        [status] = flight_phase.cancelled
                    End If
                End If
            End If
        Catch ex As Exception
            [status] = flight_phase.cancelled
        End Try
    End Sub

#Region "private sub-routines to support the update function"
    ''' <summary>
    ''' The windows are checked in timeline order and include both ends, so a minute on a boundary
    ''' takes the earlier phase. With board 595 and depart 600, minute 600 shows boarding, not
    ''' taxi_out.
    ''' </summary>
    Private Sub set_flight_status(ByVal zulu As Integer)
        Try
            If ([status] = flight_phase.cancelled) Then Return
            If (time_in_range(times.zulu.load, times.zulu.board, zulu)) Then
                ' After a weather delay, depart no longer equals schedDeparture, which marks the
                ' ground phase as delayed.
                If (times.zulu.schedDeparture <> times.zulu.depart) Then
                    [status] = flight_phase.delayed_on_ground
                Else
                    [status] = flight_phase.on_ground
                End If
            ElseIf (time_in_range(times.zulu.board, times.zulu.depart, zulu)) Then
                [status] = flight_phase.boarding
            ElseIf (time_in_range(times.zulu.depart, times.zulu.takeoff, zulu)) Then
                [status] = flight_phase.taxi_out
            ElseIf (time_in_range(times.zulu.takeoff, times.zulu.land, zulu)) Then
                [status] = flight_phase.in_flight
            ElseIf (time_in_range(times.zulu.land, times.zulu.arrive, zulu)) Then
                [status] = flight_phase.taxi_in
            ElseIf (time_in_range(times.zulu.arrive, times.zulu.complete, zulu)) Then
                [status] = flight_phase.deplaning
            Else
                ' Outside every window the previous phase decides. The grouped ground phases time
                ' out, and every other phase, boarding included, completes.
                Select Case [status]
                    Case flight_phase.on_ground, flight_phase.loading, flight_phase.delayed_on_ground, flight_phase.delayed_boarding
                        If (time_in_range(times.zulu.cancel, limit_time(times.zulu.cancel - 1), zulu)) Then
                            [status] = flight_phase.timed_out
                        Else
                            [status] = flight_phase.cancelled
                        End If
                    Case Else
                        If (time_in_range(times.zulu.complete, limit_time(times.zulu.complete - 1), zulu)) Then
                            [status] = flight_phase.completed
                        Else
                            [status] = flight_phase.cancelled
                        End If
                End Select
            End If
        Catch ex As Exception
            [status] = flight_phase.cancelled
        End Try
    End Sub
    ''' <summary>
    ''' Replays the route from takeoff one minute at a time until ctime equals zulu. Each minute
    ''' covers useSpeed/60, so 480 per hour gives 8 per minute. If the route ends before zulu, the
    ''' flight waits at its destination.
    ''' </summary>
    Private Function find_intial_position(ByVal zulu As Integer) As position
        Try
            If (flightPlan Is Nothing) Then
                [status] = flight_phase.cancelled
            Else
                Dim ctime As Integer = times.zulu.takeoff
                ' The replay starts at the first leg's location, the origin.
                Dim curLoc As AviationMath.Location = flightPlan.legs.First.loc.Clone
                Dim stepDistance As Double = (useSpeed / 60)
                Dim pctDist As Double = 0
                For idx As Integer = 1 To (flightPlan.legs.Count - 1)
                    ' The waypoint ahead stays in _curWaypointIndex when the function returns,
                    ' ready for the incremental steps.
                    _curWaypointIndex = idx
                    Dim remain As Double = AviationMath.AviationMath.DistanceBetweenPoints(curLoc, flightPlan.legs(idx).loc)
                    Dim hdg As Double = AviationMath.AviationMath.HeadingBetweenPoints(curLoc, flightPlan.legs(idx).loc)
                    ' Reaching zulu at the start of a leg places the flight at the previous
                    ' waypoint, with progress idx - 1 whole legs.
                    If (ctime = zulu) Then
                        Return (create_position(curLoc, useSpeed, hdg, _curWaypointIndex - 1))
                    End If
                    While (remain > stepDistance)
                        ' The minute counter wraps from 10079 to 0 to follow the week.
                        ctime = IIf((ctime = 10079), 0, (ctime + 1))
                        curLoc = AviationMath.AviationMath.LocationFromPointAndHeading(curLoc, hdg, stepDistance)
                        hdg = AviationMath.AviationMath.HeadingBetweenPoints(curLoc, flightPlan.legs(idx).loc)
                        remain = AviationMath.AviationMath.DistanceBetweenPoints(curLoc, flightPlan.legs(idx).loc)
                        If (ctime = zulu) Then
                            pctDist = (waypoint_percentage(curLoc, idx))
                            Return (create_position(curLoc, useSpeed, hdg, pctDist))
                        End If
                    End While
                    ' Once the flight is within one step of an inner waypoint, one more minute
                    ' turns the corner. With a step of 8 and 3 left, the flight ends 5 along the
                    ' next leg, measured from the waypoint.
                    If (idx < (flightPlan.legs.Count - 1)) Then
                        ctime = IIf((ctime = 10079), 0, (ctime + 1))
                        Dim extra As Double = (stepDistance - remain)
                        Dim newHdg As Double = AviationMath.AviationMath.HeadingBetweenPoints(flightPlan.legs(idx).loc, flightPlan.legs(idx + 1).loc)
                        curLoc = AviationMath.AviationMath.LocationFromPointAndHeading(flightPlan.legs(idx).loc, newHdg, extra)
                        If (ctime = zulu) Then
                            _curWaypointIndex = (idx + 1)
                            pctDist = (waypoint_percentage(curLoc, (idx + 1)))
                            Return (create_position(curLoc, useSpeed, newHdg, pctDist))
                        End If
                    End If
                Next
                ' zulu lies past the end of the route, so the flight holds at the destination with
                ' progress Count - 1.
                Return (create_position(flightPlan.legs.Last.loc, useSpeed, flightPlan.legs.Last.hdg, (flightPlan.legs.Count - 1)))
            End If
        Catch ex As Exception
            [status] = flight_phase.cancelled
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Advances curSimPos by useSpeed/120 per call, half the per-minute distance of
    ''' find_intial_position; 480 per hour gives 4. Past the last waypoint the flight waits there.
    ''' </summary>
    Private Function find_incremental_position() As position
        Try
            ' An index beyond the legs returns Nothing, which update_simulated_flight turns into a
            ' cancellation.
            If (_curWaypointIndex < flightPlan.legs.Count) Then
                Dim curLoc As AviationMath.Location = curSimPos.loc.Clone
                Dim stepDistance As Double = (useSpeed / 120)
                Dim pctDist As Double = 0
                Dim totalDistance As Double = flightPlan.legs(_curWaypointIndex).dist
                Dim remain As Double = AviationMath.AviationMath.DistanceBetweenPoints(curLoc, flightPlan.legs(_curWaypointIndex).loc)
                Dim hdg As Double = AviationMath.AviationMath.HeadingBetweenPoints(curLoc, flightPlan.legs(_curWaypointIndex).loc)
                ' A full step fits before the waypoint, so the flight moves straight toward it.
                If (remain >= stepDistance) Then
                    curLoc = AviationMath.AviationMath.LocationFromPointAndHeading(curLoc, hdg, stepDistance)
                Else
                    ' Otherwise the step passes the waypoint. next_active_remainder moves the
                    ' index and returns how far the new waypoint still is.
                    remain = next_active_remainder(stepDistance, remain, _curWaypointIndex)
                    If (remain < Double.PositiveInfinity) Then
                        ' This is the distance already covered on the new leg, laid off from its
                        ' start along the heading that calculate_flightplan stored. A leg of 10
                        ' with 7 left puts the flight 3 along it.
                        stepDistance = (flightPlan.legs(_curWaypointIndex).dist - remain)
                        hdg = flightPlan.legs(_curWaypointIndex).hdg
                        curLoc = AviationMath.AviationMath.LocationFromPointAndHeading(flightPlan.legs(_curWaypointIndex - 1).loc, hdg, stepDistance)
                    Else
                        ' The route is used up, so the flight parks on the last waypoint and keeps
                        ' its heading toward it.
                        curLoc = flightPlan.legs.Last.loc
                    End If
                End If
                If (_curWaypointIndex < flightPlan.legs.Count) Then
                    pctDist = (waypoint_percentage(curLoc, _curWaypointIndex))
                    Return (create_position(curLoc, useSpeed, hdg, pctDist))
                Else
                    Return (create_position(curLoc, useSpeed, hdg, _curWaypointIndex))
                End If
            End If
        Catch ex As Exception
            [status] = flight_phase.cancelled
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Moves _curWaypointIndex past the reached waypoint and past any later legs shorter than the
    ''' leftover step. It then returns the distance still to go to the new waypoint. Example: a step
    ''' of 4 with 1 remaining leaves 3, and a next leg of 10 returns 7. PositiveInfinity means the
    ''' route ran out, and the index stays on the last waypoint.
    ''' </summary>
    Private Function next_active_remainder(ByVal stepDistance As Double, _
                                           ByVal remain As Double, ByVal idx As Integer) As Double
        ' The index advances even when the route has no further leg; both branches then clamp it
        ' back to the last waypoint.
        _curWaypointIndex += 1
        Dim extra As Double = (stepDistance - remain)
        If (_curWaypointIndex < flightPlan.legs.Count) Then
            remain = (flightPlan.legs(_curWaypointIndex).dist)
            ' The comparison is strict. A leg exactly as long as the leftover stops the loop and
            ' returns 0, which places the flight on that leg's waypoint.
            While (remain < extra)
                extra -= remain
                _curWaypointIndex += 1
                If (_curWaypointIndex < flightPlan.legs.Count) Then
                    remain = (flightPlan.legs(_curWaypointIndex).dist)
                Else
                    remain = Double.PositiveInfinity
                    _curWaypointIndex = (flightPlan.legs.Count - 1)
                End If
            End While
            If (remain < Double.PositiveInfinity) Then
                Return (remain - extra)
            Else
                Return Double.PositiveInfinity
            End If
        Else
            _curWaypointIndex = (flightPlan.legs.Count - 1)
            Return Double.PositiveInfinity
        End If
    End Function
    ''' <summary>
    ''' Gives progress along the whole route as completed legs plus the fraction of the current leg:
    ''' leg 3 of length 100 with 25 to go gives 0.75 + 2 = 2.75. A point no nearer than the leg
    ''' length yields idx - 1, never below 0. Assigning to the function name sets the return value.
    ''' </summary>
    Private Function waypoint_percentage(ByVal curLoc As AviationMath.Location, ByVal idx As Integer) As Double
        Dim tDist As Double = (flightPlan.legs(idx).dist)
        Dim rDist As Double = AviationMath.AviationMath.DistanceBetweenPoints(curLoc, flightPlan.legs(idx).loc)
        If (rDist < tDist) Then
            waypoint_percentage = ((tDist - rDist) / tDist)
            waypoint_percentage += (idx - 1)
        Else
            waypoint_percentage = (Math.Max(0, (idx - 1)))
        End If
    End Function
    ''' <summary>
    ''' CInt rounds the heading and speed to whole numbers, with halves going to even; the progress
    ''' stays fractional.
    ''' </summary>
    Private Function create_position(ByVal cLoc As AviationMath.Location, _
                                     ByVal spd As Double, _
                                     ByVal hdg As Double, _
                                     ByVal pct As Double) As position
        ' Setting the flag here is what switches later updates to incremental stepping.
        posCreated = True
        Dim newPos As New position
        newPos.loc = cLoc.Clone
        newPos.hdg = CInt(hdg)
        newPos.spd = CInt(spd)
        newPos.pct = pct
        Return newPos
    End Function
#End Region

    Public Property hasDoneWeather As Boolean = False
    Public Property fsFreq As Byte()
    Public Property neverMore As Boolean = False
    ''' <summary>
    ''' The flight's state as the engine's lists read it, from its status and airports.
    ''' </summary>
    Public ReadOnly Property isComplete As Boolean
        Get
            Return ([status] = flight_phase.completed)
        End Get
    End Property
    Public ReadOnly Property simIsRunning As Boolean
        Get
            Return ([status] <> flight_phase.cancelled)
        End Get
    End Property
    ''' <summary>
    ''' Counts boarding as parked as well as both on-ground phases.
    ''' </summary>
    Public ReadOnly Property isParked As Boolean
        Get
            Return ([status] = flight_phase.on_ground OrElse [status] = flight_phase.delayed_on_ground OrElse [status] = flight_phase.boarding)
        End Get
    End Property
    Public ReadOnly Property isDeparting As Boolean
        Get
            Return ([status] = flight_phase.taxi_out)
        End Get
    End Property
    ''' <summary>
    ''' True from taxi-out through the airborne phase.
    ''' </summary>
    Public ReadOnly Property dpt_AT As Boolean
        Get
            Return ([status] = flight_phase.taxi_out OrElse [status] = flight_phase.in_flight)
        End Get
    End Property
    Public ReadOnly Property fltInProgress As Boolean
        Get
            Return ([status] = flight_phase.in_flight)
        End Get
    End Property
    Public ReadOnly Property isLanding As Boolean
        Get
            Return ([status] = flight_phase.taxi_in)
        End Get
    End Property
    ''' <summary>
    ''' Counts completed flights as landed, along with taxi-in and deplaning.
    ''' </summary>
    Public ReadOnly Property isLanded As Boolean
        Get
            Return ([status] = flight_phase.taxi_in OrElse [status] = flight_phase.deplaning OrElse [status] = flight_phase.completed)
        End Get
    End Property
    Public ReadOnly Property isSimAircraft As Boolean
        Get
            Return inFS
        End Get
    End Property
    ''' <summary>
    ''' False whenever either airport is missing; otherwise it compares the trimmed iso codes.
    ''' </summary>
    Public ReadOnly Property intl As Boolean
        Get
            Return (dep IsNot Nothing AndAlso arr IsNot Nothing AndAlso dep.iso.Trim <> arr.iso.Trim)
        End Get
    End Property
    Public Property userFlight As Boolean = False
    Public Property showVatsimID As Boolean = False
#End Region

#Region "private sub-routines to support the public constructors"
#Region "set the sim flight attributes"
    ''' <summary>
    ''' If either airport code is missing from info.airports, the flight is cancelled, since later
    ''' steps read both airports.
    ''' </summary>
    Private Sub set_airport_information(ByVal sched As flight_schedule, ByRef info As default_information)
        Try
            dep = SearchRoutines.AirportByICAO(info.airports, sched.dep)
            arr = SearchRoutines.AirportByICAO(info.airports, sched.arr)
            If ((dep Is Nothing) Or (arr Is Nothing)) Then [status] = flight_phase.cancelled
        Catch ex As Exception
            [status] = flight_phase.cancelled
        End Try
    End Sub
    Private Sub set_aircraft_information(ByVal sched As flight_schedule, ByRef info As default_information)
        Try
            equip = SearchRoutines.AircraftByCode(info.aircraft, sched.eCode)
            If (equip Is Nothing) Then [status] = flight_phase.cancelled
        Catch ex As Exception
            [status] = flight_phase.cancelled
        End Try
    End Sub
    Private Sub set_airline_information(ByVal sched As flight_schedule, ByRef info As default_information)
        Try
            car = SearchRoutines.AirlineByCode(info.airlines, sched.cCode)
            ' When the operating and carrier codes match, the carrier's record is reused through
            ' Clone. If car is Nothing, that call raises and the catch cancels.
            If (sched.oCode = sched.cCode) Then
                oper = car.Clone
            Else
                oper = SearchRoutines.AirlineByCode(info.airlines, sched.oCode)
            End If
            If ((car Is Nothing) Or (oper Is Nothing)) Then [status] = flight_phase.cancelled
        Catch ex As Exception
            [status] = flight_phase.cancelled
        End Try
    End Sub
    ''' <summary>
    ''' Builds every milestone from the scheduled zulu departure and arrival. Departure 600 and
    ''' arrival 780 give load 450, board 595, depart 600, takeoff 605, land 775, arrive 780,
    ''' complete 785 and cancel 720.
    ''' </summary>
    Private Sub set_flight_times(ByVal sched As flight_schedule, _
                             ByVal maintenanceValue As Integer, _
                             ByVal maintenanceMax As Integer, _
                             ByRef simRandom As Random)
        Try
            ' General-aviation local times come from the airports' TZDB zones through NodaTime,
            ' evaluated on today's date. An unknown zone id raises, and the catch cancels the
            ' flight.
            If (isGA = True) Then
                Dim daProvider As IDateTimeZoneProvider = DateTimeZoneProviders.Tzdb
                Dim depTZ As DateTimeZone = daProvider(dep.isoTZ.Trim)
                Dim arrTZ As DateTimeZone = daProvider(arr.isoTZ.Trim)
                Dim zDep As Instant = Instant.FromUnixTimeSeconds(Me.get_epoch_seconds(sched.dZulu))
                Dim zArr As Instant = Instant.FromUnixTimeSeconds(Me.get_epoch_seconds(sched.aZulu))
                Dim depOffset As Offset = depTZ.GetUtcOffset(zDep)
                Dim arrOffset As Offset = arrTZ.GetUtcOffset(zArr)
                ' TotalMinutes is a Double, so the sum is converted back to Integer on the call.
                ' Departure 10070 with a +60 offset gives 10130, which safe_ut_time folds to 50.
                sched.dLocal = (safe_ut_time(sched.dZulu + depOffset.ToTimeSpan.TotalMinutes))
                sched.aLocal = (safe_ut_time(sched.aZulu + arrOffset.ToTimeSpan.TotalMinutes))
            End If
            ' The offsets are plain differences and may span the week wrap, such as 50 - 10070 =
            ' -10020; limit_time below still puts local depart at 50.
            times.dOffset = (sched.dLocal - sched.dZulu)
            times.aOffset = (sched.aLocal - sched.aZulu)
            Dim lateAmount As Integer = 0
            Dim taxiAmount As Integer = 0
            If (maintenanceValue < maintenanceMax) Then taxiAmount = (GetRandom(10, 30, simRandom))
            With times.zulu
                ' Loading opens 150 minutes before the scheduled departure.
                .load = limit_time(sched.dZulu - 150)
                .taxiOutAmount = 5
                .taxiInAmount = 5
                .emplaneAmount = 5
                .deplaneAmount = 5
                .depart = (limit_time(sched.dZulu + 0 + lateAmount))
                .takeoff = (limit_time(.depart + .taxiOutAmount))
                .board = (limit_time(.depart - .emplaneAmount))
                ' Landing is set back by the taxi-in time so that the gate arrival equals the
                ' scheduled arrival.
                .land = (limit_time(sched.aZulu + 0 + lateAmount - .taxiInAmount))
                .arrive = (limit_time(.land + .taxiInAmount))
                .complete = (limit_time(.arrive + .deplaneAmount))
                ' The ground wait ends 120 minutes after the scheduled departure.
                .cancel = limit_time(sched.dZulu + 120)
                .schedDeparture = sched.dZulu
                .schedArrival = sched.aZulu
            End With
            ' Departure-side milestones use the departure offset and arrival-side ones use the
            ' arrival offset. cancel is copied with no offset.
            With times.local
                .load = (limit_time(times.zulu.load + times.dOffset))
                .depart = (limit_time(times.zulu.depart + times.dOffset))
                .takeoff = (limit_time(times.zulu.takeoff + times.dOffset))
                .board = (limit_time(times.zulu.board + times.dOffset))
                .land = (limit_time(times.zulu.land + times.aOffset))
                .arrive = (limit_time(times.zulu.arrive + times.aOffset))
                .complete = (limit_time(times.zulu.complete + times.aOffset))
                .cancel = (times.zulu.cancel)
                .taxiOutAmount = times.zulu.taxiOutAmount
                .taxiInAmount = times.zulu.taxiInAmount
                .emplaneAmount = times.zulu.emplaneAmount
                .deplaneAmount = times.zulu.deplaneAmount
                .schedDeparture = sched.dLocal
                .schedArrival = sched.aLocal
            End With
            ' A landing minute below takeoff crosses the end of the week. Only a span longer than
            ' a day cancels, as a block shorter than the ten taxi minutes gives.
            If (times.zulu.land < times.zulu.takeoff) AndAlso (scheduledMinutes > 1440) Then [status] = flight_phase.cancelled
        Catch ex As Exception
            [status] = flight_phase.cancelled
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors set_flight_status for the construction minute, but compares the scheduled zulu
    ''' departure with depart, so an existing weather delay already shows as delayed_on_ground. It
    ''' has no Try of its own, so exceptions reach the constructor's catch. In the fallback branch,
    ''' status still holds the value it was constructed with.
    ''' </summary>
    Private Sub set_initial_status(ByVal sched As flight_schedule, ByVal curZulu As Integer)
        If ([status] = flight_phase.cancelled) Then Return
        If (time_in_range(times.zulu.load, times.zulu.board, curZulu)) Then
            If (sched.dZulu <> times.zulu.depart) Then
                [status] = flight_phase.delayed_on_ground
            Else
                [status] = flight_phase.on_ground
            End If
        ElseIf (time_in_range(times.zulu.board, times.zulu.depart, curZulu)) Then
            [status] = flight_phase.boarding
        ElseIf (time_in_range(times.zulu.depart, times.zulu.takeoff, curZulu)) Then
            [status] = flight_phase.taxi_out
        ElseIf (time_in_range(times.zulu.takeoff, times.zulu.land, curZulu)) Then
            [status] = flight_phase.in_flight
        ElseIf (time_in_range(times.zulu.land, times.zulu.arrive, curZulu)) Then
            [status] = flight_phase.taxi_in
        ElseIf (time_in_range(times.zulu.arrive, times.zulu.complete, curZulu)) Then
            [status] = flight_phase.deplaning
        Else
            Select Case [status]
                Case flight_phase.on_ground, flight_phase.loading, flight_phase.delayed_on_ground, flight_phase.delayed_boarding
                    If (time_in_range(times.zulu.cancel, limit_time(times.zulu.cancel - 1), curZulu)) Then
                        [status] = flight_phase.timed_out
                    Else
                        [status] = flight_phase.cancelled
                    End If
                Case Else
                    If (time_in_range(times.zulu.complete, limit_time(times.zulu.complete - 1), curZulu)) Then
                        [status] = flight_phase.completed
                    Else
                        [status] = flight_phase.cancelled
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Adds 0 to 2 minutes for each IFR airport and 5 to 9 for each LIFR airport, up to 18 in all.
    ''' </summary>
    Private Sub set_weather_delay(ByRef SimRandom As Random)
        Dim delayAmount As Integer = 0
        Select Case dep.fltCategory.Trim.ToLower
            Case "ifr"
                delayAmount += (GetRandom(0, 3, SimRandom))
            Case "lifr"
                delayAmount += (GetRandom(5, 10, SimRandom))
            Case Else
                delayAmount = 0
        End Select
        Select Case arr.fltCategory.Trim.ToLower
            Case "ifr"
                delayAmount += (GetRandom(0, 3, SimRandom))
            Case "lifr"
                delayAmount += (GetRandom(5, 10, SimRandom))
        End Select
        ' All eight milestones in both clocks shift together, so the durations stay the same.
        ' schedDeparture and schedArrival stay put, so set_flight_status reports the delay.
        If (delayAmount > 0) Then
            With times.zulu
                .arrive = (limit_time(.arrive + delayAmount))
                .board = (limit_time(.board + delayAmount))
                .cancel = (limit_time(.cancel + delayAmount))
                .complete = (limit_time(.complete + delayAmount))
                .depart = (limit_time(.depart + delayAmount))
                .land = (limit_time(.land + delayAmount))
                .load = (limit_time(.load + delayAmount))
                .takeoff = (limit_time(.takeoff + delayAmount))
            End With
            With times.local
                .arrive = (limit_time(.arrive + delayAmount))
                .board = (limit_time(.board + delayAmount))
                .cancel = (limit_time(.cancel + delayAmount))
                .complete = (limit_time(.complete + delayAmount))
                .depart = (limit_time(.depart + delayAmount))
                .land = (limit_time(.land + delayAmount))
                .load = (limit_time(.load + delayAmount))
                .takeoff = (limit_time(.takeoff + delayAmount))
            End With
        End If
    End Sub
    ''' <summary>
    ''' Returns seconds from the Unix epoch to today's date at the schedule's minute of the day,
    ''' dropping the weekday: 1500 becomes 01:00 today. The Double result is converted to Long on
    ''' assignment.
    ''' </summary>
    Private Function get_epoch_seconds(ByVal utlZulu As Integer) As Long
        Dim minute As Integer = (utlZulu Mod 1440)
        Dim t As New DateTime(1970, 1, 1, 0, 0, 0)
        Dim curTime As New DateTime(Now.Year, Now.Month, Now.Day, 0, 0, 0)
        curTime = curTime.AddMinutes(minute)
        Dim diff As TimeSpan = curTime - t
        get_epoch_seconds = diff.TotalSeconds
    End Function
    ''' <summary>
    ''' Works like limit_time but also folds exactly 10080 to 0.
    ''' </summary>
    Private Function safe_ut_time(ByVal inTime As Integer) As Integer
        If (inTime >= 10080) Then inTime = (inTime - 10080)
        If (inTime < 0) Then inTime = (inTime + 10080)
        Return inTime
    End Function
#End Region
#Region "get the sim flight plan"
    ''' <summary>
    ''' Stored plans are indexed by departure code, then by a key that joins the arrival code with
    ''' the aircraft's procedure, RNAV and low-altitude flags as 1 or 0, for example ABCD_1_0_1. A
    ''' hit reads the plan from the departure's .utp file at the stored byte offset. A miss at
    ''' either level builds a direct departure-to-arrival plan with planType 3. File errors are not
    ''' caught here and reach the constructor's catch.
    ''' </summary>
    Private Sub get_flight_plan(ByVal sched As flight_schedule, _
                                ByRef plans As Dictionary(Of String, Dictionary(Of String, flight_plan_offset)))
        Dim bp As New Dictionary(Of String, flight_plan_offset)
        If (plans.TryGetValue(sched.dep, bp)) Then
            Dim fpo As New flight_plan_offset
            Dim procBool As Integer = (IIf(equip.useProc, 1, 0))
            Dim rnavBool As Integer = (IIf(equip.useRNAV, 1, 0))
            Dim lowBool As Integer = (IIf(equip.useLow, 1, 0))
            Dim tKey As String = (sched.arr.Trim & "_" & procBool.ToString & "_" & rnavBool.ToString & "_" & lowBool.ToString)
            If (bp.TryGetValue(tKey, fpo)) Then
                ' Plans live in a Flight Plans subfolder under the user's roaming application-data
                ' folder.
                Dim fpDir As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) _
                                            & "\VelmeVik\utLive"
                Dim fpName As String = fpDir & "\Flight Plans\" & sched.dep.Trim & ".utp"
                ' Opening the file throws if it is absent. Once the stream is open, the Finally
                ' closes the reader and the stream even when parsing fails.
                Dim fpStream As New System.IO.FileStream(fpName, IO.FileMode.Open)
                Dim fpBR As New System.IO.BinaryReader(fpStream)
                Try
                    fpBR.BaseStream.Seek(fpo.offset, IO.SeekOrigin.Begin)
                    flightPlan = New flight_plan((New flight_plan_full(fpBR)), dep, arr)
                Finally
                    fpBR.Close()
                    fpStream.Close()
                End Try
                If (flightPlan Is Nothing) Then
                    [status] = flight_phase.cancelled
                Else
                    ' The legs must get their headings and distances before the speed is worked
                    ' out and before any position is computed.
                    calculate_flightplan()
                    ' This is the speed needed to fly the route in the scheduled airborne time:
                    ' 400 over 2 hours gives 200. Any ratio under 0.85 is also under 1.15, so
                    ' cruise speed replaces it whenever the ratio is below 1.15. Cruise 450
                    ' against a required 420 uses 450, while against 200 the flight keeps 200.
                    Dim requiredMin As Double = (flightPlan.distance / scheduledHours)
                    Dim upDown As Double = (equip.crzSpd / requiredMin)
                    useSpeed = requiredMin
                    If ((upDown < 1.15) Or (upDown < 0.85)) Then
                        useSpeed = equip.crzSpd
                    End If
                End If
            Else
                ' No stored plan matches this arrival and these aircraft flags.
                flightPlan = New flight_plan(dep, arr)
                If (flightPlan Is Nothing) Then
                    [status] = flight_phase.cancelled
                Else
                    planType = 3
                    calculate_flightplan()
                    Dim requiredMin As Double = (flightPlan.distance / scheduledHours)
                    Dim upDown As Double = (equip.crzSpd / requiredMin)
                    useSpeed = requiredMin
                    If ((upDown < 1.15) Or (upDown < 0.85)) Then
                        useSpeed = equip.crzSpd
                    End If
                End If
            End If
        Else
            ' No stored plans exist from this departure.
            flightPlan = New flight_plan(dep, arr)
            If (flightPlan Is Nothing) Then
                [status] = flight_phase.cancelled
            Else
                planType = 3
                calculate_flightplan()
                Dim requiredMin As Double = (flightPlan.distance / scheduledHours)
                Dim upDown As Double = (equip.crzSpd / requiredMin)
                useSpeed = requiredMin
                If ((upDown < 1.15) Or (upDown < 0.85)) Then
                    useSpeed = equip.crzSpd
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each leg from index 1 gets the heading and distance from the previous point, and leg 0, the
    ''' origin, is left as is. find_incremental_position, next_active_remainder and
    ''' waypoint_percentage read these values.
    ''' </summary>
    Private Sub calculate_flightplan()
        For idx As Integer = 1 To (flightPlan.legs.Count - 1)
            flightPlan.legs(idx).hdg = AviationMath.AviationMath.HeadingBetweenPoints(flightPlan.legs(idx - 1).loc, flightPlan.legs(idx).loc)
            flightPlan.legs(idx).dist = AviationMath.AviationMath.DistanceBetweenPoints(flightPlan.legs(idx - 1).loc, flightPlan.legs(idx).loc)
        Next
    End Sub
    ''' <summary>
    ''' Fraction of a distance already flown: full 100 with 25 remaining gives 0.75. Its two Double
    ''' arguments select it over the overload that takes a location.
    ''' </summary>
    Private Function waypoint_percentage(ByVal full As Double, ByVal remaining As Double) As Double
        Return ((full - remaining) / full)
    End Function
#End Region
#End Region

End Class
