Imports DataContainers
Imports DataContainers.fltinfo
Imports Xunit
Imports utlSimulator

''' <summary>
''' The jobs of UTLive's engine, through GetSingleton and the members UTLive calls, on the data
''' folder that DataFolder writes (every leg on day 1; 10:20 is minute 2060 of the week).
''' </summary>
Public Class utlSimulatorTests
    Implements IDisposable

    Private ReadOnly appData As String = TestData.NewFolder()
    Private engine As utlSimulator.utlSimulator

    ''' <summary>
    ''' Points ApplicationData at the test's folder, writes the data there (extra lets a test add
    ''' files first) and builds a fresh engine on it.
    ''' </summary>
    Private Function Load(Optional settings As UI.settings_information = Nothing, Optional extra As Action(Of String) = Nothing) As utlSimulator.utlSimulator
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", appData)
        Dim folder = DataFolder.Write(appData, settings)
        If extra IsNot Nothing Then extra(folder)
        engine = DataFolder.LoadEngine(folder)
        Return engine
    End Function

    Private Function LoadWithAddon(name As String, ParamArray legs As String()) As utlSimulator.utlSimulator
        Return Load(extra:=Sub(folder) DataFolder.WriteAddon(folder, New addon_schedule With {.name = name, .schedule = legs.ToList}))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        DataFolder.Release(engine)
    End Sub

    Private Shared Function Nums(list As IEnumerable(Of simFlight)) As List(Of Integer)
        Return list.Select(Function(f) f.fltNum).OrderBy(Function(n) n).ToList
    End Function

    <Fact>
    Public Sub LoadFillsInformationScheduleAddonsRepaintsAndTails()
        Dim sim = Load()
        Assert.Equal({"KAAA", "KBBB", "KCCC"}, sim.info.airports.Select(Function(a) a.icao))
        Assert.Equal({"AAL", "BBB", "XXX"}, sim.info.airlines.Select(Function(a) a.code))
        Assert.Equal(DataFolder.AddonName, sim.addons.Single.name)
        ' six schedule legs, the add-on's leg (its aircraft 1 offset past the schedule's last, 3) and the six GA placeholders
        Assert.Equal(13, sim.sched.flight.Count)
        Dim bbb = sim.sched.flight.Single(Function(f) f.cCode = "BBB")
        Assert.Equal(5, bbb.acftID)
        Assert.Equal(6, sim.sched.flight.Where(Function(f) f.cCode = "XXX").Count)
        Assert.True(sim.settings.addons.Single(Function(a) a.name = DataFolder.AddonName).IsSelected)
        Assert.Equal(3, sim.repaintsInfo.repaints.Count)
        Assert.Equal("Test AAL B738", sim.repaintsInfo.repaints.First.repaintBucket.Single)
        ' every aircraft has a tail number by its operator's or its country's rules (N, 1-9, digits, two letters)
        For Each id In {1, 2, 3, 5}
            Assert.Matches("^N[1-9][0-9]+[A-Z][A-Z]$", sim.tails.First(Function(t) t.acftID = id).tailNumber)
        Next
    End Sub

    <Fact>
    Public Sub LocalScheduleTimesGetZuluFromTheAirportsZoneAndTheFileIsRewritten()
        ' a new schedule is corrected again over the backup the first one left
        For Each run In {1, 2}
            Dim sim = Load(extra:=Sub(folder)
                                      Dim info As New default_information
                                      info.airports.AddRange({DataFolder.Airport("KAAA", "USA", 40.0, -74.0), DataFolder.Airport("KBBB", "USA", 40.5, -73.0)})
                                      For Each a In info.airports
                                          a.isoTZ = "America/New_York"
                                      Next
                                      ' a zone the time zone database does not know leaves its leg's times as they are
                                      Dim unknown = DataFolder.Airport("KCCC", "USA", 40.05, -74.05)
                                      unknown.isoTZ = "America/Nowhere"
                                      info.airports.Add(unknown)
                                      DataFolder.WriteSchedule(folder, DataFolder.ScheduleLines.Append(DataFolder.Leg("AAL", "AAL", 400, "B738", "KCCC", "USA", 2300, "KAAA", "USA", 2360, 4)))
                                      info.airlines.AddRange({DataFolder.Airline("AAL", "USA"), DataFolder.Airline("XXX", "USA")})
                                      info.aircraft.Add(DataFolder.Aircraft("B738"))
                                      info.country_rules.Add(DataFolder.Country("USA", "N", "1-9", "0-9", "0-9", "A-Z", "A-Z"))
                                      DataFolder.WriteInformation(folder, info)
                                  End Sub)
            ' the zone's offset today (the engine takes today's), e.g. 10:00 EST is 15:00Z
            Dim offset = CInt(TimeZoneInfo.FindSystemTimeZoneById("America/New_York").GetUtcOffset(Date.UtcNow.Date.AddHours(10)).TotalMinutes)
            Dim aal100 = sim.sched.flight.Single(Function(f) f.fltnum = 100)
            Assert.Equal(2040, aal100.dLocal)
            Assert.Equal(2040 - offset, aal100.dZulu)
            Assert.Equal(2300, sim.sched.flight.Single(Function(f) f.fltnum = 400).dZulu)
            ' the corrected schedule replaces the file, still encrypted; the old one is kept as .bak
            Dim schedules = IO.Path.Combine(sim.productPath, "Schedules")
            Assert.True(IO.File.Exists(IO.Path.Combine(schedules, "utl_airlines.bak")))
            Assert.False(IO.File.Exists(IO.Path.Combine(schedules, "utl_airlines.txt")))
            Using r = New UI.FileProtection().DecryptFromFile(IO.Path.Combine(schedules, "utl_airlines.utl"))
                Assert.Equal(";Test schedule|1.0", r.ReadLine)
                Assert.Equal("AAL|AAL|100|B738|KAAA|USA|2040|" & (2040 - offset) & "|KBBB|USA|2100|" & (2100 - offset) & "|1", r.ReadLine)
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Waits (up to 15 s) until the condition holds.
    ''' </summary>
    Private Shared Function WaitFor(condition As Func(Of Boolean)) As Boolean
        Dim sw = Stopwatch.StartNew()
        Do Until sw.ElapsedMilliseconds > 15000
            ' the lists may change under the test while the clock runs: a failed look is retried
            Try
                If condition() Then Return True
            Catch ex As InvalidOperationException
            End Try
            Threading.Thread.Sleep(5)
        Loop
        Return False
    End Function

    ''' <summary>
    ''' Starts the simulation with the engine's clock running fast: a simulated second every 5 ms.
    ''' </summary>
    Private Sub StartAt(day As Integer, hour As Integer, minute As Integer)
        engine.simClock.rateInterval = 5
        engine.fv_start_simulation(day, hour, minute)
    End Sub

    ' The clock ticks on a timer thread: the test pauses it and lets a running tick end before it
    ' changes the simulation itself.
    Private Sub Pause()
        engine.fv_pause_simClock()
        Threading.Thread.Sleep(50)
    End Sub

    <Fact>
    Public Sub ClockTurnsLegsNearItsTimeIntoFlightsAndPausesMovesAndResets()
        Dim sim = Load()
        Dim seconds, intervals As Integer
        AddHandler sim.clock_secondElapsed, Sub() Threading.Interlocked.Increment(seconds)
        AddHandler sim.fv_intervalElapsed, Sub() Threading.Interlocked.Increment(intervals)
        StartAt(1, 10, 20)
        Assert.True(sim.isRunning)
        Assert.Equal(2060, sim.zulu)
        ' legs departing 08:20 to 12:20 become flights
        Assert.Equal({100, 101, 201, 300, 500}, Nums(sim.flights))
        Assert.True(WaitFor(Function() seconds > 30 AndAlso sim.drawFlights.Count = 2), "wait 1")
        Pause()
        Assert.True(intervals >= seconds - 1)
        ' the two flights in the air are drawn
        Assert.Equal({"AAL 100", "BBB 500"}, sim.drawFlights.Select(Function(d) d.callsign).OrderBy(Function(c) c))
        Dim aal100 = sim.flights.Single(Function(f) f.fltNum = 100)
        Assert.Equal(flight_phase.in_flight, aal100.status)
        ' AAL 100 flies the 55 nm to KBBB in its 50 minutes in the air: 15 to 15.5 minutes out, 16.5 to 17 nm
        Assert.InRange(AviationMath.AviationMath.DistanceBetweenPoints(aal100.dep.loc, aal100.curSimPos.loc), 16, 18)
        Assert.Equal(flight_phase.taxi_out, sim.flights.Single(Function(f) f.fltNum = 300).status)
        Dim paused = seconds
        Threading.Thread.Sleep(100)
        Assert.Equal(paused, seconds)
        sim.fv_unpause_simClock()
        Assert.True(WaitFor(Function() seconds > paused), "wait 2")
        Pause()

        ' moved on to 11:40, the minute's load adds the leg now near (AAL 301 at 12:20) once
        sim.fv_adjust_simClock(1, 11, 40)
        Assert.True(WaitFor(Function() sim.flights.Any(Function(f) f.fltNum = 301)), "wait 3")
        Threading.Thread.Sleep(200)
        Pause()
        Assert.Equal(1, sim.flights.Where(Function(f) f.fltNum = 301).Count)
        Assert.Equal(1, sim.flights.Where(Function(f) f.fltNum = 101).Count)

        ' reset clears the flights and loads again from the clock's time (AAL 100, landed at
        ' 11:00, may already be completed by the first tick after the reset)
        sim.fv_reset_simulation()
        Pause()
        Assert.Equal({101, 201, 300, 301, 500}, Nums(sim.flights).Where(Function(n) n <> 100))
    End Sub

    ''' <summary>
    ''' A small HTTP server on this machine: it answers every request with body (200).
    ''' </summary>
    Private Shared Function Serve(body As Byte()) As Net.HttpListener
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Dim server As New Net.HttpListener
        server.Prefixes.Add("http://127.0.0.1:" & port & "/")
        server.Start()
        Dim loopThread As New Threading.Thread(
            Sub()
                While server.IsListening
                    Try
                        Dim ctx = server.GetContext()
                        ctx.Response.OutputStream.Write(body, 0, body.Length)
                        ctx.Response.Close()
                    Catch ex As Exception
                    End Try
                End While
            End Sub) With {.IsBackground = True}
        loopThread.Start()
        Return server
    End Function

    <Fact>
    Public Sub WeatherFromTheFeedDelaysAFlightFromAnIfrAirport()
        Dim feed As New Weather.response With {.data = New Weather.data With {.METAR = {
            New Weather.METAR With {.station_id = "KAAA", .flight_category = "LIFR", .latitude = 40, .longitude = -74},
            New Weather.METAR With {.station_id = "KBBB", .flight_category = "VFR", .latitude = 40.5, .longitude = -73}}}}
        Dim gz As New IO.MemoryStream
        Using zip As New IO.Compression.GZipStream(gz, IO.Compression.CompressionMode.Compress)
            Call New Xml.Serialization.XmlSerializer(GetType(Weather.response)).Serialize(zip, feed)
        End Using
        Dim server = Serve(gz.ToArray)
        Try
            Dim address = server.Prefixes.Single
            Dim sim = Load(New UI.settings_information With {.doWeatherDelay = True, .connectivityAddress = address, .metarAddress = address & "metars.xml.gz"})
            Assert.Equal({"LIFR", "VFR", "VFR"}, sim.info.airports.Select(Function(a) a.fltCategory))
            StartAt(1, 10, 20)
            Pause()
            ' AAL 300 leaves KAAA: held 5 to 9 minutes past 10:18, so still at the gate at 10:20
            ' (without weather it taxis then)
            Dim aal300 = sim.flights.Single(Function(f) f.fltNum = 300)
            Assert.InRange(aal300.times.zulu.depart - aal300.times.zulu.schedDeparture, 5, 9)
            Assert.True(aal300.isParked)
            ' BBB 500 flies from VFR KBBB into KAAA and is delayed as well
            Assert.True(sim.flights.Single(Function(f) f.fltNum = 500).times.zulu.depart > 2030)
        Finally
            server.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub NewReferenceDataIsMergedBackedUpAndSaved()
        Dim sim = Load(extra:=Sub(folder)
                                  Dim update As New default_information
                                  Dim renamed = DataFolder.Airport("KAAA", "USA", 40.0, -74.0)
                                  renamed.name = "Alpha International"
                                  update.airports.AddRange({renamed, DataFolder.Airport("KDDD", "USA", 41.0, -72.0)})
                                  DataFolder.Save(IO.Path.Combine(folder, "Data", "information_NEW.xml"), update)
                              End Sub)
        Assert.Equal({"KAAA", "KBBB", "KCCC", "KDDD"}, sim.info.airports.Select(Function(a) a.icao))
        Assert.Equal("Alpha International", sim.info.airports.First.name)
        Dim data = IO.Path.Combine(sim.productPath, "Data")
        Assert.False(IO.File.Exists(IO.Path.Combine(data, "information_NEW.xml")))
        Assert.True(IO.File.Exists(IO.Path.Combine(data, "information.utb")))
        Using r As New IO.StreamReader(IO.Path.Combine(data, "information.xml"))
            Dim saved = CType(New Xml.Serialization.XmlSerializer(GetType(default_information)).Deserialize(r), default_information)
            Assert.Equal(4, saved.airports.Count)
            ' saved before the add-on's airline joins
            Assert.Equal(2, saved.airlines.Count)
        End Using
    End Sub

    <Fact>
    Public Sub AddonScheduleIsPutBackAndTakenOutAndTheRunningSimulationRestarts()
        ' the settings have the add-on switched off
        Dim off As New UI.settings_information With {.doWeatherDelay = False}
        off.addons.Add(New addon_schedule_information With {.name = DataFolder.AddonName})
        Dim sim = Load(off)
        ' its aircraft keeps an id of its own: the GA placeholders start above it
        Dim bbbID = sim.addons.Single.flight.Single.acftID
        Assert.DoesNotContain(sim.sched.flight, Function(f) f.acftID = bbbID)
        StartAt(1, 10, 20)
        Pause()
        Assert.Equal({100, 101, 201, 300}, Nums(sim.flights))
        ' UTLive's list box records the choice in the shared settings and calls the engine
        sim.settings.addons.Single.IsSelected = True
        sim.activate_addon_schedule(DataFolder.AddonName)
        Pause()
        Assert.Single(sim.sched.flight, Function(f) f.cCode = "BBB")
        Assert.Equal({100, 101, 201, 300, 500}, Nums(sim.flights))
        Assert.Matches("^N[1-9][0-9]+[A-Z][A-Z]$", sim.flights.Single(Function(f) f.fltNum = 500).tailNumber)
        sim.settings.addons.Single.IsSelected = False
        sim.remove_addon_schedule(DataFolder.AddonName, True)
        Pause()
        Assert.DoesNotContain(sim.sched.flight, Function(f) f.cCode = "BBB")
        Assert.Equal({100, 101, 201, 300}, Nums(sim.flights))
    End Sub

    <Fact>
    Public Sub TwentyFourHourTimesChangeTheFlightsTimeFormat()
        Dim sim = Load()
        StartAt(1, 10, 20)
        Pause()
        Dim aal100 = sim.flights.Single(Function(f) f.fltNum = 100)
        Assert.Equal("10:00a", aal100.schedDepTime)
        ' UTLive changes the setting and passes it on
        sim.settings.use24Hour = True
        sim.setUse24(True)
        Assert.Equal("10:00", aal100.schedDepTime)
        Assert.Equal("11:00", aal100.schedArrTime)
        ' flights made after a reset take it too
        sim.fv_reset_simulation()
        Pause()
        Assert.Equal("10:00", sim.flights.Single(Function(f) f.fltNum = 100).schedDepTime)
    End Sub

    <Fact>
    Public Sub SimulatorGetsGroundTouchAndGoFlightPlanEnRouteAircraftAndItsBoard()
        Dim sim = LoadWithAddon("Parked", DataFolder.Leg("AAL", "AAL", 400, "B738", "KBBB", "USA", 1740, "KAAA", "USA", 1800, 1),
                                DataFolder.Leg("AAL", "AAL", 401, "B738", "KAAA", "USA", 2340, "KBBB", "USA", 2400, 1))
        Dim ground As New List(Of FltSim.onGround_Information)
        Dim tng, plans, enroute As New List(Of FltSim.enroute_Information)
        Dim dep, arr As List(Of simulation.sb_fs_flight)
        AddHandler sim.fs_groundAircraftReady, Sub(g) ground.AddRange(g)
        AddHandler sim.fs_touchAndGoAircraftReady, Sub(g) tng.AddRange(g)
        AddHandler sim.fs_flightPlanAircraftReady, Sub(g) plans.AddRange(g)
        AddHandler sim.fs_enrouteAircraftReady, Sub(g) enroute.AddRange(g)
        AddHandler sim.fs_boardUpdated, Sub(d, a)
                                            dep = d.ToList
                                            arr = a.ToList
                                        End Sub
        ' the user is on the ground at KAAA
        sim.userLocation = New AviationMath.Location(40.0, -74.0)
        sim.userAltitude = 0
        sim.fs_start_simulator(1, 10, 20, 0)
        sim.fs_adjust_simClock(1, 10, 21, 0)
        sim.fs_update_enroute_simulator()

        ' aircraft 2 (AAL 201 out at 11:00) is a flight already; the add-on's aircraft stands at KAAA
        ' between AAL 400 (in at 06:00) and AAL 401 (out at 13:00)
        Dim parked = Assert.Single(ground)
        Assert.Equal(401, parked.fltnum)
        Assert.Equal("KAAA", parked.icao)
        Assert.Equal("KBBB", parked.arr)
        Assert.Equal("Test AAL B738", parked.title)
        ' KCCC, 3.7 nm away, has no airline traffic: a GA aircraft flies circuits there, sent once
        Dim circuits = Assert.Single(tng)
        Assert.Equal("KCCC", circuits.icao)
        Assert.Equal("Test XXX GL0", circuits.title)
        ' AAL 300 taxis out for KBBB; AAL 100 and BBB 500 are in the air within 50 nm
        Assert.Equal(300, plans.First.fltnum)
        Assert.Equal({100, 500}, enroute.Select(Function(e) e.fltnum).Distinct.OrderBy(Function(n) n))
        For Each plan In tng.Concat(plans).Concat(enroute)
            Assert.True(IO.File.Exists(plan.planName), plan.planName)
        Next

        sim.fs_initiate_statusboard()
        Assert.Equal({100, 201, 300}, dep.Select(Function(f) f.fltNum).OrderBy(Function(n) n))
        Assert.Equal(500, Assert.Single(arr).fltNum)
        ' with only KBBB allowed, the arrivals board keeps the flight that comes from KBBB
        sim.settings.limitInSim = True
        sim.settings.limitType = simLimitType.MakingSimHarder
        sim.limits.aptList = New List(Of String) From {"KBBB"}
        sim.fs_initiate_statusboard()
        Assert.Equal(500, Assert.Single(arr).fltNum)

        ' the simulator reports aircraft 1 on the airports of one of its legs (AAL 100, AAL 101): that
        ' leg is linked, not the first one with its tail
        Dim leg = sim.flights.Last(Function(f) f.fltNum = 100 OrElse f.fltNum = 101)
        sim.fs_link_ai_aircraft(leg.tailNumber, New FltSim.aiAircaft_Information With {.dep = leg.dep.icao, .arr = leg.arr.icao})
        Assert.True(leg.inFS)
    End Sub

    <Fact>
    Public Sub BrokenAddonIsSkippedAndALegThatArrivesBeforeItLeavesIsCancelled()
        Dim sim = Load(extra:=Sub(folder)
                                  IO.File.WriteAllText(IO.Path.Combine(folder, "Schedules", "broken.xml"), "<addon_schedule><name>")
                                  Dim bad As New addon_schedule With {.name = "Bad leg"}
                                  bad.schedule.Add(DataFolder.Leg("AAL", "AAL", 900, "B738", "KAAA", "USA", 2070, "KBBB", "USA", 2070, 1))
                                  ' 55 nm at 450 kt take 7.3 minutes: AAL 600 (in the air 10:12 to 10:20) is at KBBB
                                  ' when it is first placed, AAL 601 (10:13 to 10:21) gets there on its way
                                  bad.schedule.Add(DataFolder.Leg("AAL", "AAL", 600, "B738", "KAAA", "USA", 2047, "KBBB", "USA", 2065, 2))
                                  bad.schedule.Add(DataFolder.Leg("AAL", "AAL", 601, "B738", "KAAA", "USA", 2048, "KBBB", "USA", 2066, 3))
                                  DataFolder.WriteAddon(folder, bad)
                              End Sub)
        Assert.Equal({"Bad leg", DataFolder.AddonName}, sim.addons.Select(Function(a) a.name).OrderBy(Function(n) n))
        Assert.Contains(sim.sched.flight, Function(f) f.fltnum = 900)
        ' both add-ons number their aircraft from 1: each keeps an id of its own
        Assert.NotEqual(sim.sched.flight.Single(Function(f) f.fltnum = 900).acftID, sim.sched.flight.Single(Function(f) f.fltnum = 500).acftID)
        Dim seconds As Integer
        AddHandler sim.clock_secondElapsed, Sub() Threading.Interlocked.Increment(seconds)
        StartAt(1, 10, 20)
        Assert.True(WaitFor(Function() seconds > 90), "wait 6")
        Pause()
        ' both wait at KBBB until their landing minute (AAL 600 taxis in since 10:21)
        Assert.Equal({100, 101, 201, 300, 500, 600, 601}, Nums(sim.flights))
        Dim aal601 = sim.flights.Single(Function(f) f.fltNum = 601)
        Assert.Equal(flight_phase.in_flight, aal601.status)
        Assert.Equal(0, AviationMath.AviationMath.DistanceBetweenPoints(aal601.arr.loc, aal601.curSimPos.loc), 3)
    End Sub

    <Fact>
    Public Sub LegsAcrossTheEndOfTheWeekAreLoadedOnce()
        Dim sim = LoadWithAddon("Late", DataFolder.Leg("AAL", "AAL", 800, "B738", "KAAA", "USA", 10030, "KBBB", "USA", 50, 1),
                                DataFolder.Leg("AAL", "AAL", 801, "B738", "KBBB", "USA", 60, "KAAA", "USA", 120, 1))
        ' Monday 00:20: the load window runs from Sunday 22:20 to Monday 02:20; AAL 800 is in the air
        sim.fs_start_simulator(0, 0, 20, 0)
        Assert.Equal({800, 801}, Nums(sim.flights))
        ' Sunday's leg is done at 00:55 and leaves the list; while it stays in the window it is not loaded again
        sim.fs_adjust_simClock(0, 0, 56, 0)
        sim.fs_adjust_simClock(0, 0, 57, 0)
        Assert.Equal({801}, Nums(sim.flights))
    End Sub

    <Fact>
    Public Sub StatusBoardListsTheAirportsDeparturesThenArrivalsEveryMinute()
        Dim sim = Load()
        Dim updates As Integer
        AddHandler sim.sb_boardUpdated, Sub() Threading.Interlocked.Increment(updates)
        StartAt(1, 10, 20)
        Pause()
        sim.boardType = StatusBoardType.departure
        sim.boardAirport = sim.info.airports.First(Function(a) a.icao = "KAAA")
        ' from KAAA: AAL 100 left at 10:00 (in the air, shown for 30 minutes), AAL 300 taxis, AAL 201 is at the gate
        Assert.Equal({100, 201, 300}, sim.sbFlights.Select(Function(f) f.fltNum).OrderBy(Function(n) n))
        Assert.Equal(New flight_phase() {flight_phase.in_flight, flight_phase.on_ground, flight_phase.taxi_out}, sim.sbFlights.OrderBy(Function(f) f.fltNum).Select(Function(f) f.status).ToArray)
        Assert.Equal("KBBB City", sim.sbFlights.First.display_city)

        sim.boardType = StatusBoardType.arrival
        ' to KAAA: BBB 500 in the air, AAL 101 still at KBBB
        Assert.Equal({101, 500}, sim.sbFlights.Select(Function(f) f.fltNum).OrderBy(Function(n) n))

        ' the board is raised again each simulated minute
        Dim before = updates
        sim.simClock.seconds = 50
        sim.fv_unpause_simClock()
        Assert.True(WaitFor(Function() sim.zMin = 21), "wait 4")
        Assert.True(WaitFor(Function() updates > before), "wait 5")

        ' BBB 500 is at the gate from 10:50 to 10:55 and stays on KAAA's arrivals board
        sim.fv_adjust_simClock(1, 10, 52)
        Assert.True(WaitFor(Function() sim.sbFlights.Any(Function(f) f.fltNum = 500 AndAlso f.status = flight_phase.deplaning)), "wait 6")
    End Sub
End Class
