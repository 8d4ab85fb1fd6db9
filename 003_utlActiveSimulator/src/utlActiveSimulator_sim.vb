' Feeds the flight simulator with aircraft drawn from the schedule model. The host calls the fs_
' methods with the simulator clock, and they turn day, hour and minute into a minute-of-week zulu
' value. That value and the control flow go to the utl_ routines. The generate_ routines filter
' the shared aircraft list, or build touch-and-go traffic from airports, by phase, sent flags,
' distance from userLocation, userAltitude and the limit lists. They turn each chosen aircraft
' into a passedAircraft_Information and raise one event per batch. fs_start_simulator must run
' before fs_update_simulation_time so that zulu and the _prev trackers start from a known state.
Imports System.IO
Imports DataContainers
Imports AviationMath
Imports utlActiveSimulator.search

Partial Public Class utlActiveSimulator
    Inherits PropertyChange

    Private _aircraft As New List(Of simAircraft)
    ''' <summary>
    ''' The local clock starts at minute 720 (12 * 60), which is 12:00 on a minutes-of-day scale,
    ''' until the local property is assigned.
    ''' </summary>
    Private _local As Integer = 12 * 60

#Region "Properties"

    ''' <summary>
    ''' This is a plain pass-through with no change notification. The same holds for repaintsInfo,
    ''' tails, maintenanceList, maintenanceMax, use24Hour, fsRunning, userLocation, userAltitude,
    ''' limits and aircraft, while the other properties raise OnPropertyChanged.
    ''' </summary>
    Public Property sched As fltinfo.schedule_information
        Get
            Return _sched
        End Get
        Set(value As fltinfo.schedule_information)
            _sched = value
        End Set
    End Property

    Public Property repaintsInfo As FltSim.repaints_information
        Get
            Return _repaintsInfo
        End Get
        Set(value As FltSim.repaints_information)
            _repaintsInfo = value
        End Set
    End Property

    Public Property tails As List(Of fltinfo.tail_number_values)
        Get
            Return _tails
        End Get
        Set(value As List(Of fltinfo.tail_number_values))
            _tails = value
        End Set
    End Property

    Public Property maintenanceList As List(Of Integer)
        Get
            Return _maintenanceList
        End Get
        Set(value As List(Of Integer))
            _maintenanceList = value
        End Set
    End Property

    Public Property maintenanceMax As Integer
        Get
            Return _maintenanceMax
        End Get
        Set(value As Integer)
            _maintenanceMax = value
        End Set
    End Property

    Public Property isRunning As Boolean
        Get
            Return _isRunning
        End Get
        Set(value As Boolean)
            _isRunning = value
            OnPropertyChanged("isRunning")
        End Set
    End Property

    Public Property boardAirport As fltinfo.airport_information
        Get
            Return _boardAirport
        End Get
        Set(value As fltinfo.airport_information)
            _boardAirport = value
            OnPropertyChanged("boardAirport")
        End Set
    End Property

    Public Property sbDepFlights As List(Of simulation.sb_fs_flight)
        Get
            Return _sbDepFlights
        End Get
        Set(value As List(Of simulation.sb_fs_flight))
            _sbDepFlights = value
            OnPropertyChanged("sbDepFlights")
        End Set
    End Property

    Public Property sbArrFlights As List(Of simulation.sb_fs_flight)
        Get
            Return _sbArrFlights
        End Get
        Set(value As List(Of simulation.sb_fs_flight))
            _sbArrFlights = value
            OnPropertyChanged("sbArrFlights")
        End Set
    End Property

    Public Property fsBoard As Boolean
        Get
            Return _fsBoard
        End Get
        Set(value As Boolean)
            _fsBoard = value
            OnPropertyChanged("fsBoard")
        End Set
    End Property

    Public Property use24Hour As Boolean
        Get
            Return _use24Hour
        End Get
        Set(value As Boolean)
            _use24Hour = value
        End Set
    End Property

    Public Property fsRunning As Boolean
        Get
            Return _fsRunning
        End Get
        Set(value As Boolean)
            _fsRunning = value
        End Set
    End Property

    ''' <summary>
    ''' Every distance test in the generate_ routines and in fs_initiate_statusboard is measured
    ''' from this position, so it must be set before those run.
    ''' </summary>
    Public Property userLocation As Location
        Get
            Return _userLocation
        End Get
        Set(value As Location)
            _userLocation = value
        End Set
    End Property

    ''' <summary>
    ''' This is compared against settings.simSettings.ongroundAltitude. Ground and touch-and-go
    ''' traffic are only produced while the user is at or below that altitude.
    ''' </summary>
    Public Property userAltitude As Double
        Get
            Return _userAltitude
        End Get
        Set(value As Double)
            _userAltitude = value
        End Set
    End Property

    Public Property limits As limiting_lists
        Get
            Return _limits
        End Get
        Set(value As limiting_lists)
            _limits = value
        End Set
    End Property

    ''' <summary>
    ''' This list is shared by every fs_ entry point and generate_ routine. Several fs_ methods
    ''' quietly do nothing while it is empty, so replacing it with an empty list turns them off.
    ''' </summary>
    Public Property aircraft As List(Of simAircraft)
        Get
            Return _aircraft
        End Get
        Set(value As List(Of simAircraft))
            _aircraft = value
        End Set
    End Property

    ''' <summary>
    ''' The zulu clock parts are written together by fs_start_simulator and
    ''' fs_update_simulation_time, and each write raises its own change notification.
    ''' </summary>
    Public Property zDay As Integer
        Get
            Return _zDay
        End Get
        Set(z As Integer)
            _zDay = z
            OnPropertyChanged("zDay")
        End Set
    End Property

    Public Property zHr As Integer
        Get
            Return _zHr
        End Get
        Set(z As Integer)
            _zHr = z
            OnPropertyChanged("zHr")
        End Set
    End Property

    Public Property zMin As Integer
        Get
            Return _zMin
        End Get
        Set(z As Integer)
            _zMin = z
            OnPropertyChanged("zMin")
        End Set
    End Property

    Public Property zSec As Integer
        Get
            Return _zSec
        End Get
        Set(z As Integer)
            _zSec = z
            OnPropertyChanged("zSec")
        End Set
    End Property

    ''' <summary>
    ''' This holds the minute of the week built from zDay, zHr and zMin. Seconds are kept only in
    ''' zSec and never enter this value.
    ''' </summary>
    Public Property zulu As Integer
        Get
            Return _zulu
        End Get
        Set(z As Integer)
            _zulu = z
            OnPropertyChanged("zulu")
        End Set
    End Property

    ''' <summary>
    ''' These are the local-time counterparts of the zulu parts; nothing in this file assigns them.
    ''' </summary>
    Public Property lDay As Integer
        Get
            Return _lDay
        End Get
        Set(l As Integer)
            _lDay = l
            OnPropertyChanged("lDay")
        End Set
    End Property

    Public Property lHr As Integer
        Get
            Return _lHr
        End Get
        Set(l As Integer)
            _lHr = l
            OnPropertyChanged("lHr")
        End Set
    End Property

    Public Property lMin As Integer
        Get
            Return _lMin
        End Get
        Set(l As Integer)
            _lMin = l
            OnPropertyChanged("lMin")
        End Set
    End Property

    Public Property local As Integer
        Get
            Return _local
        End Get
        Set(l As Integer)
            _local = l
            OnPropertyChanged("local")
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Appends the values 0 through 99 to maintenanceList and then hands the list to
    ''' RandomizeMaintenance. The list must already exist, and a second call appends another 100
    ''' values on top of the first set.
    ''' </summary>
    Private Sub setup_maintenance_list()
        For i = 0 To 99
            maintenanceList.Add(i)
        Next
        RandomizeMaintenance(maintenanceList)
    End Sub

    ''''  <summary>
    '''  fs_start_simulator will initialize the simulator at a particular time.  Generally this is at 0001z
    ''' </summary>
    '''  <param name="day"></param>
    '''  <param name="hr"></param>
    '''  <param name="min"></param>
    '''  <param name="sec"></param>
    '''  <remarks></remarks>
    Public Sub fs_start_simulator(day As Integer, hr As Integer, min As Integer, sec As Integer)
        ' Both trackers are set to -1, which differs from every real minute or second (0 to 59),
        ' so the first update after a start cannot match a stored previous value.
        _prevMinute = -1
        _prevSecond = -1

        fsRunning = True
        Me.zDay = day
        Me.zHr = hr
        Me.zMin = min
        Me.zSec = sec
        ' For example, day 2 at 03:15 gives 2 * 1440 + 3 * 60 + 15 = 3075, with utMinutesInDay at
        ' 1440.
        Me.zulu = Me.zDay * utMinutesInDay + Me.zHr * 60 + Me.zMin
        utl_start_simulator(Me.zulu)
    End Sub

    ''''  <summary>
    '''  fs_reset_simulator will put the simulator back to sleep.  This is called after 2359z.  This routine
    '''  also resets necessary values such as aircraft havesent so that the simulator will be ready for
    '''  the next day when it comes.
    ''' </summary>
    '''  <remarks></remarks>
    Public Sub fs_reset_simulator(day As Integer, hr As Integer, min As Integer, sec As Integer)
        ' Only the minute tracker is cleared here, because fs_start_simulator clears both trackers
        ' again straight after the reset.
        _prevMinute = -1

        ' The reset runs before the restart so the new start sets its clock over a state that has
        ' already been cleared.
        utl_reset_simulator()
        fs_start_simulator(day, hr, min, sec)

    End Sub

    ''''  <summary>
    '''  fs_update_simulation_time will update the system time.
    ''' </summary>
    '''  <param name="day"></param>
    '''  <param name="hr"></param>
    '''  <param name="min"></param>
    '''  <param name="sec"></param>
    '''  <remarks></remarks>
    Public Sub fs_update_simulation_time(day As Integer, hr As Integer, min As Integer, sec As Integer)
        ' The old second is saved before zSec is overwritten, so _prevSecond holds the value from
        ' the previous tick.
        _prevSecond = Me.zSec

        Me.zDay = day
        Me.zHr = hr
        Me.zMin = min
        Me.zSec = sec
        ' This uses the same formula as fs_start_simulator, so both entry points produce the same
        ' minute-of-week scale.
        Me.zulu = Me.zDay * utMinutesInDay + Me.zHr * 60 + Me.zMin
        utl_update_simulator()

    End Sub

    ''''  <summary>
    '''  fs_update_enroute_simulator will call the enroute updates
    ''' </summary>
    '''  <remarks></remarks>
    Public Sub fs_update_enroute_simulator()
        utl_update_active_flights()

    End Sub

    ''''  <summary>
    '''  All density info must be updated as soon as the value is changed in the querying routine
    '''  because we will immediately try to update aircraft in the simulation
    ''' </summary>
    '''  <remarks></remarks>
    Public Sub fs_update_after_density_change()
        ' Clearing the minute tracker means the next utl_update_simulator call cannot match the
        ' current minute against a stored one, so the update runs at once against the new density
        ' values.
        _prevMinute = -1
        utl_update_simulator()
    End Sub

    Public Sub fs_push_aircraft_back_one_minute(acftID As String)
        ' With no aircraft loaded the push is skipped silently. The amount here is fixed at 1, and
        ' -1 is passed as the last argument.
        If aircraft.Count > 0 Then
            utl_push_aircraft_back_by_time(acftID, 1, -1)
        End If
    End Sub

    Public Sub fs_push_aircraft_back_time(acftID As String, amount As Integer)
        If aircraft.Count > 0 Then
            utl_push_aircraft_back_by_time(acftID, amount, -1)
        End If
    End Sub

    ''   <summary>
    '''  fs_link_aircraft associates an AI aircraft with a simulator aircraft.  
    '''  It would probably be better to use the simulator tailNumber as the original
    '''  link, however, fs AI aircraft tailnumbers leave a bit to be desired in terms
    '''  of format, we'll have to create our own AI system and render it on the screen
    '''  if absolutely necessary.  Until then, link aircraft is extremely important
    '''  in removing the aircraft from the simulator as soon as it enters "view" of
    '''  the simulated world.
    ''' </summary>
    ''' <param name="acftID"></param>
    ''' <param name="fsInfo"></param>
    ''' <remarks></remarks>
    Public Sub fs_link_ai_aircraft(acftID As Integer, fsInfo As FltSim.aiAircaft_Information)
        ' As with the push methods, linking is skipped while the aircraft list is empty.
        If aircraft.Count > 0 Then
            utl_link_aircraft(acftID, fsInfo)
        End If
    End Sub

    Public Sub fs_unlink_ai_aircraft(acftID As Integer)
        If aircraft.Count > 0 Then
            utl_unlink_aircraft(acftID)
        End If
    End Sub

    ''' <summary>
    ''' fs_need_information will retrieve a PassedAircraft data item so that the 
    ''' forms can draw the aircraft on the screen
    ''' </summary>
    ''' <param name="fsInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fs_need_insim_information(fsInfo As FltSim.aiAircaft_Information) As FltSim.passedAircraft_Information
        ' The loop walks a copy of the list, and tail numbers are trimmed on both sides so padding
        ' differences do not stop a match. It returns the first match and returns Nothing when no
        ' tail matches; fsInfo.tailNumber must not be Nothing, because Trim is called on it.
        For Each ac In aircraft.ToList
            If ac.tailNumber.Trim = fsInfo.tailNumber.Trim Then
                If _doAircraftReport Then
                    write_aircraft_report(_aircraftWriter, ac, "helpinfo")
                End If

                Dim rv = create_pass_aircraft(ac)

                If rv IsNot Nothing Then
                    Return rv
                End If
            End If
        Next


        Return Nothing

    End Function

    Public Sub fs_remove_aircraft_from_sim(acftID As Integer)
        ' Sets the removeFS flag through the generic by-name updater, using the aircraft's numeric
        ' ID.
        update_simAircraft_value(acftID, "removeFS", True)
    End Sub

    ''' <summary>
    ''' fs_close_statusboard hides the status board.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub fs_close_statusboard()
        fsBoard = False
    End Sub

    Public Sub fs_initiate_statusboard()
        ' Starting at positive infinity means the first airport's distance always becomes the
        ' minimum.
        Dim minDist = Double.PositiveInfinity
        Dim minApt = New fltinfo.airport_information

        For Each apt In info.airports
            ' This stores the distance on each shared airport object as a side effect, so the dist
            ' values stay on info.airports after the call.
            apt.dist = DistanceBetweenPoints(userLocation, apt.loc)
            ' The strict less-than keeps the earlier airport when two distances are equal.
            If apt.dist < minDist Then
                minDist = apt.dist
                minApt = apt.Clone
            End If
        Next

        ' The board opens only when the nearest airport has a non-empty ICAO code, so an empty
        ' airport list leaves the board closed.
        If minApt.icao <> String.Empty Then
            ' The clone keeps boardAirport separate from the working minApt object.
            boardAirport = minApt.Clone
            fsBoard = True
            ' The flight lists are generated before the event is raised, so listeners receive the
            ' new departures and arrivals.
            generate_fs_board_flights_new()
            RaiseEvent fs_boardUpdated(sbDepFlights, sbArrFlights)

        End If

    End Sub


