Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.FlightSimulator.SimConnect
Imports DataContainers
Imports DataContainers.FltSim
Imports DataContainers.simulation

''' <summary>
''' The client's view model. It creates the engine (utlActiveSimulator) on the product's data folder,
''' connects to the simulator, and joins the two: the simulator's time and user aircraft drive the
''' engine, the aircraft the engine raises are created in the simulator, and the states the simulator
''' reports for them go back to the engine. It holds the status board's two lists.
''' </summary>
Public Class utLive_fsModel
    Inherits PropertyChange

    Private Enum DEFINITIONS
        UserData
        AIData
    End Enum

    ''' <summary>Requests of their own; each aircraft created or re-planned takes a request id above these.</summary>
    Private Enum REQUESTS
        UserData
        AIData
    End Enum

    Private Enum EVENTS
        ObjectRemoved
    End Enum

    ''' <summary>The simulator's time and the user aircraft, each second.</summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi, Pack:=1)>
    Public Structure UserData
        Public zuluTime As Integer
        Public zuluDow As Integer
        Public localTime As Integer
        Public localDow As Integer
        Public simRate As Double
        Public lat As Double
        Public lon As Double
        Public alt As Double
    End Structure

    ''' <summary>One AI aircraft's state, in the order of aiAircaft_Information's constructor.</summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi, Pack:=1)>
    Public Structure AIData
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=64)> Public tailNumber As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=64)> Public callsign As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=64)> Public state As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=64)> Public runway As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=64)> Public dep As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=64)> Public arr As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=64)> Public park As String
        Public com1 As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=256)> Public title As String
        Public alt As Integer
        Public ias As Integer
        Public mag As Integer
        Public lat As Double
        Public lon As Double
        Public wpt As Integer
    End Structure

    ''' <summary>A simulation variable of a data definition: its name, units and type.</summary>
    Private Structure Datum
        Public name As String
        Public units As String
        Public kind As SIMCONNECT_DATATYPE

        Public Sub New(name As String, units As String, kind As SIMCONNECT_DATATYPE)
            Me.name = name
            Me.units = units
            Me.kind = kind
        End Sub
    End Structure

    Private Shared ReadOnly UserDatums As Datum() = {
        New Datum("ZULU TIME", "seconds", SIMCONNECT_DATATYPE.INT32), New Datum("ZULU DAY OF WEEK", "number", SIMCONNECT_DATATYPE.INT32),
        New Datum("LOCAL TIME", "seconds", SIMCONNECT_DATATYPE.INT32), New Datum("LOCAL DAY OF WEEK", "number", SIMCONNECT_DATATYPE.INT32),
        New Datum("SIMULATION RATE", "number", SIMCONNECT_DATATYPE.FLOAT64), New Datum("PLANE LATITUDE", "degrees", SIMCONNECT_DATATYPE.FLOAT64),
        New Datum("PLANE LONGITUDE", "degrees", SIMCONNECT_DATATYPE.FLOAT64), New Datum("PLANE ALTITUDE", "feet", SIMCONNECT_DATATYPE.FLOAT64)}
    Private Shared ReadOnly AIDatums As Datum() = {
        New Datum("ATC ID", Nothing, SIMCONNECT_DATATYPE.STRING64), New Datum("ATC FLIGHT NUMBER", Nothing, SIMCONNECT_DATATYPE.STRING64),
        New Datum("AI TRAFFIC STATE", Nothing, SIMCONNECT_DATATYPE.STRING64), New Datum("AI TRAFFIC ASSIGNED RUNWAY", Nothing, SIMCONNECT_DATATYPE.STRING64),
        New Datum("AI TRAFFIC FROMAIRPORT", Nothing, SIMCONNECT_DATATYPE.STRING64), New Datum("AI TRAFFIC TOAIRPORT", Nothing, SIMCONNECT_DATATYPE.STRING64),
        New Datum("AI TRAFFIC ASSIGNED PARKING", Nothing, SIMCONNECT_DATATYPE.STRING64), New Datum("COM ACTIVE FREQUENCY:1", "Frequency BCD16", SIMCONNECT_DATATYPE.INT32),
        New Datum("TITLE", Nothing, SIMCONNECT_DATATYPE.STRING256), New Datum("PLANE ALTITUDE", "feet", SIMCONNECT_DATATYPE.INT32),
        New Datum("AIRSPEED INDICATED", "knots", SIMCONNECT_DATATYPE.INT32), New Datum("PLANE HEADING DEGREES MAGNETIC", "degrees", SIMCONNECT_DATATYPE.INT32),
        New Datum("PLANE LATITUDE", "degrees", SIMCONNECT_DATATYPE.FLOAT64), New Datum("PLANE LONGITUDE", "degrees", SIMCONNECT_DATATYPE.FLOAT64),
        New Datum("AI CURRENT WAYPOINT", "number", SIMCONNECT_DATATYPE.INT32)}

    ''' <summary>SimConnect answers AI states within this radius (its largest).</summary>
    Private Const AIRadiusMeters As UInteger = 200000

    Private WithEvents sim As utlActiveSimulator.utlActiveSimulator
    Private WithEvents fsConnect As SimConnect
    Private ReadOnly _fsSignal As New EventWaitHandle(False, EventResetMode.AutoReset)
    Private _fsStarted As Boolean = False
    Private ReadOnly _uiContext As SynchronizationContext = SynchronizationContext.Current

    Private _nextRequest As Integer = 100
    Private ReadOnly _pending As New Dictionary(Of UInteger, passedAircraft_Information)
    Private ReadOnly _acftByObject As New Dictionary(Of UInteger, Integer)
    Private ReadOnly _objectByTail As New Dictionary(Of String, UInteger)

    Private _sbDepFlights As New ObservableCollection(Of sb_fs_flight)
    Private _sbArrFlights As New ObservableCollection(Of sb_fs_flight)
    Private _depSort As StatusBoardSortType = StatusBoardSortType.none
    Private _depDirection As StatusBoardSortDirection = StatusBoardSortDirection.ascending
    Private _arrSort As StatusBoardSortType = StatusBoardSortType.none
    Private _arrDirection As StatusBoardSortDirection = StatusBoardSortDirection.ascending
    Private ReadOnly _sortStatusBoardDep As ICommand
    Private ReadOnly _sortStatusBoardArr As ICommand

    Public Sub New()
        ' The simulator starts the client from UTLive's own folder, which holds ui_settings.xml; the
        ' engine reads the rest from the data folder under ApplicationData.
        Dim productPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)
        Dim settings = UI.settings_information.GetSingleton(productPath)
        sim = utlActiveSimulator.utlActiveSimulator.GetSingleton(productPath, settings.densityGenAv > 0)

        _sortStatusBoardDep = New RelayCommand(Of StatusBoardSortType)(Sub(s) sort_board(_sbDepFlights, s, _depSort, _depDirection))
        _sortStatusBoardArr = New RelayCommand(Of StatusBoardSortType)(Sub(s) sort_board(_sbArrFlights, s, _arrSort, _arrDirection))

        Try
            fsConnect = New SimConnect("utLive", IntPtr.Zero, 0, _fsSignal, 0)
        Catch ex As COMException
            ' No simulator to connect to: the window shows an empty board.
            Exit Sub
        End Try
        Dim receiver As New Thread(AddressOf receive_messages) With {.IsBackground = True}
        receiver.Start()
    End Sub

    Public ReadOnly Property sortStatusBoardDep As ICommand
        Get
            Return _sortStatusBoardDep
        End Get
    End Property

    Public ReadOnly Property sortStatusBoardArr As ICommand
        Get
            Return _sortStatusBoardArr
        End Get
    End Property

    Public ReadOnly Property sbDepFlights As ObservableCollection(Of sb_fs_flight)
        Get
            Return _sbDepFlights
        End Get
    End Property

    Public ReadOnly Property sbArrFlights As ObservableCollection(Of sb_fs_flight)
        Get
            Return _sbArrFlights
        End Get
    End Property

    ''' <summary>The simulator sets the wait handle when answers wait; they are handled on this thread.</summary>
    Private Sub receive_messages()
        Do
            _fsSignal.WaitOne()
            fsConnect.ReceiveMessage()
        Loop
    End Sub

