' Tracks one aircraft through a repeating weekly rotation of scheduled legs and works out, for a
' given minute of the week, which leg it is on, its flight phase and, while airborne, where it is
' along that leg's flight plan. The constructor resolves equipment and airlines and builds a zulu
' and local timeline per leg; a failed lookup sets status to INVALID and the remaining setup steps
' are skipped. update_simAircraft drives each tick: find_current_index picks the leg,
' set_current_flight loads its plan through get_flight_plan and calculate_flightplan when the leg
' changes, set_flight_status sets the phase, and the position comes either from stepping along the
' plan or from the fs* values set for an aircraft controlled in the simulator. All times are
' minutes of the week, wrapped by safe_ut_time and compared by isTimeBetween so windows may cross
' the end of the week. curFlight_idx must point at a leg with times and a loaded plan before the
' phase and position code runs.
Option Strict Off

Imports System.ComponentModel
Imports System.IO
Imports AviationMath
Imports DataContainers.fltinfo
Imports utlActiveSimulator.search
Imports NodaTime
''' <summary>
''' Setters that call OnPropertyChanged raise a change notification through the PropertyChange base;
''' the others (status, times, inFS, the fs* values and more) change silently.
''' </summary>
Public Class simAircraft
    Inherits PropertyChange

#Region "declarations"
    Dim _acftID As Integer = -1, _fsID As String = String.Empty, _updateSecond As Integer = -1
    Dim _singleFlight As Boolean = False
    Dim _equip As aircraft_information
    ''' <summary>
    ''' Carrier looked up from the first leg's cCode; oper is the operator from oCode and supplies
    ''' the airline code used in callsign.
    ''' </summary>
    Dim _car As airline_information
    Dim _oper As airline_information
    Dim _tailNumber As String = String.Empty, _repaint As String = String.Empty
    Dim _isGA As Boolean = False, _isIFR As Boolean = True
    Dim _density As Integer = 0
    ''' <summary>
    ''' Kept by set_flight_status and set_initial_status from the current leg's time windows;
    ''' set_flight_status does nothing once it is INVALID, while set_current_flight sets it to
    ''' PARKED.
    ''' </summary>
    Dim _status As flight_phase = 0
    Dim _flights As New List(Of flight_schedule)
    ''' <summary>
    ''' One entry per leg built in set_flight_times, in the same order as _flights, so times(i)
    ''' holds the timeline of flights(i).
    ''' </summary>
    Dim _times As New List(Of flight_times)
    ''' <summary>
    ''' Index into _flights and _times of the active leg; -1 until update_simAircraft first assigns
    ''' one.
    ''' </summary>
    Dim _curFlight_idx As Integer = -1
    Dim _currentFlight As flight_schedule
    Dim _curLowTime As Integer = -1, _curHighTime As Integer = -1
    Dim _posCreated As Boolean = False
    ''' <summary>
    ''' Current airborne position; only meaningful once _posCreated is True.
    ''' </summary>
    Dim _curSimPos As New position
    Dim _simpos As New List(Of position)
    ''' <summary>
    ''' Index into flightPlan.legs of the waypoint being flown toward; it can reach legs.Count after
    ''' the last waypoint, which find_incremental_position treats as the end of the leg.
    ''' </summary>
    Dim _curWaypointIndex As Integer = -1
    ''' <summary>
    ''' Plan distance divided by scheduled airborne hours, so a distance per hour; dead reckoning
    ''' divides it by 60 for one minute of travel and by 120 for one update.
    ''' </summary>
    Dim _useSpeed As Double = 0