#Region "Simulated World Entrance & Departure Routines"

    ''' <summary>
    ''' The enroute aircraft are processed and make their way into the simulator
    ''' here.  They are fed back to the form as a passed aircraft so that the aircraft
    ''' displays on the screen.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub generate_enroute_aircraft()

        Dim search As List(Of simAircraft)

        ' The filters narrow step by step: phase 2 only, then only aircraft with an entry
        ' location, then ones not yet sent, not in the simulator, not returning and cleared to go.
        search = (From air In aircraft
                  Where air.flightphase = 2).ToList

        search = (From air In search
                  Where air.fsEntryLoc IsNot Nothing).ToList

        search = (From air In search
                  Where air.havesent = False And air.infs = False And
                        air.returnFlag = False And air.go = True).ToList

        ' These two filters keep a band around the user. The distance must be greater than
        ' enrouteInSimDistance and no more than enrouteRemovalDistance.
        search = (From a In search
                  Where DistanceBetweenPoints(userLocation, a.curSimPos.loc) <= settings.simSettings.enrouteRemovalDistance
                  Select a).ToList

        search = (From a In search
                  Where DistanceBetweenPoints(userLocation, a.curSimPos.loc) >
                  settings.simSettings.enrouteInSimDistance
                  Select a).ToList

        search = limit_query_with_lists(search)

        Dim acList = New List(Of FltSim.passedAircraft_Information)
        Dim dist As Double
        ' A copy is iterated because update_simAircraft_value changes aircraft while the loop
        ' runs.
        For Each ac In search.ToList
            dist = DistanceBetweenPoints(userLocation, ac.curSimPos.loc)

            ' This fixed inclusive band from 6 to 50 applies on top of the settings band. For
            ' example, a distance of 5.9 is skipped and 50 is accepted.
            If dist >= 6 And dist <= 50 Then

                ' The infs and havesent flags are set before the aircraft is converted, so the
                ' next pass drops it at the not-sent, not-in-sim filter and it is not sent twice.
                update_simAircraft_value(ac.acftID, "infs", True)
                update_simAircraft_value(ac.acftID, "fscount", 4)
                update_simAircraft_value(ac.acftID, "havesent", True)

                ' writePlan is True, so a flight plan is written and the current route percentage
                ' is carried over, and the measured distance goes along too.
                Dim sa As FltSim.passedAircraft_Information = create_pass_aircraft(ac, True, dist)

                If sa IsNot Nothing Then
                    If _doAircraftReport Then
                        write_aircraft_report(_aircraftWriter, ac, "enroute")
                    End If
                    acList.Add(sa)
                End If
            End If

        Next

        ' The event is raised only when at least one aircraft was produced.
        If acList.Count > 0 Then
            RaiseEvent fs_enrouteAircraftReady(acList)
        End If

    End Sub

    Private Sub generate_ground_aircraft()
        ' Ground traffic is only generated while the user is at or below the on-ground altitude.
        If userAltitude > settings.simSettings.ongroundAltitude Then
            Exit Sub
        End If

        Dim search2 As List(Of fltinfo.airport_information)

        Dim myDepList = New List(Of simAircraft)
        Dim myArrList = New List(Of simAircraft)

        Dim zTime = zulu
        ' This is the same minute one day later, wrapped into the week. For example, zulu 9000
        ' gives 10440 - 10080 = 360. A sum of exactly 10080 wraps to 0, because the test is >=.
        ' IIf evaluates both branches, which is harmless here.
        Dim zTimePos = CInt(IIf(zulu + utMinutesInDay >= utMinutesInWeek, zulu + utMinutesInDay - utMinutesInWeek, zulu + utMinutesInDay))

        ' An airport qualifies when CheckNoZ passes for the current minute and the next-day
        ' minute, or when CheckYesZ passes for the next-day minute.
        search2 = (From a In info.airports
                   Where CheckNoZ(a.icao, zTime, zTimePos) = True Or
                       CheckYesZ(a.icao, zTimePos) = True).ToList

        If search2 IsNot Nothing Then
            For Each a In search2
                Dim apt = a.icao

                ' For each qualifying airport, every non-stopped aircraft departing from it and
                ' every one arriving at it is gathered. The phase filters that follow make the two
                ' lists disjoint.
                myDepList.AddRange((From air In aircraft
                                    Where air.flagStop = False And
                                        air.dep.icao = apt
                                    Select air).ToList)

                myArrList.AddRange((From air In aircraft
                                    Where air.flagStop = False And
                                        air.arr.icao = apt
                                    Select air).ToList)

            Next

            ' Departures must be in phase 1 and not delayed.
            myDepList = (From p In myDepList
                         Where p.flightphase = 1 AndAlso
                             p.flagStop = False AndAlso p.depDelay = False).ToList

            ' Only departure airports within simulatedWorldRadius of the user are kept.
            myDepList = (From p In myDepList
                         Where DistanceBetweenPoints(userLocation, p.dep.loc) <= settings.simSettings.simulatedWorldRadius).ToList

            myDepList = (From p In myDepList
                         Where p.fsEntryLoc IsNot Nothing AndAlso
                             p.havesent = False And p.infs = False And
                             p.returnFlag = False And p.go = True).ToList

            myDepList = limit_query_with_lists(myDepList)

            ' A departure survives only if its departure airport passes CheckNoZ and its arrival
            ' airport fails CheckYesZ.
            myDepList = (From a In myDepList
                         Where CheckNoZ(a.dep.icao, zTime, zTimePos) = True And
                             CheckYesZ(a.arr.icao, zTimePos) = False
                         Select a).ToList

            ' Phase 2 arrivals must land within simulatedWorldRadius of the user, while phase 3
            ' arrivals are kept at any distance.
            myArrList = (From a In myArrList
                         Where (a.flightphase = 2 AndAlso
                                DistanceBetweenPoints(userLocation, a.arr.loc) <= settings.simSettings.simulatedWorldRadius) OrElse
                             a.flightphase = 3).ToList

            myArrList = (From a In myArrList
                         Where a.fsEntryLoc IsNot Nothing AndAlso
                             a.havesent = False And a.infs = False).ToList

            myArrList = (From a In myArrList
                         Where a.returnFlag = False And a.flagStop = False).ToList

            myArrList = limit_query_with_lists(myArrList)

            Dim acList = New List(Of FltSim.passedAircraft_Information)

            ' Departures are marked as in the simulator but not as sent, unlike the enroute and
            ' flight-plan paths. They are converted without a flight plan.
            For Each ac In myDepList.ToList
                update_simAircraft_value(ac.acftID, "infs", True)
                update_simAircraft_value(ac.acftID, "fscount", 4)

                Dim sa As FltSim.passedAircraft_Information = create_pass_aircraft(ac)

                If sa IsNot Nothing Then

                    If _doAircraftReport Then
                        write_aircraft_report(_aircraftWriter, ac, "ground")
                    End If

                    acList.Add(sa)
                End If

            Next

            For Each ac In myArrList.ToList
                ' Arrivals differ from departures only in this increment call, which runs before
                ' the flags are set.
                update_simAircraft_Increment(ac.acftID)
                update_simAircraft_value(ac.acftID, "infs", True)
                update_simAircraft_value(ac.acftID, "fscount", 4)

                Dim sa As FltSim.passedAircraft_Information = create_pass_aircraft(ac)

                If sa IsNot Nothing Then
                    If _doAircraftReport Then
                        write_aircraft_report(_aircraftWriter, ac, "ground")
                    End If

                    acList.Add(sa)
                End If

            Next

            ' Departures and arrivals go out together in one ground event.
            If acList.Count > 0 Then
                RaiseEvent fs_groundAircraftReady(acList)
            End If
        End If

    End Sub

    Private Sub generate_flightplan_aircraft()

        ' This collects the ICAO codes of airports whose longest runway meets minSimMaxRunway;
        ' only arrivals at these airports are considered.
        Dim searchApt = (From apt In info.airports
                         Where apt.maxRwyLen >= settings.simSettings.minSimMaxRunway
                         Select apt.icao).ToList

        If searchApt IsNot Nothing Then

            ' Unlike the enroute path, this picks phase 2 aircraft that have no entry location,
            ' and it also needs needsRepaint to be False.
            Dim search = (From air In aircraft
                          Where air.flightphase = 2 AndAlso
                              air.needsRepaint = False AndAlso
                              air.fsEntryLoc Is Nothing AndAlso
                              air.havesent = False And air.infs = False And
                              air.returnFlag = False And air.flagStop = False).ToList

            search = (From air In search
                      Where searchApt.Contains(air.arr.icao)).ToList

            ' The arrival airport must also meet the separate arrMinMaxRunway threshold, so the
            ' stricter of the two runway limits decides.
            search = (From air In search
                      Where air.arr.maxRwyLen >= settings.simSettings.arrMinMaxRunway).ToList

            search = (From air In search
                      Where air.isGA = False).ToList

            Dim userISO As String = user_country_iso()
            ' This keeps domestic flights and any flight whose departure or arrival is in the
            ' user's country.
            search = (From a In search
                      Where a.arr.iso = a.dep.iso OrElse a.arr.iso = userISO OrElse a.dep.iso = userISO).ToList

            search = limit_query_with_lists(search)

            Dim acList = New List(Of FltSim.passedAircraft_Information)

            For Each ac In search.ToList

                update_simAircraft_value(ac.acftID, "infs", True)
                update_simAircraft_value(ac.acftID, "fscount", 4)
                ' The in-sim and sent flags are set before conversion so these aircraft are
                ' excluded on later passes.
                update_simAircraft_value(ac.acftID, "havesent", True)

                ' A flight plan is written and the route percentage is passed. The distance stays
                ' at its default of 0.
                Dim sa As FltSim.passedAircraft_Information = create_pass_aircraft(ac, True)

                If sa IsNot Nothing Then
                    If _doAircraftReport Then
                        write_aircraft_report(_aircraftWriter, ac, "flightplan")
                    End If
                    acList.Add(sa)
                End If

            Next

            If acList.Count > 0 Then
                RaiseEvent fs_flightPlanAircraftReady(acList)
            End If
        End If

    End Sub

    Private Sub generate_touch_and_go_aircraft()

        Static tgCode As Integer = 0
        Dim acList = New List(Of FltSim.passedAircraft_Information)

        ' Don't touch and go unless the user is domestic
        ' and there is domestic commercial.
        If settings.limitInSim AndAlso settings.showDomestic = False Then
            Exit Sub
        End If

        ' This uses the same on-ground altitude gate as ground traffic.
        If userAltitude > settings.simSettings.ongroundAltitude Then
            Exit Sub
        End If

        Dim search As List(Of fltinfo.airport_information)
        Dim apt As fltinfo.airport_information

        ' An airport qualifies if it is daylight there either now or in the next minute.
        search = (From a In info.airports
                  Where (a.maxRwyLen >= settings.simSettings.tngMinRunway AndAlso
                         a.radioNavAid = True AndAlso
                         (is_daylight(a.loc, zulu) = True OrElse
                          is_daylight(a.loc, zulu + 1) = True) AndAlso
                         a.tgSet = False AndAlso
                         DistanceBetweenPoints(userLocation, a.loc) >= settings.simSettings.tngMinDistance AndAlso
                         DistanceBetweenPoints(userLocation, a.loc) <= settings.simSettings.tngMaxDistance)
                  Select a).ToList

        If search Is Nothing Then
            Exit Sub
        End If

        Dim tagItem As FltSim.passedAircraft_Information

        For Each apt In search

            ' Touch-and-go items are built only for airports without commercial traffic.
            If airport_has_commercial(apt) = False Then

                ' tgSet is set for every airport visited, whether or not it has commercial
                ' traffic, so the tgSet = False test excludes it until the next reset.
                apt.tgSet = True

                ' The number of items depends on sml_ramp: 1 or 2 gives one, 3 or 4 gives two, and
                ' any other value, including 0, gives three.
                Select Case apt.parking.sml_ramp
                    Case 1, 2
                        tagItem = create_tag_item(apt)

                        If tagItem IsNot Nothing Then
                            ' An item missing a repaint title or a plan name is dropped, so an
                            ' airport can yield fewer items than its ramp size allows.
                            If tagItem.title <> String.Empty AndAlso
                                    tagItem.planName <> String.Empty Then
                                acList.Add(tagItem)
                            End If
                        End If
                    Case 3, 4
                        For ac = 0 To 1
                            tagItem = create_tag_item(apt)

                            If tagItem IsNot Nothing Then
                                If tagItem.title <> String.Empty AndAlso
                                        tagItem.planName <> String.Empty Then
                                    acList.Add(tagItem)
                                End If
                            End If
                        Next
                    Case Else
                        For ac = 0 To 2
                            tagItem = create_tag_item(apt)

                            If tagItem IsNot Nothing Then
                                If tagItem.title <> String.Empty AndAlso
                                        tagItem.planName <> String.Empty Then
                                    acList.Add(tagItem)
                                End If
                            End If
                        Next
                End Select

            Else
                apt.tgSet = True
            End If
        Next

        If acList.Count > 0 Then
            ' The limit lists are applied after generation, and each one only when it is not
            ' Nothing. Every tag item carries eCode GL0 and oCode XXX, so an inclusive eqpList or
            ' airList that lacks those codes removes all touch-and-go items.
            If settings.limitInSim Then
                Select Case settings.limitType
                    Case simLimitType.inclusive
                        If limits.eqpList IsNot Nothing Then
                            acList = (From ac In acList
                                      Where limits.eqpList.Contains(ac.eCode)).ToList
                        End If
                        If limits.airList IsNot Nothing Then

                            acList = (From ac In acList
                                      Where limits.airList.Contains(ac.oCode)).ToList

                        End If
                        If limits.aptList IsNot Nothing Then
                            ' The inclusive airport filter keeps an item if either end is listed,
                            ' while the exclusive filter below drops it if either end is listed.
                            acList = (From ac In acList
                                      Where limits.aptList.Contains(ac.dep) OrElse
                                      limits.aptList.Contains(ac.arr)).ToList
                        End If
                    Case simLimitType.exclusive
                        If limits.not_eqpList IsNot Nothing Then
                            acList = (From ac In acList
                                      Where Not limits.not_eqpList.Contains(ac.eCode)).ToList
                        End If
                        If limits.not_airList IsNot Nothing Then

                            acList = (From ac In acList
                                      Where Not limits.not_airList.Contains(ac.oCode)).ToList

                        End If
                        If limits.not_aptList IsNot Nothing Then
                            acList = (From ac In acList
                                      Where Not limits.not_aptList.Contains(ac.dep) AndAlso
                                      Not limits.not_aptList.Contains(ac.arr)).ToList
                        End If
                End Select
            End If

            ' The count is checked again because the limit filters may have emptied the list.
            If acList.Count > 0 Then
                RaiseEvent fs_touchAndGoAircraftReady(acList)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Create the formal passedAircraft structure (from the simAircraft structure)
    ''' </summary>
    ''' <param name="sa">The aircraft must be passed as byref. If the value of the acft is not ByRef
    ''' then the acft state will be changed during this routine.</param>
    ''' <param name="writePlan">A param that indicates flightplan should be written (for flight plan file type or
    ''' if not writing aircraft are within database for another routine to write the plan)</param>
    ''' <param name="dist"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function create_pass_aircraft(ByRef sa As simAircraft,
                                          Optional writePlan As Boolean = False,
                                          Optional dist As Double = 0) As FltSim.passedAircraft_Information
        ' This builds a new record from the aircraft's current state and always returns it, never
        ' Nothing.
        Dim sa2 As FltSim.passedAircraft_Information = New FltSim.passedAircraft_Information

        sa2.cCode = sa.car.code
        sa2.oCode = sa.oper.code
        sa2.eCode = sa.equip.code
        sa2.tailNumber = sa.tailNumber
        ' IIf evaluates both branches, so the airline lookup runs even when fltNum is -1 and the
        ' callsign ends up empty.
        sa2.callsign = IIf(sa.fltNum = -1, String.Empty,
                           SearchRoutines.AirlineByCode(info.airlines, sa.oper.code).callsign)
        sa2.fltnum = sa.fltNum
        sa2.acftID = sa.acftID
        ' The simulator ID starts at -1 here.
        sa2.fsID = -1
        sa2.title = sa.repaint
        ' If() short-circuits, so write_ai_flight_plan runs only when writePlan is True.
        sa2.planName = If(writePlan = True, write_ai_flight_plan(sa), String.Empty)
        ' The route percentage is carried over only when a plan is written; otherwise it is 0.
        sa2.pct = IIf(writePlan = True, sa.curSimPos.pct, 0)
        sa2.dist = dist
        sa2.density = sa.density
        sa2.isGA = sa.isGA
        sa2.dep = sa.dep.icao
        sa2.dep_iso = sa.dep.iso
        sa2.arr = sa.arr.icao
        sa2.arr_iso = sa.arr.iso
        ' The scheduled times come from the leg at curFlight_idx, so that index must be valid for
        ' times.
        sa2.dTime = sa.times(sa.curFlight_idx).zulu.schedDeparture
        sa2.aTime = sa.times(sa.curFlight_idx).zulu.schedArrival

        Return sa2

    End Function

    Private Function create_tag_item(aptInfo As fltinfo.airport_information) As FltSim.passedAircraft_Information
        ' This static counter persists across calls and starts at 100000. It advances only when an
        ' item is actually built, so each tag item gets a distinct acftID within a run.
        Static tagCode As Integer = 100000

        If aptInfo IsNot Nothing Then
            ' Without a country rule for the airport's ISO code, or without a generated tail
            ' number, the function returns Nothing.
            Dim c = SearchRoutines.CountryByISO(info.country_rules, aptInfo.iso)

            If c IsNot Nothing Then
                Dim tn = generate_tail_number(c, 0)

                If tn <> String.Empty Then
                    Dim tagItem As FltSim.passedAircraft_Information

                    tagItem = New FltSim.passedAircraft_Information

                    ' The fixed carrier, operator and equipment codes are the same ones passed to
                    ' retrieve_repaint below, and the limit filters in
                    ' generate_touch_and_go_aircraft test them.
                    tagItem.cCode = "XXX"
                    tagItem.oCode = "XXX"
                    tagItem.eCode = "GL0"
                    tagItem.tailNumber = tn
                    tagItem.callsign = tn
                    tagItem.fltnum = -1
                    tagItem.acftID = tagCode
                    tagItem.fsID = -1
                    tagItem.title = retrieve_repaint("XXX", "XXX", "GL0")
                    ' The plan is written for the single airport, which is both departure and
                    ' arrival below.
                    tagItem.planName = write_touch_and_go_plan(aptInfo)
                    tagItem.pct = 0.0
                    tagItem.dist = 0
                    tagItem.density = 100
                    tagItem.isGA = True
                    tagItem.dep = aptInfo.icao
                    tagItem.dep_iso = aptInfo.iso
                    tagItem.arr = aptInfo.icao
                    tagItem.arr_iso = aptInfo.iso
                    ' Both scheduled times are set to the current zulu minute, because the item
                    ' departs and returns at the same airport.
                    tagItem.dTime = zulu
                    tagItem.aTime = zulu

                    tagCode += 1

                    Return tagItem

                End If
            End If
        End If

        Return Nothing

    End Function

#End Region

End Class
