Imports DataContainers
Imports DataContainers.fltinfo
Imports DataContainers.FltSim
Imports Xunit
Imports Engine = utlActiveSimulator.utlActiveSimulator

''' <summary>
''' The in-simulator client's engine, driven as the client drives it: GetSingleton(productPath,
''' createGA), then the fs_* members with the simulator's clock, the user's position and the AI
''' states the simulator reports.
''' </summary>
Public Class UtlActiveSimulatorTests
    ' XAAA is the user's airport at 0N 0E; XBBB lies 180 nm east; XTTT 15 nm east has no scheduled
    ' traffic (touch-and-go). Aircraft 1 is parked at XAAA at 12:00Z (first leg out 13:00Z),
    ' aircraft 2 is inbound to XAAA and about 21 nm out at 12:00Z, the add-on's aircraft is parked
    ' at XBBB.
    Private Shared ReadOnly BaseLegs As String() = {
        DataFolder.Leg("AAA", "AAA", 102, "B738", "XBBB", "XA", 900, "XAAA", "XA", 960, 1),
        DataFolder.Leg("AAA", "AAA", 101, "B738", "XAAA", "XA", 780, "XBBB", "XA", 840, 1),
        DataFolder.Leg("AAA", "AAA", 201, "B738", "XBBB", "XA", 600, "XAAA", "XA", 740, 2),
        DataFolder.Leg("AAA", "AAA", 202, "B738", "XAAA", "XA", 800, "XBBB", "XA", 940, 2)}

    ' Aircraft 7 leaves XBBB at 23:50 on the last day, lands at XAAA at 00:50 and leaves again at
    ' 03:20; aircraft 8 has a leg of more than a day across the week's end and cannot be flown.
    Private Shared ReadOnly WeekEndLegs As String() = {
        DataFolder.Leg("AAA", "AAA", 701, "B738", "XBBB", "XA", 10030, "XAAA", "XA", 50, 7),
        DataFolder.Leg("AAA", "AAA", 702, "B738", "XAAA", "XA", 200, "XBBB", "XA", 290, 7),
        DataFolder.Leg("AAA", "AAA", 801, "B738", "XAAA", "XA", 9000, "XBBB", "XA", 1000, 8)}

    Private Shared Function NewEngine(Optional extraLegs As IEnumerable(Of String) = Nothing,
                                      Optional extraAirports As IEnumerable(Of airport_information) = Nothing,
                                      Optional configure As Action(Of UI.settings_information) = Nothing,
                                      Optional createGA As Boolean = False,
                                      Optional extraAirlines As IEnumerable(Of airline_information) = Nothing) As Engine
        Dim data = DataFolder.Prepare()

        Dim info As New default_information
        Dim tng = DataFolder.Airport("XTTT", "XA", 0, 0.25, maxRwyLen:=3000)
        tng.radioNavAid = True
        tng.parking.sml_ramp = 1
        ' XAAA sends small general-aviation aircraft to XBBB, whose clocks run three hours ahead.
        Dim home = DataFolder.Airport("XAAA", "XA", 0, 0)
        home.smlDestinations = "XBBB"
        Dim away = DataFolder.Airport("XBBB", "XA", 0, 3)
        away.isoTZ = "Etc/GMT-3"
        info.airports.AddRange({away, home, tng})
        If extraAirports IsNot Nothing Then info.airports.AddRange(extraAirports)
        ' BBB is an international carrier, the others domestic.
        Dim intl = DataFolder.Airline("BBB", "XB", "B", "1-9", "A-Z")
        intl.isDomestic = False
        info.airlines.AddRange({DataFolder.Airline("AAA", "XA", "N", "1-9", "A-Z"), DataFolder.Airline("XXX", "XA", "X", "A-Z", "A-Z", "A-Z"), intl})
        ' ANR has no tail-number rules.
        Dim noRules = DataFolder.Airline("ANR", "XA")
        noRules.rules.Clear()
        info.airlines.Add(noRules)
        If extraAirlines IsNot Nothing Then info.airlines.AddRange(extraAirlines)
        info.aircraft.AddRange({DataFolder.Aircraft("B738"), DataFolder.Aircraft("GM0")})
        info.country_rules.Add(DataFolder.Country("XA", "X", "A-Z", "A-Z", "A-Z"))
        DataFolder.WriteInformation(data, info)

        DataFolder.WriteSchedule(data, If(extraLegs Is Nothing, BaseLegs, BaseLegs.Concat(extraLegs)))

        Dim addon As New addon_schedule With {.name = "TestAddon"}
        addon.airports.Add(DataFolder.Airport("XCCC", "XA", 3, 3))
        addon.schedule.Add(DataFolder.Leg("AAA", "AAA", 401, "B738", "XBBB", "XA", 300, "XCCC", "XA", 400, 1))
        DataFolder.WriteAddon(data, addon)

        ' Fleet weighs each paint 1, so AAA's three aircraft share a bucket of two entries.
        Dim paints As New repaints_information With {.repaints = New List(Of repaint_fleet) From {
            DataFolder.Fleet("AAA", "AAA", "B738", "Paint One", "Paint Two"), DataFolder.Fleet("BBB", "BBB", "B738", "Paint B"), DataFolder.Fleet("XXX", "XXX", "GL0", "GA Paint"),
            DataFolder.Fleet("XXX", "XXX", "GM0", "GA Single")}}
        DataFolder.WriteRepaints(data, paints)

        TestData.ResetSingleton(GetType(UI.settings_information))
        Dim s As New UI.settings_information With {.doWeatherDelay = False,
            .connectivityAddress = "http://127.0.0.1:9/", .metarAddress = "http://127.0.0.1:9/metars.xml.gz"}
        If configure IsNot Nothing Then configure(s)
        DataFolder.WriteSettings(data, s)
        TestData.ResetSingleton(GetType(UI.settings_information))

        TestData.ResetSingleton(GetType(Engine))
        Dim sim = Engine.GetSingleton(data, createGA)
        sim.userLocation = New AviationMath.Location(0, 0)
        sim.userAltitude = 0
        Return sim
    End Function

    ''' <summary>
    ''' The simulator's clock as the client reports it, once a second from day/hr:min:sec on.
    ''' </summary>
    Private Shared Sub Tick(sim As Engine, day As Integer, hr As Integer, min As Integer, sec As Integer, Optional count As Integer = 1)
        Dim t = ((day * 24 + hr) * 60 + min) * 60 + sec
        For s = t To t + count - 1
            sim.fs_update_simulation_time(s \ 86400 Mod 7, s \ 3600 Mod 24, s \ 60 Mod 60, s Mod 60)
        Next
    End Sub

    <Fact>
    Public Sub LoadBuildsOneAircraftPerIdWithItsLegsInTimeOrder()
        Dim sim = NewEngine()

        Assert.Equal("Test schedule", sim.sched.name)
        Assert.Equal(5, sim.sched.flight.Count)
        Assert.Equal("TestAddon", Assert.Single(sim.addons).name)
        Assert.True(sim.info.airports.Exists(Function(a) a.icao = "XCCC"))

        ' The add-on's aircraft is numbered above the schedule's.
        Assert.Equal({1, 2, 3}, sim.aircraft.Select(Function(a) a.acftID))
        Dim a1 = sim.SimAircraftByID(1)
        Assert.Equal({780, 900}, a1.flights.Select(Function(f) f.dZulu))
        Assert.Equal({775, 895}, a1.times.Select(Function(t) t.zulu.board))
        Assert.Equal({845, 965}, a1.times.Select(Function(t) t.zulu.complete))
        Assert.Equal("AAA", a1.car.code)
        Assert.Equal("B738", a1.equip.code)
        Assert.True(sim.SimAircraftByID(3).singleFlight)
        ' Each tail follows the operator's rules (N, 1-9, A-Z) or the country's (X and three letters).
        For Each a In sim.aircraft
            Assert.Matches("^(N[1-9][A-Z]|X[A-Z]{3})$", a.tailNumber)
            Assert.Contains(a.repaint, {"Paint One", "Paint Two"})
        Next
        Assert.Equal(3, sim.aircraft.Select(Function(a) a.tailNumber).Distinct.Count)

        ' With general aviation, XAAA's small ramp gets an aircraft flying round trips to XBBB
        ' between 07:00 and 20:00 every day, numbered after the schedule's aircraft.
        sim = NewEngine(createGA:=True)
        Dim ga = Assert.Single(sim.aircraft, Function(a) a.isGA)
        Assert.Equal(4, ga.acftID)
        Assert.Equal("GA Single", ga.repaint)
        Assert.Equal(ga.tailNumber, ga.callsign)
        Assert.All(ga.flights, Sub(f) Assert.Equal("XXX|GM0", f.cCode & "|" & f.eCode))
        Assert.All(ga.flights, Sub(f) Assert.InRange(f.dZulu Mod 1440, 420, 1200))
        Assert.All(ga.flights, Sub(f) Assert.InRange(f.aZulu Mod 1440, 420, 1200))
        Assert.Equal(7, ga.flights.Where(Function(f) f.dep = "XAAA").Select(Function(f) f.dZulu \ 1440).Distinct.Count)
        Assert.Equal(ga.flights.Where(Function(f) f.dep = "XAAA").Count, ga.flights.Where(Function(f) f.dep = "XBBB").Count)
        ' The schedule's GA legs, which the board shows, carry local times.
        Assert.All(sim.sched.flight.Where(Function(f) f.acftID = 4), Sub(f) Assert.Equal({If(f.dep = "XBBB", 180, 0), If(f.arr = "XBBB", 180, 0)}, {f.dLocal - f.dZulu, f.aLocal - f.aZulu}))
    End Sub

    <Fact>
    Public Sub StartAndClockInjectGroundTouchAndGoAndEnrouteAircraft()
        Dim sim = NewEngine()
        Dim ground As New List(Of passedAircraft_Information)
        Dim tng As New List(Of passedAircraft_Information)
        Dim enroute As New List(Of passedAircraft_Information)
        AddHandler sim.fs_groundAircraftReady, Sub(l) ground.AddRange(l)
        AddHandler sim.fs_touchAndGoAircraftReady, Sub(l) tng.AddRange(l)
        AddHandler sim.fs_enrouteAircraftReady, Sub(l) enroute.AddRange(l)

        sim.fs_start_simulator(0, 12, 0, 0)

        Dim g = Assert.Single(ground)
        Assert.Equal(1, g.acftID)
        Assert.Equal(sim.SimAircraftByID(1).tailNumber, g.tailNumber)
        Assert.Equal(sim.SimAircraftByID(1).repaint, g.title)
        Assert.Equal("AAAAIR", g.callsign)
        Assert.Equal(101, g.fltnum)
        Assert.Equal({"XAAA", "XBBB"}, {g.dep, g.arr})
        Assert.Equal(780, g.dTime)

        Dim t = Assert.Single(tng)
        Assert.Equal({"XTTT", "XTTT"}, {t.dep, t.arr})
        Assert.Equal("GA Paint", t.title)
        Assert.StartsWith("X", t.tailNumber)
        Assert.True(IO.File.Exists(t.planName))

        ' The user climbs out: no more ground traffic, the aircraft in the air come in.
        sim.userAltitude = 20000
        Tick(sim, 0, 12, 0, 1, 59)
        Assert.Single(ground)
        sim.fs_update_enroute_simulator()

        Dim e = Assert.Single(enroute)
        Assert.Equal(2, e.acftID)
        Assert.InRange(e.dist, 19, 23)
        Assert.InRange(e.pct, 0.8, 0.95)
        Assert.True(IO.File.Exists(e.planName))
        Assert.Contains("<DestinationID>XAAA</DestinationID>", IO.File.ReadAllText(e.planName))

        ' At 05:01 the add-on's aircraft is taxiing out of XBBB for XCCC: it comes in with its
        ' flight plan.
        Dim withPlan As New List(Of passedAircraft_Information)
        AddHandler sim.fs_flightPlanAircraftReady, Sub(l) withPlan.AddRange(l)
        sim.fs_start_simulator(0, 5, 1, 0)
        Tick(sim, 0, 5, 1, 1, 59)
        sim.fs_update_enroute_simulator()
        Dim p = Assert.Single(withPlan)
        Assert.Equal(3, p.acftID)
        Assert.Equal(0, p.pct)
        Assert.Contains("<DepartureID>XBBB</DepartureID>", IO.File.ReadAllText(p.planName))
        Assert.Single(enroute)
    End Sub

    <Fact>
    Public Sub SimulatorStatesMoveAircraftThroughTheirLegs()
        Dim sim = NewEngine()
        Dim planChanges As New List(Of String)
        Dim removed As New List(Of String)
        AddHandler sim.fs_updateAircraftPlan, Sub(tail, dep, arr, plan) planChanges.Add(tail & ":" & dep & "-" & arr)
        AddHandler sim.fs_removeAircraftByTailNumber, Sub(tail) removed.Add(tail)
        sim.fs_start_simulator(0, 12, 0, 0)
        Dim a1 = sim.SimAircraftByID(1)

        sim.fs_link_ai_aircraft(1, New aiAircaft_Information With {.state = "taxi out", .park = "GATE 3, RAMP GA", .runway = "09"})
        Assert.Equal(flight_phase.push_start, a1.status)
        sim.fs_link_ai_aircraft(1, New aiAircaft_Information With {.state = "cruise", .alt = 12000})
        Assert.Equal(flight_phase.before_takeoff, a1.status)
        sim.fs_link_ai_aircraft(1, New aiAircaft_Information With {.state = "taxi in"})
        Assert.Equal(flight_phase.disembark, a1.status)
        Assert.Empty(planChanges)
        sim.fs_link_ai_aircraft(1, New aiAircaft_Information With {.state = "sleep"})
        Assert.Equal({a1.tailNumber & ":XBBB-XAAA"}, planChanges)
        Assert.Equal(1, a1.curFlight_idx)
        Assert.Equal("XBBB", a1.dep.icao)
        ' A second sleep report does not advance it again.
        sim.fs_link_ai_aircraft(1, New aiAircaft_Information With {.state = "sleep"})
        Assert.Single(planChanges)

        ' The add-on's aircraft flies one leg only: after it the simulator is asked to remove it.
        Dim a3 = sim.SimAircraftByID(3)
        sim.fs_link_ai_aircraft(3, New aiAircaft_Information With {.state = "rollout"})
        sim.fs_link_ai_aircraft(3, New aiAircaft_Information With {.state = "shutdown"})
        Assert.Equal({a3.tailNumber}, removed)

        ' Pushing back moves the leg's times; a push past the next boarding moves that leg too.
        Dim a2 = sim.SimAircraftByID(2)
        sim.fs_push_aircraft_back_one_minute("2")
        Assert.Equal(596, a2.times(0).zulu.board)
        sim.fs_push_aircraft_back_time("2", 59)
        Assert.Equal({655, 805}, {a2.times(0).zulu.board, a2.times(0).zulu.complete})
        Assert.Equal(795 + 59, a2.times(1).zulu.board)

        Dim info = sim.fs_need_insim_information(New aiAircaft_Information With {.tailNumber = " " & a2.tailNumber & " "})
        Assert.Equal(2, info.acftID)
        Assert.Null(sim.fs_need_insim_information(New aiAircaft_Information With {.tailNumber = "NONE"}))

        ' Unlinked, then removed from the simulator: gone at the next update.
        sim.fs_unlink_ai_aircraft(1)
        Assert.False(a1.inFS)
        sim.fs_remove_aircraft_from_sim(1)
        Tick(sim, 0, 12, 0, 1)
        Assert.Null(sim.SimAircraftByID(1))
    End Sub

    <Fact>
    Public Sub StatusBoardListsTheUsersAirportUntilClosed()
        Dim sim = NewEngine(extraLegs:=WeekEndLegs.Take(2))
        Dim boards As New List(Of Tuple(Of List(Of simulation.sb_fs_flight), List(Of simulation.sb_fs_flight)))
        AddHandler sim.fs_boardUpdated, Sub(d, a) boards.Add(Tuple.Create(d.ToList, a.ToList))
        sim.fs_start_simulator(0, 12, 0, 0)

        sim.fs_initiate_statusboard()

        Assert.Equal("XAAA", sim.boardAirport.icao)
        Dim board = Assert.Single(boards)
        Dim deps = board.Item1.OrderBy(Function(f) f.sched_time).ToList
        Assert.Equal({101, 202}, deps.Select(Function(f) f.fltNum))
        Assert.Equal("XBBB City", deps(0).display_city)
        Assert.Equal(flight_phase.PARKED, deps(0).utlstatus)
        Assert.Equal(flight_phase.servicing, deps(1).utlstatus)
        Assert.All(deps, Sub(f) Assert.Equal(StatusBoardType.departure, f.sbType))
        Dim arrs = board.Item2.OrderBy(Function(f) f.sched_time).ToList
        Assert.Equal({201, 102}, arrs.Select(Function(f) f.fltNum))
        Assert.Equal(flight_phase.PARKED, arrs(0).utlstatus)
        Assert.Equal(flight_phase.active, arrs(1).utlstatus)

        Tick(sim, 0, 12, 0, 1, 3)
        Assert.Equal(4, boards.Count)
        sim.fs_close_statusboard()
        Tick(sim, 0, 12, 0, 4, 3)
        Assert.Equal(4, boards.Count)

        ' At 23:30 on the last day the board runs on past the week's end: aircraft 7 lands at
        ' 00:50 and leaves again at 03:20.
        sim.fs_start_simulator(6, 23, 30, 0)
        sim.fs_initiate_statusboard()
        Assert.Equal({702}, boards.Last.Item1.Select(Function(f) f.fltNum))
        Assert.Equal({701}, boards.Last.Item2.Select(Function(f) f.fltNum))
    End Sub

    <Fact>
    Public Sub DensityChangeAndResetBringAircraftBack()
        Dim sim = NewEngine()
        Dim ground As New List(Of Integer)
        Dim tng As New List(Of String)
        AddHandler sim.fs_groundAircraftReady, Sub(l) ground.AddRange(l.Select(Function(a) a.acftID))
        AddHandler sim.fs_touchAndGoAircraftReady, Sub(l) tng.AddRange(l.Select(Function(a) a.dep))
        sim.fs_start_simulator(0, 12, 0, 0)
        Assert.Equal({1}, ground)

        Tick(sim, 0, 12, 0, 1)
        Assert.Equal({1}, ground)

        ' The client took the aircraft out when the density went down; raised again it returns at
        ' once, without waiting for the next minute.
        sim.fs_unlink_ai_aircraft(1)
        Tick(sim, 0, 12, 0, 2)
        Assert.Equal(1, ground.Where(Function(i) i = 1).Count)
        sim.fs_update_after_density_change()
        ' Aircraft 2, by now in the air for XAAA, comes in at the gate there for its next leg.
        Assert.Equal({1, 1, 2}, ground)
        Assert.Equal({"XAAA", "XBBB"}, {sim.SimAircraftByID(2).dep.icao, sim.SimAircraftByID(2).arr.icao})

        sim.fs_remove_aircraft_from_sim(1)
        Tick(sim, 0, 12, 0, 3)
        Assert.Null(sim.SimAircraftByID(1))
        sim.fs_reset_simulator(0, 12, 1, 0)
        Assert.NotNull(sim.SimAircraftByID(1))
        Assert.Equal(3, ground.Where(Function(i) i = 1).Count)
        Assert.Equal({"XTTT", "XTTT"}, tng)
    End Sub

    <Fact>
    Public Sub LegsAcrossTheEndOfTheWeekWrapAndTooLongLegsDropOnlyTheirAircraft()
        Dim sim = NewEngine(extraLegs:=WeekEndLegs)
        Assert.Null(sim.SimAircraftByID(8))
        Dim a7 = sim.SimAircraftByID(7)
        Assert.Equal({10035, 45}, {a7.times(1).zulu.takeoff, a7.times(1).zulu.land})

        Dim enroute As New List(Of passedAircraft_Information)
        AddHandler sim.fs_enrouteAircraftReady, Sub(l) enroute.AddRange(l)
        sim.userAltitude = 20000
        sim.fs_start_simulator(0, 0, 30, 0)
        Tick(sim, 0, 0, 30, 1, 59)
        Assert.Equal(1, a7.curFlight_idx)
        Assert.Equal(flight_phase.FLYING, a7.status)
        sim.fs_update_enroute_simulator()
        Dim e = Assert.Single(enroute)
        Assert.Equal(7, e.acftID)
        Assert.InRange(e.dist, 28, 32)
    End Sub

    <Fact>
    Public Sub AnAirlineWithoutTailNumbersIsLeftOutWhileTheOthersLoad()
        ' ANR also operates aircraft 11 for AAA, and BBB's aircraft 12 comes next in operator order.
        ' YYY and ZZZ share the one tail "Q", so ZZZ, the last operator, finds it taken. The add-on's
        ' aircraft becomes 15.
        Dim sim = NewEngine(extraLegs:={
            DataFolder.Leg("ANR", "ANR", 901, "B738", "XAAA", "XA", 500, "XBBB", "XA", 560, 9),
            DataFolder.Leg("AAA", "ANR", 902, "B738", "XAAA", "XA", 500, "XBBB", "XA", 560, 11),
            DataFolder.Leg("BBB", "BBB", 903, "B738", "XAAA", "XA", 500, "XBBB", "XA", 560, 12),
            DataFolder.Leg("YYY", "YYY", 904, "B738", "XAAA", "XA", 500, "XBBB", "XA", 560, 13),
            DataFolder.Leg("ZZZ", "ZZZ", 905, "B738", "XAAA", "XA", 500, "XBBB", "XA", 560, 14)},
            extraAirlines:={DataFolder.Airline("YYY", "XA", "Q"), DataFolder.Airline("ZZZ", "XA", "Q")})
        Assert.DoesNotContain(sim.sched.flight, Function(f) f.oCode = "ANR")
        Assert.Equal({1, 2, 12, 15}, sim.aircraft.Select(Function(a) a.acftID))
        ' Each aircraft gets a tail from its operator's rules and one from its country's rules.
        Assert.Contains(sim.tails, Function(t) t.acftID = 12 AndAlso t.tailNumber.StartsWith("B"))
        Assert.Contains(sim.tails, Function(t) t.acftID = 1 AndAlso t.tailNumber.StartsWith("X"))
    End Sub

    <Fact>
    Public Sub DistanceRunwayAndDaylightLimitsDecideWhichAircraftComeIn()
        Dim shortRwy = DataFolder.Airport("XSHT", "XA", 0, -0.25, maxRwyLen:=2000)
        Dim far = DataFolder.Airport("XFAR", "XA", 0, 0.6)
        For Each apt In {shortRwy, far}
            apt.radioNavAid = True
            apt.parking.sml_ramp = 1
        Next
        ' Aircraft 5 is parked 30 nm north, inside the simulated world; aircraft 3 at XBBB is not.
        Dim near = DataFolder.Airport("XNEA", "XA", 0.5, 0)
        Dim legs = {DataFolder.Leg("AAA", "AAA", 501, "B738", "XNEA", "XA", 800, "XBBB", "XA", 900, 5),
                    DataFolder.Leg("AAA", "AAA", 502, "B738", "XBBB", "XA", 1000, "XNEA", "XA", 1100, 5)}
        Dim sim = NewEngine(legs, {shortRwy, far, near})
        Dim ground As New List(Of Integer)
        Dim tng As New List(Of String)
        AddHandler sim.fs_groundAircraftReady, Sub(l) ground.AddRange(l.Select(Function(a) a.acftID))
        AddHandler sim.fs_touchAndGoAircraftReady, Sub(l) tng.AddRange(l.Select(Function(a) a.dep))
        sim.fs_start_simulator(0, 12, 0, 0)
        Assert.Equal({1, 5}, ground.OrderBy(Function(i) i))
        Assert.Equal({"XTTT"}, tng)

        ' At midnight it is dark at the touch-and-go airports.
        sim = NewEngine()
        tng.Clear()
        AddHandler sim.fs_touchAndGoAircraftReady, Sub(l) tng.AddRange(l.Select(Function(a) a.dep))
        sim.fs_start_simulator(0, 0, 0, 0)
        Assert.Empty(tng)

        ' Aircraft 2, 21 nm out, stays out when the simulator already shows traffic that far.
        sim = NewEngine(configure:=Sub(s) s.simSettings.enrouteInSimDistance = 25)
        Dim enroute As New List(Of passedAircraft_Information)
        AddHandler sim.fs_enrouteAircraftReady, Sub(l) enroute.AddRange(l)
        sim.userAltitude = 20000
        sim.fs_start_simulator(0, 12, 0, 0)
        Tick(sim, 0, 12, 0, 1, 59)
        sim.fs_update_enroute_simulator()
        Assert.Empty(enroute)

        ' Aircraft 1 (AAA, domestic) and 6 (BBB, international) wait at XAAA: "All" mode without
        ' the international carriers keeps AAA, "Except" mode without the domestic ones keeps BBB,
        ' on the ground and on the board.
        For Each mode In {simLimitType.All, simLimitType.Except}
            Dim domestic = mode = simLimitType.All
            Dim limit = Sub(s As UI.settings_information)
                            s.limitType = mode
                            s.showDomestic = domestic
                            s.showInternational = Not domestic
                        End Sub
            sim = NewEngine({DataFolder.Leg("BBB", "BBB", 601, "B738", "XAAA", "XA", 790, "XBBB", "XA", 850, 6)}, configure:=limit)
            ground.Clear()
            AddHandler sim.fs_groundAircraftReady, Sub(l) ground.AddRange(l.Select(Function(a) a.acftID))
            sim.fs_start_simulator(0, 12, 0, 0)
            Assert.Equal({If(domestic, 1, 6)}, ground)
            sim.fs_initiate_statusboard()
            Assert.Equal(If(domestic, {101, 202}, {601}), sim.sbDepFlights.Select(Function(f) f.fltNum).OrderBy(Function(n) n))
        Next
    End Sub
End Class