#End Region
#Region "FS"
    ''' <summary>
    ''' _fsCount counts the remaining updates for which inFS and fsControlled stay set;
    ''' update_simAircraft decrements it and clears both flags once it has reached zero.
    ''' </summary>
    Dim _inFS As Boolean = False, _fsCount As Integer = 0, _fsControlled As Boolean = False
    Dim _readyToIncrement As Boolean = False, _hasDoneWeather As Boolean = False
    Property hasDoneWeather As Boolean
        Get
            Return _hasDoneWeather
        End Get
        Set
            _hasDoneWeather = Value
        End Set
    End Property
    Dim _neverMore As Boolean = False
    Property neverMore As Boolean
        Get
            Return _neverMore
        End Get
        Set
            _neverMore = Value
        End Set
    End Property
    Dim _fltNum As Integer = -1, _callsign As String = String.Empty
    Dim _dep, _arr As airport_information
    Dim _flightPlan As flight_plan
    ''' <summary>
    ''' 3 marks a plan built directly from the departure and arrival airports; loading a stored plan
    ''' leaves the value as it was.
    ''' </summary>
    Dim _planType As Integer = 0
    Dim _fsFreq As Byte()
    Property fsFreq As Byte()
        Get
            Return _fsFreq
        End Get
        Set
            _fsFreq = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Values set for an aircraft controlled in the simulator; update_simAircraft builds curSimPos
    ''' from the latitude, longitude, altitude, heading and speed, and uses fsWpt, the waypoint
    ''' being flown toward, to derive the leg fraction.
    ''' </summary>
    Dim _fsState As String = String.Empty, _fsGate As String = String.Empty, _fsRunway As String = String.Empty
    Dim _fsAlt As Integer = -1, _fsSpd As Integer = -1, _fsHdg As Integer = -1
    Dim _fsLat As Double = 0.0, _fsLon As Double = 0.0
    Dim _fsWpt As Integer = -1
#Region "Properties"
    ''' <summary>
    ''' Lists and logs show the aircraft by its trimmed tail number.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _tailNumber.Trim
    End Function
    Public Property acftID As Integer
        Get
            Return _acftID
        End Get
        Set(value As Integer)
            _acftID = value
            OnPropertyChanged("acftID")
        End Set
    End Property
    ''' <summary>
    ''' Text view of acftID: reading formats the number, writing parses the text with CInt
    ''' (non-numeric text throws) and raises the acftID notification.
    ''' </summary>
    Public Property fsID As String
        Get
            Return CStr(_acftID)
        End Get
        Set(value As String)
            _acftID = CInt(value)
            OnPropertyChanged("acftID")
        End Set
    End Property
    Public Property updateSecond As Integer
        Get
            Return _updateSecond
        End Get
        Set(value As Integer)
            _updateSecond = value
            OnPropertyChanged("updateSecond")
        End Set
    End Property
    Public Property singleFlight As Boolean
        Get
            Return _singleFlight
        End Get
        Set(value As Boolean)
            _singleFlight = value
        End Set
    End Property
    Public Property equip As aircraft_information
        Get
            Return _equip
        End Get
        Set(value As aircraft_information)
            _equip = value
            OnPropertyChanged("equip")
        End Set
    End Property
    Public Property car As airline_information
        Get
            Return _car
        End Get
        Set(value As airline_information)
            _car = value
            OnPropertyChanged("car")
        End Set
    End Property
    Public Property oper As airline_information
        Get
            Return _oper
        End Get
        Set(value As airline_information)
            _oper = value
            OnPropertyChanged("oper")
        End Set
    End Property
    Public Property tailNumber As String
        Get
            Return _tailNumber
        End Get
        Set(value As String)
            _tailNumber = value
            OnPropertyChanged("tailNumber")
        End Set
    End Property
    Public Property repaint As String
        Get
            Return _repaint
        End Get
        Set(value As String)
            _repaint = value
        End Set
    End Property
    Public Property isGA As Boolean
        Get
            Return _isGA
        End Get
        Set(value As Boolean)
            _isGA = value
            OnPropertyChanged("isGA")
        End Set
    End Property
    Public Property isIFR As Boolean
        Get
            Return _isIFR
        End Get
        Set(value As Boolean)
            _isIFR = value
            OnPropertyChanged("isIFR")
        End Set
    End Property
    Public Property density As Integer
        Get
            Return _density
        End Get
        Set(value As Integer)
            _density = value
            OnPropertyChanged("density")
        End Set
    End Property
    Public Property status As flight_phase
        Get
            Return _status
        End Get
        Set(value As flight_phase)
            _status = value
        End Set
    End Property
    Public Property flights As List(Of flight_schedule)
        Get
            Return _flights
        End Get
        Set(value As List(Of flight_schedule))
            _flights = value
            OnPropertyChanged("flights")
        End Set
    End Property
    Public Property times As List(Of flight_times)
        Get
            Return _times
        End Get
        Set(value As List(Of flight_times))
            _times = value
        End Set
    End Property
    Public Property curFlight_idx As Integer
        Get
            Return _curFlight_idx
        End Get
        Set(value As Integer)
            _curFlight_idx = value
            OnPropertyChanged("curFlight_idx")
        End Set
    End Property
    Public Property currentFlight As flight_schedule
        Get
            Return _currentFlight
        End Get
        Set(value As flight_schedule)
            _currentFlight = value
        End Set
    End Property
    Public Property curLowTime As Integer
        Get
            Return _curLowTime
        End Get
        Set(value As Integer)
            _curLowTime = value
            OnPropertyChanged("curLowTime")
        End Set
    End Property
    Public Property curHighTime As Integer
        Get
            Return _curHighTime
        End Get
        Set(value As Integer)
            _curHighTime = value
            OnPropertyChanged("curHighTime")
        End Set
    End Property
    Public Property inFS As Boolean
        Get
            Return _inFS
        End Get
        Set(value As Boolean)
            _inFS = value
        End Set
    End Property
    Public Property fsCount As Integer
        Get
            Return _fsCount
        End Get
        Set(value As Integer)
            _fsCount = value
        End Set
    End Property
    Public Property fsControlled As Boolean
        Get
            Return _fsControlled
        End Get
        Set(value As Boolean)
            _fsControlled = value
        End Set
    End Property
    Public Property readyToIncrement As Boolean
        Get
            Return _readyToIncrement
        End Get
        Set(value As Boolean)
            _readyToIncrement = value
        End Set
    End Property
    Dim _removedFromFS As Boolean = False
    Public Property removedFromFS As Boolean
        Get
            Return _removedFromFS
        End Get
        Set(value As Boolean)
            _removedFromFS = value
        End Set
    End Property
    Public Property posCreated As Boolean
        Get
            Return _posCreated
        End Get
        Set(value As Boolean)
            _posCreated = value
            OnPropertyChanged("posCreated")
        End Set
    End Property
    Public Property curSimPos As position
        Get
            Return _curSimPos
        End Get
        Set(value As position)
            _curSimPos = value
            OnPropertyChanged("curSimPos")
        End Set
    End Property
    Public Property simpos As List(Of position)
        Get
            Return _simpos
        End Get
        Set(value As List(Of position))
            _simpos = value
            OnPropertyChanged("simpos")
        End Set
    End Property
    Public Property curWaypointIndex As Integer
        Get
            Return _curWaypointIndex
        End Get
        Set(value As Integer)
            _curWaypointIndex = value
            OnPropertyChanged("curWaypointIndex")
        End Set
    End Property
    Public Property useSpeed As Double
        Get
            Return _useSpeed
        End Get
        Set(value As Double)
            _useSpeed = value
            OnPropertyChanged("useSpeed")
        End Set
    End Property
    Public Property fltNum As Integer
        Get
            Return _fltNum
        End Get
        Set(value As Integer)
            _fltNum = value
        End Set
    End Property
    Public ReadOnly Property callsign As String
        Get
            ' GA aircraft use the trimmed tail number; others join the operator code and flight
            ' number with a space, so a non-GA aircraft needs oper set before this is read.
            If isGA = True Then
                Return tailNumber.Trim
            Else
                Return oper.code.Trim & " " & fltNum.ToString
            End If
        End Get
    End Property
    Public Property dep As airport_information
        Get
            Return _dep
        End Get
        Set(value As airport_information)
            _dep = value
        End Set
    End Property
    Public Property arr As airport_information
        Get
            Return _arr
        End Get
        Set(value As airport_information)
            _arr = value
        End Set
    End Property
    Public Property flightPlan As flight_plan
        Get
            Return _flightPlan
        End Get
        Set(value As flight_plan)
            _flightPlan = value
        End Set
    End Property
    Public Property planType As Integer
        Get
            Return _planType
        End Get
        Set(value As Integer)
            _planType = value
        End Set
    End Property
    Private ReadOnly Property scheduledHours As Double
        Get
            ' Airborne time of the current leg in hours; when land is numerically before takeoff
            ' the leg crosses the end of the week, e.g. takeoff utMinutesInWeek - 30 and land 60
            ' give 90 minutes, 1.5 hours, while takeoff 605 and land 775 give 170 minutes, about
            ' 2.83 hours.
            If times(curFlight_idx).zulu.land < times(curFlight_idx).zulu.takeoff Then
                Dim diff As Integer = utMinutesInWeek - times(curFlight_idx).zulu.takeoff + times(curFlight_idx).zulu.land
                Return diff / 60
            End If
            Return (times(curFlight_idx).zulu.land - times(curFlight_idx).zulu.takeoff) / 60
        End Get
    End Property
    Public Property fsState As String
        Get
            Return _fsState
        End Get
        Set(value As String)
            _fsState = value
        End Set
    End Property
    Public Property fsGate As String
        Get
            Return _fsGate
        End Get
        Set(value As String)
            _fsGate = value
        End Set
    End Property
    Public Property fsRunway As String
        Get
            Return _fsRunway
        End Get
        Set(value As String)
            _fsRunway = value
        End Set
    End Property
    Public Property fsAlt As Integer
        Get
            Return _fsAlt
        End Get
        Set(value As Integer)
            _fsAlt = value
        End Set
    End Property
    Public Property fsSpd As Integer
        Get
            Return _fsSpd
        End Get
        Set(value As Integer)
            _fsSpd = value
        End Set
    End Property
    Public Property fsHdg As Integer
        Get
            Return _fsHdg
        End Get
        Set(value As Integer)
            _fsHdg = value
        End Set
    End Property
    Public Property fsLat As Double
        Get
            Return _fsLat
        End Get
        Set(value As Double)
            _fsLat = value
        End Set
    End Property
    Public Property fsLon As Double
        Get
            Return _fsLon
        End Get
        Set(value As Double)
            _fsLon = value
        End Set
    End Property
    Public Property fsWpt As Integer
        Get
            Return _fsWpt
        End Get
        Set(value As Integer)
            _fsWpt = value
        End Set
    End Property
    ''' <summary>
    ''' Where the aircraft is on its current leg: 1 at the gate of its departure airport (parked,
    ''' boarding, cleared), 2 departed (pushing back, taxiing out, in the air), 3 on the ground at
    ''' its arrival airport (landed, at the gate), 0 without a usable leg.
    ''' </summary>
    Public ReadOnly Property flightphase As Integer
        Get
            Select Case status
                Case flight_phase.PARKED, flight_phase.boarding, flight_phase.clearance
                    Return 1
                Case flight_phase.DEPARTING, flight_phase.push_start, flight_phase.FLYING, flight_phase.before_takeoff
                    Return 2
                Case flight_phase.ARRIVING, flight_phase.ARRIVED, flight_phase.disembark
                    Return 3
            End Select
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Where the aircraft is now: its departure airport until a position in the air is worked out,
    ''' then that position, and its arrival airport after landing.
    ''' </summary>
    Public ReadOnly Property location As Location
        Get
            Select Case flightphase
                Case 1
                    If dep IsNot Nothing Then Return dep.loc
                Case 2
                    If posCreated AndAlso curSimPos IsNot Nothing Then Return curSimPos.loc
                    If dep IsNot Nothing Then Return dep.loc
                Case 3
                    If arr IsNot Nothing Then Return arr.loc
            End Select
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Where the aircraft enters the simulator: as location, except that a departed aircraft has
    ''' none until its position in the air is worked out (it enters with its flight plan).
    ''' </summary>
    Public ReadOnly Property fsEntryLoc As Location
        Get
            If flightphase = 2 AndAlso Not posCreated Then Return Nothing
            Return location
        End Get
    End Property
    ''' <summary>
    ''' The current leg has been handed to the simulator (flight_schedule.haveSent of that leg).
    ''' </summary>
    Public ReadOnly Property havesent As Boolean
        Get
            If curFlight_idx < 0 OrElse curFlight_idx >= flights.Count Then Return False
            Return flights(curFlight_idx).haveSent
        End Get
    End Property
    Public ReadOnly Property needsRepaint As Boolean
        Get
            ' True when no repaint name is set, whitespace counting as none.
            Return repaint.Trim = String.Empty
        End Get
    End Property
    ''' <summary>
    ''' Flags the injection filters test: returnFlag (the aircraft is on its way back), flagStop
    ''' (it is held from injection), go (it may be injected), depDelay (its departure is delayed).
    ''' </summary>
    Public Property returnFlag As Boolean = False
    Public Property flagStop As Boolean = False
    Public Property go As Boolean = True
    Public Property depDelay As Boolean = False
#End Region


    ''' <summary>
    ''' Builds nothing: flights, times and the plan stay empty, so members that read times or
    ''' flightPlan need them filled first.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Builds the aircraft from its unique_aircraft rows: the first leg supplies the equipment,
    ''' carrier and operator codes, and each later step runs only while status is not INVALID, so a
    ''' failed equipment or airline lookup stops the timeline from being built.
    ''' </summary>
    Public Sub New(ByVal passedAircraft As unique_aircraft, ByRef info As default_information, ByVal updateValue As Integer, ByVal densityValue As Integer, ByVal maintenanceValue As Integer, ByVal maintenanceMax As Integer, ByRef simRandom As Random)
        acftID = passedAircraft.acftID
        updateSecond = updateValue
        density = densityValue
        ' A carrier code of xxx on the first leg, in any case and trimmed, marks the aircraft as
        ' GA, which changes callsign, the flight number and how local times are found.
        If passedAircraft.flights.First.cCode.Trim.ToLower = "xxx" Then isGA = True
        If status <> flight_phase.INVALID Then set_flight_schedules(passedAircraft)
        If status <> flight_phase.INVALID Then set_aircraft_information(passedAircraft.flights.First.eCode, info)
        If status <> flight_phase.INVALID Then set_airline_information(passedAircraft.flights.First.cCode, passedAircraft.flights.First.oCode, info)
        If status <> flight_phase.INVALID Then set_flight_times(info, maintenanceValue, maintenanceMax, simRandom)
        If status <> flight_phase.INVALID Then
            If passedAircraft.flights.Count = 1 Then singleFlight = True
        End If
    End Sub
    ''' <summary>
    ''' Turns a minute of the week into Unix seconds for today's date: the minute is reduced to a
    ''' minute of the day and added to today's midnight from the local clock, e.g. utMinutesInDay +
    ''' 90 becomes today at 01:30. The instant only serves to ask a time zone for its UTC offset, so
    ''' the offset follows the rules in force on the current date rather than on the scheduled
    ''' weekday.
    ''' </summary>
    Private Function get_epoch_seconds(ByVal utlZulu As Integer) As Long
        Dim newTime As Integer = utlZulu Mod utMinutesInDay
        Dim tempDate As Date, sourceDate As New Date(1970, 1, 1, 0, 0, 0), timeSpan As TimeSpan, totalSeconds As Long
        tempDate = New Date(Now.Year, Now.Month, Now.Day, 0, 0, 0)
        tempDate = tempDate.AddMinutes(newTime)
        timeSpan = tempDate - sourceDate
        totalSeconds = CLng(timeSpan.TotalSeconds)
        Return totalSeconds
    End Function
    ''' <summary>
    ''' Wraps a minute back into 0 to utMinutesInWeek - 1 by adding or subtracting one week once,
    ''' e.g. utMinutesInWeek + 15 becomes 15 and -10 becomes utMinutesInWeek - 10; values more than
    ''' one week outside that range stay out of it.
    ''' </summary>
    Private Function safe_ut_time(ByVal inTime As Integer) As Integer
        If inTime >= utMinutesInWeek Then inTime -= utMinutesInWeek
        If inTime < 0 Then inTime += utMinutesInWeek
        Return inTime
    End Function
    ''' <summary>
    ''' Inclusive test of curTime against a window that may cross the end of the week: when highVal
    ''' &gt; lowVal the window is plain, otherwise it runs from lowVal to the end of the week and on
    ''' from 0 to highVal.
    ''' </summary>
    Private Function isTimeBetween(ByVal lowVal As Integer, ByVal highVal As Integer, ByVal curTime As Integer) As Boolean
        If highVal > lowVal Then
            If curTime >= lowVal AndAlso curTime <= highVal Then Return True
        Else
            ' Wrapped case, e.g. lowVal utMinutesInWeek - 10 and highVal 20: curTime 5 passes the
            ' second test. Equal bounds also land here, and then every curTime passes one of the
            ' two tests.
            Dim first As Integer = If((curTime >= lowVal AndAlso curTime <= utMinutesInWeek), 1, 0)
            Dim second As Integer = If((curTime >= 0 AndAlso curTime <= highVal), 1, 0)
            If (first = 1 Or second = 1) Then Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Random.Next excludes max, so GetRandom(10, 30) returns 10 to 29.
    ''' </summary>
    Private Function GetRandom(ByVal min As Integer, ByVal max As Integer, ByRef simRandom As Random) As Integer
        Return simRandom.Next(min, max)
    End Function
    ''' <summary>
    ''' Called when one step is longer than the distance left to the current waypoint: it moves past
    ''' that waypoint, spends the step on whole legs it fully covers, and returns the distance still
    ''' left to the waypoint it ends up heading for. Example: step 10 and remain 4 leave 6; a next
    ''' leg of 3 is covered, leaving 3; a following leg of 8 is not, so it returns 8 - 3 = 5 with
    ''' _curWaypointIndex on that waypoint.
    ''' </summary>
    Private Function next_active_remainder(ByVal stepDistance As Double, ByVal remain As Double, ByVal idx As Integer) As Double
        _curWaypointIndex += 1
        stepDistance = stepDistance - remain
        If _curWaypointIndex < flightPlan.legs.Count Then
            remain = flightPlan.legs(_curWaypointIndex).dist
            Do While remain < stepDistance
                stepDistance = stepDistance - remain
                _curWaypointIndex += 1
                If _curWaypointIndex < flightPlan.legs.Count Then
                    remain = flightPlan.legs(_curWaypointIndex).dist
                Else
                    ' Running out of legs inside the loop clamps the index to the last waypoint,
                    ' and the infinity both ends the loop and tells the caller the plan is used
                    ' up.
                    remain = Double.PositiveInfinity
                    _curWaypointIndex = flightPlan.legs.Count - 1
                End If
            Loop
            If remain < Double.PositiveInfinity Then
                Return remain - stepDistance
            Else
                Return Double.PositiveInfinity
            End If
        Else
            ' Passing the last waypoint on the first advance returns infinity with the index left
            ' at legs.Count, which find_incremental_position reads as the end of the leg.
            Return Double.PositiveInfinity
        End If
    End Function
    ''' <summary>
    ''' Progress as a fractional leg count: the fraction of leg idx already flown plus idx - 1, so
    ''' the whole part counts completed legs. Example: leg 3 of length 100 with 25 still to go gives
    ''' 0.75 + 2 = 2.75.
    ''' </summary>
    Private Function waypoint_percentage(ByVal curLoc As Location, ByVal idx As Integer) As Double
        Dim fullDistance As Double = flightPlan.legs(idx).dist
        Dim remainDistance As Double = DistanceBetweenPoints(curLoc, flightPlan.legs(idx).loc)
        If remainDistance < fullDistance Then
            Dim pct As Double = waypoint_percentage(fullDistance, remainDistance)
            pct += idx - 1
            Return pct
        Else
            ' A position at least a full leg length from the waypoint counts as the start of the
            ' leg; Math.Max keeps idx 0 from giving -1.
            Return Math.Max(0, idx - 1)
        End If
    End Function
    ''' <summary>
    ''' Packs a location, speed, heading and progress into a new position, with speed and heading
    ''' rounded to integers by CInt. It also sets posCreated, so every position built here,
    ''' including the one at the departure airport after a leg ends, marks the aircraft as placed.
    ''' </summary>
    Private Function create_position(ByVal cLoc As Location, ByVal spd As Double, ByVal hdg As Double, ByVal pct As Double) As position
        posCreated = True
        Dim tempPos As New position
        tempPos.loc = CType(cLoc.Clone, Location)
        tempPos.hdg = CInt(hdg)
        tempPos.spd = CInt(spd)
        tempPos.pct = pct
        Return tempPos
    End Function
    Private Sub set_flight_schedules(ByRef passedAircraft As unique_aircraft)
        flights.AddRange(passedAircraft.flights)
    End Sub
    Private Sub set_aircraft_information(ByVal eCode As String, ByRef info As default_information)
        equip = SearchRoutines.AircraftByCode(info.aircraft, eCode)
        If equip Is Nothing Then status = flight_phase.INVALID : Exit Sub
    End Sub
    ''' <summary>
    ''' Resolves the carrier and, when the operator code differs, a separate operator; equal codes
    ''' reuse a clone of the carrier. A missing record or any exception, such as cloning a carrier
    ''' that was not found, leaves status INVALID.
    ''' </summary>
    Private Sub set_airline_information(ByVal cCode As String, ByVal oCode As String, ByRef info As default_information)
        Try
            car = SearchRoutines.AirlineByCode(info.airlines, cCode)
            If oCode = cCode Then
                oper = CType(car.Clone, airline_information)
            Else
                oper = SearchRoutines.AirlineByCode(info.airlines, oCode)
            End If
            If car Is Nothing Or oper Is Nothing Then status = flight_phase.INVALID : Exit Sub
        Catch ex As Exception
            status = flight_phase.INVALID
        End Try
    End Sub
#Region "Times"
    ''' <summary>
    ''' Builds each leg's timeline in minutes of the week, first in zulu and then shifted into local
    ''' time, and finally chains the legs by setting each one's load time to one minute after the
    ''' previous leg completes.
    ''' </summary>
    Private Sub set_flight_times(ByRef info As default_information, ByVal maintenanceValue As Integer, ByVal maintenanceMax As Integer, ByRef simRandom As Random)
        For Each fs As flight_schedule In flights
            Dim sTimes As New flight_times
            ' For GA legs the local schedule times are derived from the airports' IANA time zones
            ' through NodaTime; other legs keep the dLocal and aLocal they arrive with.
            If isGA = True Then
                Dim oAp As airport_information = SearchRoutines.AirportByICAO(info.airports, fs.dep)
                Dim dAp As airport_information = SearchRoutines.AirportByICAO(info.airports, fs.arr)
                If oAp IsNot Nothing AndAlso dAp IsNot Nothing Then
                    ' An unknown zone id throws from the Tzdb lookup, and nothing here catches it.
                    Dim dTz As DateTimeZone = DateTimeZoneProviders.Tzdb.Item(oAp.isoTZ.Trim)
                    Dim aTz As DateTimeZone = DateTimeZoneProviders.Tzdb.Item(dAp.isoTZ.Trim)
                    Dim dInstant As Instant = Instant.FromUnixTimeSeconds(get_epoch_seconds(fs.dZulu))
                    Dim aInstant As Instant = Instant.FromUnixTimeSeconds(get_epoch_seconds(fs.aZulu))
                    Dim dOffsetDuration As Offset = dTz.GetUtcOffset(dInstant)
                    Dim aOffsetDuration As Offset = aTz.GetUtcOffset(aInstant)
                    fs.dLocal = safe_ut_time(CInt(fs.dZulu + dOffsetDuration.ToTimeSpan.TotalMinutes))
                    fs.aLocal = safe_ut_time(CInt(fs.aZulu + aOffsetDuration.ToTimeSpan.TotalMinutes))
                End If
            End If
            ' Offsets are local minus zulu and can be close to a week when one side wrapped, e.g.
            ' dZulu 10 and dLocal utMinutesInWeek - 50 give utMinutesInWeek - 60; adding that back
            ' and wrapping with safe_ut_time still lands on the right local minute.
            sTimes.dOffset = fs.dLocal - fs.dZulu
            sTimes.aOffset = fs.aLocal - fs.aZulu
            Dim maintenanceAmount As Integer = 0
            If maintenanceValue < maintenanceMax Then
                maintenanceAmount = GetRandom(10, 30, simRandom)
            End If
            ' Each phase is fixed at 5 minutes around the schedule: dZulu 600 and aZulu 780 give
            ' board 595, depart 600, takeoff 605, land 775, arrive 780, complete 785 and cancel
            ' 720, two hours after departure.
            With sTimes.zulu
                .taxiOutAmount = 5
                .taxiInAmount = 5
                .emplaneAmount = 5
                .deplaneAmount = 5
                .depart = safe_ut_time(fs.dZulu)
                .takeoff = safe_ut_time(.depart + .taxiOutAmount)
                .board = safe_ut_time(.depart - .emplaneAmount)
                .land = safe_ut_time(fs.aZulu - .taxiInAmount)
                .arrive = safe_ut_time(.land + .taxiInAmount)
                .complete = safe_ut_time(.arrive + .deplaneAmount)
                .cancel = safe_ut_time(fs.dZulu + 120)

                .schedDeparture = fs.dZulu
                .schedArrival = fs.aZulu
            End With
            With sTimes.local
                ' zulu.load is only filled by the chaining loop below, which also recomputes this
                ' local value.
                .load = safe_ut_time(sTimes.zulu.load + sTimes.dOffset)
                .depart = safe_ut_time(sTimes.zulu.depart + sTimes.dOffset)
                .takeoff = safe_ut_time(sTimes.zulu.takeoff + sTimes.dOffset)
                .board = safe_ut_time(sTimes.zulu.board + sTimes.dOffset)
                ' Arrival-side times take the arrival offset, departure-side times the departure
                ' offset.
                .land = safe_ut_time(sTimes.zulu.land + sTimes.aOffset)
                .arrive = safe_ut_time(sTimes.zulu.arrive + sTimes.aOffset)
                .complete = safe_ut_time(sTimes.zulu.complete + sTimes.aOffset)
                .cancel = sTimes.zulu.cancel
                .taxiOutAmount = sTimes.zulu.taxiOutAmount
                .taxiInAmount = sTimes.zulu.taxiInAmount
                .emplaneAmount = sTimes.zulu.emplaneAmount
                .deplaneAmount = sTimes.zulu.deplaneAmount

                .schedDeparture = fs.dLocal
                .schedArrival = fs.aLocal
            End With
            ' A leg whose landing falls numerically before takeoff crosses the end of the week;
            ' its airborne time is measured across the wrap, and more than utMinutesInDay of it
            ' marks the aircraft INVALID and stops adding legs, so times then holds fewer entries
            ' than flights.
            If sTimes.zulu.land < sTimes.zulu.takeoff Then
                Dim val As Integer = utMinutesInWeek - sTimes.zulu.takeoff + sTimes.zulu.land
                If val > utMinutesInDay Then status = flight_phase.INVALID : Exit For
            End If
            times.Add(CType(sTimes.Clone, flight_times))
        Next
        ' Load times close the rotation into a weekly loop: leg 0 loads one minute after the last
        ' leg completes, and every other leg one minute after its predecessor, e.g. a previous
        ' complete of 785 gives a load of 786.
        For idx As Integer = 0 To times.Count - 1
            If idx = 0 Then
                times(idx).zulu.load = safe_ut_time(times.Last.zulu.complete + 1)
                times(idx).local.load = safe_ut_time(times(idx).zulu.load + times(idx).dOffset)
            Else
                times(idx).zulu.load = safe_ut_time(times(idx - 1).zulu.complete + 1)
                times(idx).local.load = safe_ut_time(times(idx).zulu.load + times(idx).dOffset)
            End If
        Next
    End Sub
