Imports System.Threading
Imports DataContainers
Imports DataContainers.fltinfo
Imports Microsoft.FlightSimulator.SimConnect
Imports Xunit
Imports Engine = utlActiveSimulator.utlActiveSimulator

''' <summary>
''' The in-simulator client (utl_client's utLive_fsModel) against the simulator stand-in: the stand-in
''' plays the simulator (its clock, the user aircraft, the AI states), the client answers it on its
''' own thread as it answers the simulator, and the engine is the one the client creates.
''' </summary>
Public Class utlClientTests
    ' The user sits at XAAA (0N 0E); XBBB lies 180 nm east, XTTT 15 nm east takes touch-and-go
    ' traffic. At 12:00Z aircraft 1 (out at 13:00Z as 101) and aircraft 3 (one leg only, out at
    ' 13:10Z as 301) are parked at XAAA, aircraft 2 is about 21 nm out on its way in (201).
    Private Shared Function StartClient() As utl_client.utLive_fsModel
        Dim data = DataFolder.Prepare()
        Dim info As New default_information
        Dim tng = DataFolder.Airport("XTTT", "XA", 0, 0.25, maxRwyLen:=3000)
        tng.radioNavAid = True
        info.airports.AddRange({DataFolder.Airport("XAAA", "XA", 0, 0), DataFolder.Airport("XBBB", "XA", 0, 3), tng})
        info.airlines.AddRange({DataFolder.Airline("AAA", "XA", "N", "1-9", "A-Z"), DataFolder.Airline("XXX", "XA", "X", "A-Z", "A-Z", "A-Z")})
        info.aircraft.Add(DataFolder.Aircraft("B738"))
        info.country_rules.Add(DataFolder.Country("XA", "X", "A-Z", "A-Z", "A-Z"))
        DataFolder.WriteInformation(data, info)
        DataFolder.WriteSchedule(data, {
            DataFolder.Leg("AAA", "AAA", 101, "B738", "XAAA", "XA", 780, "XBBB", "XA", 840, 1),
            DataFolder.Leg("AAA", "AAA", 102, "B738", "XBBB", "XA", 900, "XAAA", "XA", 960, 1),
            DataFolder.Leg("AAA", "AAA", 201, "B738", "XBBB", "XA", 600, "XAAA", "XA", 740, 2),
            DataFolder.Leg("AAA", "AAA", 202, "B738", "XAAA", "XA", 800, "XBBB", "XA", 940, 2),
            DataFolder.Leg("AAA", "AAA", 301, "B738", "XAAA", "XA", 790, "XBBB", "XA", 850, 3)})
        ' Repaint weights are percentages, as UTLive saves them.
        Dim paints As New FltSim.repaints_information With {.repaints = New List(Of FltSim.repaint_fleet) From {
            DataFolder.Fleet("AAA", "AAA", "B738", "Paint One"), DataFolder.Fleet("XXX", "XXX", "GL0", "GA Paint")}}
        paints.repaints.ForEach(Sub(f) f.vis.Single.val = 100)
        DataFolder.WriteRepaints(data, paints)
        ' The client's settings are those UTLive keeps in the program's folder.
        DataFolder.WriteSettings(AppDomain.CurrentDomain.BaseDirectory, New UI.settings_information With {.doWeatherDelay = False, .densityGenAv = 0,
            .connectivityAddress = "http://127.0.0.1:9/", .metarAddress = "http://127.0.0.1:9/metars.xml.gz"})
        TestData.ResetSingleton(GetType(UI.settings_information))
        TestData.ResetSingleton(GetType(Engine))

        Simulator.Current = New Simulator
        Simulator.Current.SetUserPosition(0, 0, 0)
        Dim client As New utl_client.utLive_fsModel()
        ' The client connects on its own thread: the first second is told until the engine has it.
        For i = 1 To 10
            Simulator.Current.SetTime(1, 12, 0, 1)
            If WaitFor(Function() Engine.zulu = 720 AndAlso Engine.zSec = 1, 1000) Then
                _clock = 12 * 3600 + 1
                Return client
            End If
        Next
        Throw New TimeoutException("the client never handed the simulator's time to the engine")
    End Function

    Private Shared ReadOnly Property Engine As Engine
        Get
            Return Engine.GetSingleton(Nothing, False)
        End Get
    End Property

    Private Shared _clock As Integer

    ''' <summary>The simulator's clock runs on (day 0; the simulator counts weekdays from 1), second by second.</summary>
    Private Shared Sub RunClock(seconds As Integer)
        For i = 1 To seconds
            _clock += 1
            Dim s = _clock Mod 60
            Simulator.Current.SetTime(1, _clock \ 3600, (_clock \ 60) Mod 60, s)
            Assert.True(WaitFor(Function() Engine.zSec = s))
        Next
    End Sub

    Private Shared Function WaitFor(condition As Func(Of Boolean), Optional ms As Integer = 20000) As Boolean
        Dim sw = Stopwatch.StartNew()
        Do Until condition() OrElse sw.ElapsedMilliseconds > ms
            Thread.Sleep(5)
        Loop
        Return condition()
    End Function

    Private Shared Function Calls(name As String) As List(Of String())
        SyncLock Simulator.Current
            Return Simulator.Current.Calls.Where(Function(c) c.StartsWith(name & "|")).Select(Function(c) c.Split("|"c)).ToList
        End SyncLock
    End Function

    ''' <summary>The stand-in's object that was created for an aircraft (by its tail number).</summary>
    Private Shared Function SimObject(tail As String) As KeyValuePair(Of UInteger, Dictionary(Of String, Object))
        SyncLock Simulator.Current
            Return Simulator.Current.Objects.Single(Function(o) CStr(If(o.Value.ContainsKey("ATC ID"), o.Value("ATC ID"), "")) = tail)
        End SyncLock
    End Function

    <Fact>
    Public Sub TrafficAppearsInTheSimulatorAsItsTimeAdvances()
        StartClient()

        ' The aircraft waiting at the user's airport are parked there; the touch-and-go aircraft
        ' flies the circuit plan the engine wrote.
        Assert.True(WaitFor(Function() Calls("AICreateParkedATCAircraft").Count = 2 AndAlso Calls("AICreateEnrouteATCAircraft").Count = 1))
        Dim parked = Calls("AICreateParkedATCAircraft").OrderBy(Function(c) c(2)).Select(Function(c) String.Join("|", c.Skip(1))).ToList
        Dim expected = {1, 3}.Select(Function(id) Engine.SimAircraftByID(id)).Select(Function(a) "Paint One|" & a.tailNumber & "|XAAA")
        Assert.Equal(expected.OrderBy(Function(c) c.Split("|"c)(1)), parked)
        Dim circuit = Calls("AICreateEnrouteATCAircraft").Single
        Assert.Equal({"GA Paint", "-1", "True"}, {circuit(1), circuit(3), circuit(6)})
        Assert.Matches("XTTT_XTTT_\d{5}\.pln$", circuit(4))

        ' The user takes off: on the next minute the aircraft on its way in joins with its plan.
        Simulator.Current.SetUserPosition(0, 0, 20000)
        RunClock(59)
        Assert.True(WaitFor(Function() Calls("AICreateEnrouteATCAircraft").Count = 2))
        Dim a2 = Engine.SimAircraftByID(2)
        Dim inbound = Calls("AICreateEnrouteATCAircraft").Last
        Assert.Equal({"Paint One", a2.tailNumber, "201", "False"}, {inbound(1), inbound(2), inbound(3), inbound(6)})
        Assert.Contains("<DestinationID>XAAA</DestinationID>", IO.File.ReadAllText(inbound(4)))
        Assert.InRange(Double.Parse(inbound(5)), 0.8, 0.95)
        Assert.Equal(4, Simulator.Current.AIObjects.Count)
        Assert.Equal(2, Calls("AICreateParkedATCAircraft").Count)
    End Sub

    <Fact>
    Public Sub TheEnginesPlansAndRemovalsReachTheSimulatorsAI()
        StartClient()
        Dim a3 = Engine.SimAircraftByID(3)
        Assert.True(WaitFor(Function() Calls("AICreateParkedATCAircraft").Count = 2))
        Dim o1 = SimObject(Engine.SimAircraftByID(1).tailNumber)

        ' Aircraft 1, parked for 101 out at 13:00Z, has its plan by then.
        _clock = (12 * 60 + 58) * 60
        RunClock(119)
        Dim plan = Calls("AISetAircraftFlightPlan").Single
        Assert.Equal(o1.Key.ToString, plan(1))
        Assert.Contains("<DestinationID>XBBB</DestinationID>", IO.File.ReadAllText(plan(2)))

        ' Taxiing in, then asleep at the gate: the engine moves it to its next leg and the
        ' simulator gets that leg's plan.
        o1.Value("AI TRAFFIC STATE") = "taxi in"
        RunClock(5)
        o1.Value("AI TRAFFIC STATE") = "sleep"
        RunClock(5)
        Assert.True(WaitFor(Function() Calls("AISetAircraftFlightPlan").Count = 2))
        Dim replan = Calls("AISetAircraftFlightPlan").Last
        Assert.Equal(o1.Key.ToString, replan(1))
        Assert.Contains("<DestinationID>XAAA</DestinationID>", IO.File.ReadAllText(replan(2)))

        ' Aircraft 3 flies one leg only: once it is in, the simulator is asked to remove it, and
        ' the engine lets go of it when the simulator says it is gone.
        Dim o3 = SimObject(a3.tailNumber)
        o3.Value("AI TRAFFIC STATE") = "rollout"
        RunClock(5)
        o3.Value("AI TRAFFIC STATE") = "shutdown"
        RunClock(5)
        Assert.True(WaitFor(Function() Not a3.inFS))
        Assert.Equal(o3.Key.ToString, Calls("AIRemoveObject").Single()(1))
    End Sub

    <Fact>
    Public Sub TheStatusBoardFillsAndSortsByTheChosenColumn()
        Dim client = StartClient()
        Assert.True(WaitFor(Function() client.sbDepFlights.Count = 3 AndAlso client.sbArrFlights.Count = 2))
        Dim deps = Function() client.sbDepFlights.Select(Function(f) f.fltNum).ToArray
        Dim arrs = Function() client.sbArrFlights.Select(Function(f) f.fltNum).ToArray

        client.sortStatusBoardDep.Execute(StatusBoardSortType.etd)
        Assert.Equal({101, 301, 202}, deps())
        client.sortStatusBoardDep.Execute(StatusBoardSortType.cs)
        Assert.Equal({101, 202, 301}, deps())
        client.sortStatusBoardDep.Execute(StatusBoardSortType.cs)
        Assert.Equal({301, 202, 101}, deps())
        client.sortStatusBoardArr.Execute(StatusBoardSortType.eta)
        Assert.Equal({201, 102}, arrs())
        client.sortStatusBoardArr.Execute(StatusBoardSortType.eta)
        Assert.Equal({102, 201}, arrs())
        ' A column without a sort leaves the order; the board refilled each second keeps it.
        client.sortStatusBoardArr.Execute(StatusBoardSortType.none)
        Dim refills = 0
        AddHandler Engine.fs_boardUpdated, Sub(d, a) Interlocked.Increment(refills)
        RunClock(1)
        Assert.True(WaitFor(Function() refills > 0))
        Assert.Equal({102, 201}, arrs())
        Assert.Equal({301, 202, 101}, deps())
    End Sub
End Class
