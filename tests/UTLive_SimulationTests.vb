Imports DataContainers
Imports DataContainers.fltinfo
Imports DataContainers.simulation
Imports Xunit

''' <summary>
''' UTLive's status board (SB_ViewModel) on the engine that DataFolder's data folder loads (every
''' leg on day 1; 10:20 is minute 2060 of the week). The board's search runs on a DispatcherTimer
''' (WindowsBase), pumped here; the rebuild that sb_boardUpdated queues on the WPF dispatcher is
''' called as that queued call makes it (finalizeStatusBoardList), since WPF does not run here.
''' </summary>
Public Class UTLive_SimulationTests
    Implements IDisposable

    Private ReadOnly appData As String = TestData.NewFolder()
    Private engine As utlSimulator.utlSimulator

    Private Function Load() As UTLive.SB_ViewModel
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", appData)
        Dim folder = DataFolder.Write(appData)
        engine = DataFolder.LoadEngine(folder)
        Return New UTLive.SB_ViewModel(folder, New UI.language_settings)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        DataFolder.Release(engine)
    End Sub

    ''' <summary>
    ''' Runs this thread's dispatcher (the search timer's) until done or the timeout.
    ''' </summary>
    Private Shared Sub Pump(done As Func(Of Boolean), Optional timeoutMs As Integer = 3000)
        Dim frame As New Windows.Threading.DispatcherFrame()
        Dim watch = Diagnostics.Stopwatch.StartNew()
        Dim poll As New Windows.Threading.DispatcherTimer With {.Interval = TimeSpan.FromMilliseconds(20)}
        AddHandler poll.Tick, Sub(s, e)
                                  If done() OrElse watch.ElapsedMilliseconds > timeoutMs Then frame.Continue = False
                              End Sub
        poll.Start()
        Windows.Threading.Dispatcher.PushFrame(frame)
        poll.Stop()
    End Sub

    Private Shared Sub Fill(sb As UTLive.SB_ViewModel, flights As List(Of sb_flight_info))
        GetType(UTLive.SB_ViewModel).GetMethod("finalizeStatusBoardList", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(sb, {flights})
    End Sub

    Private Shared Function Row(num As Integer, status As flight_phase, bType As StatusBoardType, Optional land As Integer = 0, Optional sched As Integer = 0) As sb_flight_info
        Dim r As New sb_flight_info With {.fltNum = num, .status = status, .bType = bType, .display_city = "C" & num, .display_time = num,
                                          .car = DataFolder.Airline("AAL", "USA"), .equip_code = "B738"}
        r.times.zulu.land = land
        r.times.zulu.schedArrival = sched
        Return r
    End Function

    <Fact>
    Public Sub SearchListsMatchingAirportsAndChoosingOneSetsTheEnginesBoard()
        Dim sb = Load()
        Dim seeded = sb.searchAirports
        sb.searchString = "kBb"
        Pump(Function() sb.searchAirports IsNot seeded)
        Assert.Equal({"KBBB"}, sb.searchAirports.Select(Function(a) a.icao))

        ' name, ICAO, IATA or city, any case; fewer than three characters leave the last results
        sb.searchString = "FIELD"
        Pump(Function() sb.searchAirports.Count = 3)
        Assert.Equal({"KAAA", "KBBB", "KCCC"}, sb.searchAirports.Select(Function(a) a.icao))
        sb.searchString = "kc"
        Pump(Function() False, 600)
        Assert.Equal(3, sb.searchAirports.Count)

        sb.settings.selectedAirport = sb.searchAirports.First
        Assert.Equal("KAAA", engine.boardAirport.icao)
        sb.settings.SetupBoardType = StatusBoardType.arrivals
        Assert.Equal(StatusBoardType.arrival, sb.boardType)
        Assert.Equal(StatusBoardType.arrival, engine.boardType)
    End Sub

    <Fact>
    Public Sub EnginesBoardFillsTheListAndHeadersSortItUpThenDown()
        Dim sb = Load()
        Assert.False(sb.sortStatusBoard.CanExecute(Nothing))
        engine.fv_start_simulation(1, 10, 20)
        engine.fv_pause_simClock()
        sb.settings.selectedAirport = engine.info.airports.First(Function(a) a.icao = "KAAA")
        Assert.NotEmpty(engine.sbFlights)

        Fill(sb, engine.sbFlights.ToList)
        Assert.Equal(engine.sbFlights.Select(Function(f) f.acID).OrderBy(Function(a) a), sb.sbFlights.Select(Function(f) f.acID).OrderBy(Function(a) a))
        Assert.True(sb.sortStatusBoard.CanExecute(Nothing))

        ' more rows, so that an order shows: the flight number column (header click value "speed")
        Fill(sb, {Row(7, flight_phase.on_ground, StatusBoardType.departure), Row(3, flight_phase.on_ground, StatusBoardType.departure),
                  Row(12, flight_phase.on_ground, StatusBoardType.departure), Row(5, flight_phase.on_ground, StatusBoardType.departure)}.ToList)
        sb.sortStatusBoard.Execute(StatusBoardSortType.speed)
        Assert.Equal({3, 5, 7, 12}, sb.sbFlights.Select(Function(f) f.fltNum))
        Assert.EndsWith("▲", sb.headerLabels.fltnum)
        sb.sortStatusBoard.Execute(StatusBoardSortType.air_no)
        Assert.Equal({12, 7, 5, 3}, sb.sbFlights.Select(Function(f) f.fltNum))
        Assert.EndsWith("▼", sb.headerLabels.fltnum)

        ' another column starts ascending; the status column (enrouteTime) does not sort
        sb.sortStatusBoard.Execute(StatusBoardSortType.departureTime)
        Assert.Equal({3, 5, 7, 12}, sb.sbFlights.Select(Function(f) f.display_time))
        Assert.EndsWith("▲", sb.headerLabels.time)
        sb.sortStatusBoard.Execute(StatusBoardSortType.destination)
        Assert.Equal({"C12", "C3", "C5", "C7"}, sb.sbFlights.Select(Function(f) f.display_city))
        sb.sortStatusBoard.Execute(StatusBoardSortType.enrouteTime)
        Assert.Equal({"C12", "C3", "C5", "C7"}, sb.sbFlights.Select(Function(f) f.display_city))
    End Sub

    <Fact>
    Public Sub EachSecondTheCountsAndTheAirportsLocalTimeRefresh()
        Dim sb = Load()
        engine.fv_start_simulation(1, 10, 20)
        engine.fv_pause_simClock()
        Dim apt = engine.info.airports.First(Function(a) a.icao = "KAAA")
        apt.isoTZ = "Asia/Tokyo"
        sb.settings.selectedAirport = apt

        ' boarding, landed, at the gate after arrival, an arrival done late and one early, taxiing out, on the ground
        Fill(sb, {Row(1, flight_phase.boarding, StatusBoardType.departure), Row(2, flight_phase.taxi_in, StatusBoardType.arrival),
                  Row(3, flight_phase.deplaning, StatusBoardType.arrival), Row(4, flight_phase.completed, StatusBoardType.arrival, 2105, 2100),
                  Row(5, flight_phase.completed, StatusBoardType.arrival, 2095, 2100), Row(6, flight_phase.taxi_out, StatusBoardType.departure),
                  Row(7, flight_phase.on_ground, StatusBoardType.departure), Row(8, flight_phase.completed, StatusBoardType.departure)}.ToList)

        Dim before = sb.seconds
        engine.fv_unpause_simClock()
        Dim watch = Diagnostics.Stopwatch.StartNew()
        Do While sb.seconds = before AndAlso watch.ElapsedMilliseconds < 5000
            Threading.Thread.Sleep(20)
        Loop
        engine.fv_pause_simClock()
        Threading.Thread.Sleep(100)

        Assert.Equal(8, sb.counts.total)
        Assert.Equal(1, sb.counts.action)
        Assert.Equal(3, sb.counts.arrdep)
        Assert.Equal(2, sb.counts.delayed)
        Assert.Equal(2, sb.counts.ontime)
        ' 10:20 UTC on day 1 is 19:20 in Tokyo (+9 h, no daylight saving)
        Assert.Equal({1, 19, 20}, {sb.days, sb.hours, sb.minutes})
    End Sub
End Class