#End Region
    ''' <summary>
    ''' Sets the phase from the window of the current leg that contains curZulu, checked in timeline
    ''' order; bounds are inclusive, so a minute on a boundary takes the earlier phase (curZulu
    ''' equal to depart gives BOARDING), and outside all windows the aircraft is PARKED.
    ''' curFlight_idx must be a valid index into times.
    ''' </summary>
    Public Sub set_initial_status(ByVal curZulu As Integer)
        If isTimeBetween(times(curFlight_idx).zulu.board, times(curFlight_idx).zulu.depart, curZulu) Then
            status = flight_phase.BOARDING : Exit Sub
        End If
        If isTimeBetween(times(curFlight_idx).zulu.depart, times(curFlight_idx).zulu.takeoff, curZulu) Then
            status = flight_phase.DEPARTING : Exit Sub
        End If
        If isTimeBetween(times(curFlight_idx).zulu.takeoff, times(curFlight_idx).zulu.land, curZulu) Then
            status = flight_phase.FLYING : Exit Sub
        End If
        If isTimeBetween(times(curFlight_idx).zulu.land, times(curFlight_idx).zulu.arrive, curZulu) Then
            status = flight_phase.ARRIVING : Exit Sub
        End If
        If isTimeBetween(times(curFlight_idx).zulu.arrive, times(curFlight_idx).zulu.complete, curZulu) Then
            status = flight_phase.ARRIVED : Exit Sub
        End If
        status = flight_phase.PARKED
    End Sub