#Region "Simulator"
    Private Sub fsConnect_OnRecvOpen(sender As SimConnect, data As SIMCONNECT_RECV_OPEN) Handles fsConnect.OnRecvOpen
        add_definition(DEFINITIONS.UserData, UserDatums)
        fsConnect.RegisterDataDefineStruct(Of UserData)(DEFINITIONS.UserData)
        add_definition(DEFINITIONS.AIData, AIDatums)
        fsConnect.RegisterDataDefineStruct(Of AIData)(DEFINITIONS.AIData)
        fsConnect.SubscribeToSystemEvent(EVENTS.ObjectRemoved, "ObjectRemoved")
        fsConnect.RequestDataOnSimObject(REQUESTS.UserData, DEFINITIONS.UserData, SimConnect.SIMCONNECT_OBJECT_ID_USER,
                                         SIMCONNECT_PERIOD.SECOND, SIMCONNECT_DATA_REQUEST_FLAG.DEFAULT, 0, 0, 0)
    End Sub

    Private Sub add_definition(def As DEFINITIONS, datums As Datum())
        For Each d In datums
            fsConnect.AddToDataDefinition(def, d.name, d.units, d.kind, 0, UInteger.MaxValue)
        Next
    End Sub

    ''' <summary>
    ''' Each second: the user aircraft's position and altitude, then the time (the first starts the
    ''' engine and its board). Every 5 seconds the AI states are asked for, each minute the en-route
    ''' traffic is updated.
    ''' </summary>
    Private Sub fsConnect_OnRecvSimobjectData(sender As SimConnect, data As SIMCONNECT_RECV_SIMOBJECT_DATA) Handles fsConnect.OnRecvSimobjectData
        Dim u = DirectCast(data.dwData(0), UserData)
        Dim t As New FltSim.ConnectData.fsTime(u.zuluTime, u.zuluDow, u.localTime, u.localDow, u.simRate)

        sim.userLocation = New AviationMath.Location(u.lat, u.lon)
        sim.userAltitude = u.alt
        If Not _fsStarted Then
            _fsStarted = True
            sim.fs_start_simulator(t.zDow, t.zHour, t.zMinute, t.zSecond)
            sim.fs_initiate_statusboard()
        Else
            sim.fs_update_simulation_time(t.zDow, t.zHour, t.zMinute, t.zSecond)
        End If
        If t.zSecond = 0 Then sim.fs_update_enroute_simulator()
        If t.zSecond Mod 5 = 0 Then
            fsConnect.RequestDataOnSimObjectType(REQUESTS.AIData, DEFINITIONS.AIData, AIRadiusMeters, SIMCONNECT_SIMOBJECT_TYPE.AIRCRAFT)
        End If
    End Sub

    ''' <summary>The state of an AI aircraft this client created goes back to the engine.</summary>
    Private Sub fsConnect_OnRecvSimobjectDataBytype(sender As SimConnect, data As SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE) Handles fsConnect.OnRecvSimobjectDataBytype
        Dim acftID As Integer
        If Not _acftByObject.TryGetValue(data.dwObjectID, acftID) Then Exit Sub
        Dim a = DirectCast(data.dwData(0), AIData)
        sim.fs_link_ai_aircraft(acftID, New aiAircaft_Information(a.tailNumber, a.callsign, a.state, a.runway, a.dep, a.arr, a.park,
                                BitConverter.GetBytes(a.com1), a.title, a.alt, a.ias, a.mag, a.lat, a.lon, a.wpt))
    End Sub

    ''' <summary>The object id the simulator gave an aircraft is kept against it.</summary>
    Private Sub fsConnect_OnRecvAssignedObjectId(sender As SimConnect, data As SIMCONNECT_RECV_ASSIGNED_OBJECT_ID) Handles fsConnect.OnRecvAssignedObjectId
        Dim pa As passedAircraft_Information = Nothing
        If Not _pending.TryGetValue(data.dwRequestID, pa) Then Exit Sub
        _pending.Remove(data.dwRequestID)
        pa.fsID = CInt(data.dwObjectID)
        _acftByObject(data.dwObjectID) = pa.acftID
        _objectByTail(pa.tailNumber.Trim) = data.dwObjectID
    End Sub

    Private Sub fsConnect_OnRecvEventObjectAddremove(sender As SimConnect, data As SIMCONNECT_RECV_EVENT_OBJECT_ADDREMOVE) Handles fsConnect.OnRecvEventObjectAddremove
        Dim acftID As Integer
        If Not _acftByObject.TryGetValue(data.dwData, acftID) Then Exit Sub
        _acftByObject.Remove(data.dwData)
        For Each tail In _objectByTail.Where(Function(o) o.Value = data.dwData).Select(Function(o) o.Key).ToList
            _objectByTail.Remove(tail)
        Next
        sim.fs_unlink_ai_aircraft(acftID)
    End Sub

    Private Function new_request(pa As passedAircraft_Information) As [Enum]
        _nextRequest += 1
        If pa IsNot Nothing Then _pending(CUInt(_nextRequest)) = pa
        Return DirectCast([Enum].ToObject(GetType(REQUESTS), _nextRequest), [Enum])
    End Function
#End Region

#Region "Engine"
    Private Sub sim_fs_groundAircraftReady(gndAircraft As List(Of passedAircraft_Information)) Handles sim.fs_groundAircraftReady
        For Each pa In gndAircraft
            fsConnect.AICreateParkedATCAircraft(pa.title, pa.tailNumber, pa.dep, new_request(pa))
        Next
    End Sub

    Private Sub sim_fs_enrouteAircraftReady(fltAircraft As List(Of passedAircraft_Information)) Handles sim.fs_enrouteAircraftReady, sim.fs_flightPlanAircraftReady
        For Each pa In fltAircraft
            fsConnect.AICreateEnrouteATCAircraft(pa.title, pa.tailNumber, pa.fltnum, pa.planName, pa.pct, False, new_request(pa))
        Next
    End Sub

    Private Sub sim_fs_touchAndGoAircraftReady(fltAircraft As List(Of passedAircraft_Information)) Handles sim.fs_touchAndGoAircraftReady
        For Each pa In fltAircraft
            fsConnect.AICreateEnrouteATCAircraft(pa.title, pa.tailNumber, pa.fltnum, pa.planName, pa.pct, True, new_request(pa))
        Next
    End Sub

    ''' <summary>The aircraft gets the plan the engine wrote for its leg (a parked aircraft's, or its next one).</summary>
    Private Sub sim_fs_updateAircraftPlan(tailNum As String, newDep As String, newArr As String, planName As String) Handles sim.fs_updateAircraftPlan
        Dim objectID As UInteger
        If _objectByTail.TryGetValue(tailNum.Trim, objectID) Then fsConnect.AISetAircraftFlightPlan(objectID, planName, new_request(Nothing))
    End Sub

    Private Sub sim_fs_removeAircraftByTailNumber(tailNum As String) Handles sim.fs_removeAircraftByTailNumber
        Dim objectID As UInteger
        If _objectByTail.TryGetValue(tailNum.Trim, objectID) Then fsConnect.AIRemoveObject(objectID, new_request(Nothing))
    End Sub

    ''' <summary>The board's lists are refilled on the window's thread, in the sort last chosen.</summary>
    Private Sub sim_fs_boardUpdated(sbDepFlightInfo As List(Of sb_fs_flight), sbArrFlightInfo As List(Of sb_fs_flight)) Handles sim.fs_boardUpdated
        Dim fill = Sub()
                       fill_board(_sbDepFlights, sbDepFlightInfo, _depSort, _depDirection)
                       fill_board(_sbArrFlights, sbArrFlightInfo, _arrSort, _arrDirection)
                   End Sub
        If _uiContext Is Nothing Then fill() Else _uiContext.Send(Sub(o) fill(), Nothing)
    End Sub
#End Region

#Region "Status board"
    Private Sub fill_board(board As ObservableCollection(Of sb_fs_flight), flights As List(Of sb_fs_flight),
                           sortType As StatusBoardSortType, direction As StatusBoardSortDirection)
        board.Clear()
        For Each f In flights
            board.Add(f)
        Next
        apply_sort(board, sortType, direction)
    End Sub

    ''' <summary>A column sorts ascending; the same column chosen again sorts descending, and so on.</summary>
    Private Sub sort_board(board As ObservableCollection(Of sb_fs_flight), sortType As StatusBoardSortType,
                           ByRef lastSort As StatusBoardSortType, ByRef direction As StatusBoardSortDirection)
        If sortType = StatusBoardSortType.none Then Exit Sub
        If sortType = lastSort AndAlso direction = StatusBoardSortDirection.ascending Then
            direction = StatusBoardSortDirection.descending
        Else
            direction = StatusBoardSortDirection.ascending
        End If
        lastSort = sortType
        apply_sort(board, sortType, direction)
    End Sub

    ''' <summary>
    ''' etd and eta are the board's scheduled time, cs its operator and flight number; the departure and
    ''' arrival columns sort by the city the board shows (the other end of the flight).
    ''' </summary>
    Private Sub apply_sort(board As ObservableCollection(Of sb_fs_flight), sortType As StatusBoardSortType, direction As StatusBoardSortDirection)
        Dim hi = board.Count - 1
        Dim up = direction = StatusBoardSortDirection.ascending
        Select Case sortType
            Case StatusBoardSortType.etd, StatusBoardSortType.eta
                If up Then sort.ascending.sbTime(0, hi, board) Else sort.descending.sbTime(0, hi, board)
            Case StatusBoardSortType.cs
                If up Then sort.ascending.sbFlightNumber(0, hi, board) Else sort.descending.sbFlightNumber(0, hi, board)
            Case StatusBoardSortType.dep, StatusBoardSortType.arr
                If up Then sort.ascending.sbCity(0, hi, board) Else sort.descending.sbCity(0, hi, board)
        End Select
    End Sub
#End Region

End Class