#Region "Flight Plan"
    ''' <summary>
    ''' Makes flights(curFlight_idx) the active leg: resolves its airports, takes the flight number
    ''' (-1 for GA), restarts at waypoint 0, loads the flight plan and puts the aircraft at PARKED.
    ''' </summary>
    Public Sub set_current_flight(ByRef info As default_information, ByRef plans As Dictionary(Of String, Dictionary(Of String, flight_plan_offset)))
        dep = SearchRoutines.AirportByICAO(info.airports, flights(curFlight_idx).dep)
        arr = SearchRoutines.AirportByICAO(info.airports, flights(curFlight_idx).arr)
        If Not isGA Then
            fltNum = flights(curFlight_idx).fltnum
        Else
            fltNum = -1
        End If
        curWaypointIndex = 0
        get_flight_plan(flights(curFlight_idx), plans)
        status = flight_phase.PARKED
    End Sub
    ''' <summary>
    ''' plans maps a departure ICAO code to stored plan offsets keyed by arrival and the equipment's
    ''' procedure, RNAV and low flags; a hit reads the plan from the departure's .utp file at that
    ''' offset, otherwise a plan is built straight from the two airports. Every route ends by
    ''' filling leg headings and distances and setting useSpeed.
    ''' </summary>
    Private Sub get_flight_plan(ByVal sched As flight_schedule, ByRef plans As Dictionary(Of String, Dictionary(Of String, flight_plan_offset)))
        Dim fileList As New Dictionary(Of String, flight_plan_offset)
        If plans.TryGetValue(sched.dep, fileList) Then
            Dim offset As New flight_plan_offset, key As String, iProc As Integer, iRnav As Integer, iLow As Integer
            iProc = CInt(IIf(equip.useProc = True, 1, 0))
            iRnav = CInt(IIf(equip.useRNAV = True, 1, 0))
            iLow = CInt(IIf(equip.useLow = True, 1, 0))
            ' e.g. arrival KXYZ with useProc True, useRNAV False and useLow True gives the key
            ' KXYZ_1_0_1.
            key = sched.arr.Trim & "_" & iProc.ToString & "_" & iRnav.ToString & "_" & iLow.ToString
            If fileList.TryGetValue(key, offset) Then
                Dim strPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive"
                Dim strFile = strPath & "\Flight Plans\" & sched.dep.Trim & ".utp"
                ' The stream opens before the Try, so a missing plan file throws out of this
                ' method; once it is open, the Finally closes reader and stream even when reading
                ' the plan fails.
                Dim fs As New FileStream(strFile, FileMode.Open)
                Dim br As New BinaryReader(fs)
                Try
                    br.BaseStream.Seek(offset.offset, SeekOrigin.Begin)
                    Dim fullPlan As New flight_plan_full(br)
                    flightPlan = New flight_plan(fullPlan, dep, arr)
                Finally
                    br.Close() : fs.Close()
                End Try
                If flightPlan Is Nothing Then status = flight_phase.INVALID : Exit Sub
                calculate_flightplan()
                Dim minutesPerFlightplan, idealSpeed As Double
                ' useSpeed becomes plan distance per scheduled airborne hour, e.g. 850 over 2.5
                ' hours gives 340; scheduledHours reads times(curFlight_idx), so this leg's times
                ' must exist.
                minutesPerFlightplan = flightPlan.distance / scheduledHours
                idealSpeed = equip.crzSpd / minutesPerFlightplan
                useSpeed = minutesPerFlightplan
            Else
                ' No stored plan for this arrival and equipment: fall back to a plan between the
                ' two airports alone.
                flightPlan = New flight_plan(dep, arr)
                If flightPlan Is Nothing Then status = flight_phase.INVALID : Exit Sub
                planType = 3
                calculate_flightplan()
                Dim minutesPerFlightplan, idealSpeed As Double
                minutesPerFlightplan = flightPlan.distance / scheduledHours
                idealSpeed = equip.crzSpd / minutesPerFlightplan
                useSpeed = minutesPerFlightplan
            End If
        Else
            flightPlan = New flight_plan(dep, arr)
            If flightPlan Is Nothing Then status = flight_phase.INVALID : Exit Sub
            planType = 3
            calculate_flightplan()
            Dim minutesPerFlightPlan, idealSpeed As Double
            minutesPerFlightPlan = flightPlan.distance / scheduledHours
            idealSpeed = equip.crzSpd / minutesPerFlightPlan
            useSpeed = minutesPerFlightPlan
        End If
    End Sub
    ''' <summary>
    ''' Gives each leg from index 1 the heading and distance from the previous waypoint, so
    ''' legs(i).dist is the length of the segment ending at waypoint i; leg 0 is the start point and
    ''' keeps what it had. The progress and dead-reckoning code relies on these values.
    ''' </summary>
    Private Sub calculate_flightplan()
        For idx As Integer = 1 To flightPlan.legs.Count - 1
            flightPlan.legs(idx).hdg = HeadingBetweenPoints(flightPlan.legs(idx - 1).loc, flightPlan.legs(idx).loc)
            flightPlan.legs(idx).dist = DistanceBetweenPoints(flightPlan.legs(idx - 1).loc, flightPlan.legs(idx).loc)
        Next
    End Sub
    ''' <summary>
    ''' Fraction of a leg already flown; callers only use it when remaining is below full, so full
    ''' is positive.
    ''' </summary>
    Private Function waypoint_percentage(ByVal full As Double, ByVal remaining As Double) As Double
        Return (full - remaining) / full
    End Function
#End Region

    ''' <summary>
    ''' Per-tick update for minute curZulu: the leg may be re-chosen, the phase is refreshed, and
    ''' while FLYING the position is either dead-reckoned along the plan or taken from the
    ''' simulator's reported values. The simulator countdown in fsCount is consumed last.
    ''' </summary>
    Public Sub update_simAircraft(ByVal curZulu As Integer, ByRef info As default_information, ByRef plans As Dictionary(Of String, Dictionary(Of String, flight_plan_offset)))
        ' While the simulator holds the aircraft the leg is not re-chosen from the clock;
        ' otherwise the plan is reloaded only when the chosen leg changes.
        If inFS = False Then
            Dim idx As Integer = find_current_index(curZulu)
            If idx <> curFlight_idx Then
                curFlight_idx = idx
                set_current_flight(info, plans)
            End If
        End If
        set_flight_status(curZulu)
        If status = flight_phase.FLYING Then
            If fsControlled = False Then
                If Not posCreated Then
                    ' The first airborne tick replays the flight from takeoff minute by minute to
                    ' reach curZulu; later ticks advance from the last position. A Nothing result,
                    ' from a missing plan or a curZulu never reached, marks the aircraft INVALID.
                    Dim pos As position = find_intial_position(curZulu)
                    If pos IsNot Nothing Then
                        curSimPos = CType(pos.Clone, position)
                    Else
                        status = flight_phase.INVALID
                    End If
                Else
                    Dim pos As position = find_incremental_position(info, plans)
                    If pos IsNot Nothing Then
                        curSimPos = CType(pos.Clone, position)
                    Else
                        status = flight_phase.INVALID
                    End If
                End If
            Else
                ' Under simulator control the position comes straight from the fs* values, and
                ' posCreated is set so that, once control ends, dead reckoning continues from here
                ' instead of replaying from takeoff.
                posCreated = True
                Dim useLoc As New Location(fsLat, fsLon)
                curSimPos = New position With {.loc = useLoc, .alt = fsAlt, .hdg = fsHdg, .spd = fsSpd}
                ' Progress is the share of the segment from waypoint fsWpt - 1 already covered
                ' plus fsWpt - 1, matching waypoint_percentage: 40 along a 100-long segment with
                ' fsWpt 3 gives 2.4. With fsWpt 0 or less the new position keeps its default pct.
                If fsWpt > 0 Then
                    Dim p0, p1 As Location, rDist, tDist, pct As Double
                    p0 = flightPlan.legs(fsWpt - 1).loc
                    p1 = flightPlan.legs(fsWpt).loc
                    tDist = DistanceBetweenPoints(p0, p1)
                    rDist = DistanceBetweenPoints(useLoc, p0)
                    pct = rDist / tDist
                    curSimPos.pct = pct + (fsWpt - 1)
                End If
            End If
        End If
        ' With fsCount 2, two more updates keep the flags and the third clears inFS and
        ' fsControlled, so whatever sets inFS must keep renewing fsCount to hold the aircraft
        ' under simulator control.
        If fsCount > 0 Then
            fsCount -= 1
        Else
            inFS = False : fsControlled = False
        End If
    End Sub

    ''' <summary>
    ''' Finds the leg whose window holds curZulu, walking the legs in order with two windows each:
    ''' the idle gap from the previous leg's complete (the last leg's for leg 0) up to this leg's
    ''' board, then board to complete. A minute in the gap therefore belongs to the upcoming leg;
    ''' e.g. leg 0 completing at 785 and leg 1 boarding at 900 give 850 to leg 1. Returns -1 when
    ''' nothing matches; times must not be empty.
    ''' </summary>
    Private Function find_current_index(ByVal curZulu As Integer) As Integer
        Dim curLow As Integer, curHigh As Integer, t As Integer = times.Last.zulu.complete
        curHigh = -1
        For item As Integer = 0 To times.Count - 1
            curLow = times(item).zulu.board
            If isTimeBetween(t, curLow, curZulu) = True Then
                Return item
            Else
                t = curLow
                curHigh = times(item).zulu.complete
                If isTimeBetween(t, curHigh, curZulu) = True Then
                    Return item
                Else
                    t = curHigh
                End If
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Refreshes the phase of the current leg; an INVALID status is left as it is.
    ''' </summary>
    Private Sub set_flight_status(ByVal curZulu As Integer)
        If status <> flight_phase.INVALID Then
            ' While in the simulator the phase is driven from there; the only change made here
            ' moves a PARKED aircraft to BOARDING once curZulu lies between board and land.
            If inFS = True Then
                If isTimeBetween(times(curFlight_idx).zulu.board, times(curFlight_idx).zulu.land, curZulu) Then
                    If status = flight_phase.PARKED Then
                        status = flight_phase.BOARDING
                    End If
                End If
            Else
                ' Off the simulator the windows are checked exactly as in set_initial_status.
                If isTimeBetween(times(curFlight_idx).zulu.board, times(curFlight_idx).zulu.depart, curZulu) Then
                    status = flight_phase.BOARDING : Exit Sub
                End If
                If isTimeBetween(times(curFlight_idx).zulu.depart, times(curFlight_idx).zulu.takeoff, curZulu) Then
                    status = flight_phase.DEPARTING : Exit Sub
                End If
                If isTimeBetween(times(curFlight_idx).zulu.takeoff, times(curFlight_idx).zulu.land, curZulu) Then
                    status = flight_phase.FLYING : Exit Sub
                End If
                If isTimeBetween(times(curFlight_idx).zulu.land, times(curFlight_idx).zulu.arrive, curZulu) Then
                    status = flight_phase.ARRIVING : Exit Sub
                End If
                If isTimeBetween(times(curFlight_idx).zulu.arrive, times(curFlight_idx).zulu.complete, curZulu) Then
                    status = flight_phase.ARRIVED : Exit Sub
                End If
                status = flight_phase.PARKED
            End If
        End If
    End Sub
    ''' <summary>
    ''' Replays the flight from its takeoff minute to find where it is at zulu: starting at the
    ''' first waypoint it moves one minute of distance at a time toward each waypoint, re-aiming
    ''' after each step, and returns the position of the step whose minute equals zulu. Returns
    ''' Nothing without a plan or when zulu is not reached before the last waypoint.
    ''' </summary>
    Private Function find_intial_position(ByVal zulu As Integer) As position
        If flightPlan IsNot Nothing Then
            Dim nTime As Integer, pos0 As Location, hdg, minutesPerLeg, minutesToDistance, legDistance, remainder, lastPct As Double
            nTime = times(curFlight_idx).zulu.takeoff
            pos0 = CType(flightPlan.legs.First.loc.Clone, Location)
            ' Distance per minute, e.g. useSpeed 360 gives 6, so ten minutes after takeoff the
            ' aircraft is 60 along the plan.
            minutesPerLeg = useSpeed / 60
            lastPct = 0
            For idx As Integer = 1 To flightPlan.legs.Count - 1
                _curWaypointIndex = idx
                legDistance = DistanceBetweenPoints(pos0, flightPlan.legs(idx).loc)
                hdg = HeadingBetweenPoints(pos0, flightPlan.legs(idx).loc)
                ' At the takeoff minute itself the aircraft sits at the start of the leg with
                ' progress idx - 1.
                If nTime = zulu Then Return create_position(pos0, useSpeed, hdg, _curWaypointIndex - 1)
                Do While legDistance > minutesPerLeg
                    ' The minute counter wraps from 10079 to 0 here rather than through
                    ' safe_ut_time.
                    nTime = CInt(IIf(nTime = 10079, 0, nTime + 1))
                    pos0 = LocationFromPointAndHeading(pos0, hdg, minutesPerLeg)
                    hdg = HeadingBetweenPoints(pos0, flightPlan.legs(idx).loc)
                    legDistance = DistanceBetweenPoints(pos0, flightPlan.legs(idx).loc)
                    If nTime = zulu Then
                        lastPct = waypoint_percentage(pos0, idx)
                        Return create_position(pos0, useSpeed, hdg, lastPct)
                    End If
                Loop
                ' When less than a minute's distance remains to the waypoint, the next minute ends
                ' past it: the unused part of that minute is flown along the next leg from the
                ' waypoint, and the target becomes idx + 1. The last waypoint has no next leg, so
                ' the replay stops there.
                If idx < flightPlan.legs.Count - 1 Then
                    nTime = CInt(IIf(nTime = 10079, 0, nTime + 1))
                    minutesToDistance = minutesPerLeg - legDistance
                    remainder = HeadingBetweenPoints(flightPlan.legs(idx).loc, flightPlan.legs(idx + 1).loc)
                    pos0 = LocationFromPointAndHeading(flightPlan.legs(idx).loc, remainder, minutesToDistance)
                    If nTime = zulu Then
                        _curWaypointIndex = idx + 1
                        lastPct = waypoint_percentage(pos0, idx + 1)
                        Return create_position(pos0, useSpeed, remainder, lastPct)
                    End If
                End If
            Next
        Else
            status = flight_phase.INVALID
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Moves the aircraft one update's worth of distance from curSimPos toward the waypoint it is
    ''' heading for, crossing into later legs through next_active_remainder when the step
    ''' overshoots. Once the waypoint index has passed the last leg it instead switches to the next
    ''' leg of the rotation and returns a stopped position at that leg's departure airport.
    ''' </summary>
    Private Function find_incremental_position(ByRef info As default_information, ByRef plans As Dictionary(Of String, Dictionary(Of String, flight_plan_offset))) As position
        If _curWaypointIndex < flightPlan.legs.Count Then
            Dim pos0 As Location, pct, minutesToDistance, travelDistance, legDistance As Double, hdg As Double
            pos0 = CType(curSimPos.loc.Clone, Location)
            ' useSpeed / 120 is the distance covered in 30 seconds at useSpeed per hour.
            minutesToDistance = useSpeed / 120
            pct = 0.0
            travelDistance = flightPlan.legs(_curWaypointIndex).dist
            legDistance = DistanceBetweenPoints(pos0, flightPlan.legs(_curWaypointIndex).loc)
            hdg = HeadingBetweenPoints(pos0, flightPlan.legs(_curWaypointIndex).loc)
            If legDistance >= minutesToDistance Then
                pos0 = LocationFromPointAndHeading(pos0, hdg, minutesToDistance)
            Else
                ' The step overshoots the waypoint, e.g. waypoint 4 away and a step of 10: the
                ' rest is spent on following legs, and the new position lies leg.dist minus the
                ' returned remainder from the previous waypoint, along the leg's stored heading.
                legDistance = next_active_remainder(minutesToDistance, legDistance, _curWaypointIndex)
                If legDistance < Double.PositiveInfinity Then
                    minutesToDistance = flightPlan.legs(_curWaypointIndex).dist - legDistance
                    hdg = flightPlan.legs(_curWaypointIndex).hdg
                    pos0 = LocationFromPointAndHeading(flightPlan.legs(_curWaypointIndex - 1).loc, hdg, minutesToDistance)
                Else
                    ' Plan used up: the aircraft is placed on the last waypoint; once the index
                    ' reaches legs.Count the progress is that index and the following call starts
                    ' the next leg.
                    pos0 = flightPlan.legs.Last.loc
                End If
            End If
            If _curWaypointIndex < flightPlan.legs.Count Then
                pct = waypoint_percentage(pos0, _curWaypointIndex)
                Return create_position(pos0, useSpeed, hdg, pct)
            Else
                Return create_position(pos0, useSpeed, hdg, _curWaypointIndex)
            End If
        Else
            ' After the last leg of the rotation the index wraps to 0, keeping the weekly loop.
            If curFlight_idx + 1 > flights.Count - 1 Then
                curFlight_idx = 0
            Else
                curFlight_idx += 1
            End If
            set_current_flight(info, plans)
            Dim pos As Location = CType(dep.loc.Clone, Location)
            Return create_position(pos, 0, 0, 0)
        End If
    End Function

End Class
