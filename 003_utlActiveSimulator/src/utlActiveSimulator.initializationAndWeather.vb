' Sets up the active simulator singleton, builds its status-board flight entries and loads
' real-world weather that gives each airport a flight category. The constructor loads settings and
' external data, then creates aircraft. initialize_simulation then places each aircraft on its
' current leg by zulu time before ground and touch-and-go aircraft are generated. Weather runs as
' a fixed sequence of download, gzip decompress and XML deserialize, using paths built from the
' product path. The results fill the metars dictionary, which the closest-METAR search reads.
Imports AviationMath
Imports System.IO
Imports System.IO.Compression
Imports System.Xml.Serialization
Imports System.Net
Imports DataContainers
Imports DataContainers.fltinfo
Imports utlActiveSimulator.sort
Imports utlActiveSimulator.sort.ascending
Imports utlActiveSimulator.calculations
Imports utlActiveSimulator.timeZoneCalculations
Imports utlActiveSimulator.conversions
Imports utlActiveSimulator.search

Partial Public Class utlActiveSimulator
    Inherits PropertyChange

    Private _sched As New fltinfo.schedule_information
    Private _repaintsInfo As New FltSim.repaints_information
    Private _tails As New List(Of fltinfo.tail_number_values)
    Private _maintenanceList As New List(Of Integer)
    Private _curMaintenance As Integer = 0
    Private _curUpdateSecond As Integer = -1

    ''' <summary>
    ''' Seeded from the tick count, so each run gets a different random sequence.
    ''' </summary>
    Private simRandom As New Random(My.Computer.Clock.TickCount)

    ''' <summary>
    ''' Nested dictionary of flight_plan_offset values, handed to each aircraft's set_current_flight
    ''' during initialization.
    ''' </summary>
    Private _plansDictionary As New Dictionary(Of String, Dictionary(Of String, fltinfo.flight_plan_offset))
    Private _addons As New List(Of fltinfo.addon_schedule)
    Private _isRunning As Boolean = False
    Private _boardAirport As New fltinfo.airport_information
    Private _sbDepFlights As New List(Of simulation.sb_fs_flight)
    Private _sbArrFlights As New List(Of simulation.sb_fs_flight)
    Private _fsBoard As Boolean = False
    Private _fsRunning As Boolean = False
    Private _userAltitude As Double = 0.0
    Private _doLoadGA As Boolean = False
    Private _limits As New limiting_lists

    ''' <summary>
    ''' Zulu and local clock fields start at 12:00:00 on day 0 until they are updated.
    ''' </summary>
    Private _zHr As Integer = 12
    Private _zMin As Integer = 0
    Private _zSec As Integer = 0
    Private _zDay As Integer = 0

    Private _lHr As Integer = 12
    Private _lMin As Integer = 0
    Private _lDay As Integer = 0
    Private _prevMinute As Integer = -1

    Private _prevSecond As Integer = -1
    Private _doAircraftReport As Boolean = False
    Private _doRepaintReport As Boolean = True

    Private _genericRepaints As New List(Of FltSim.generic_repaint)

    'this creates a new flight from a sim_aircraft when it has left an airport and drops into the FS session
    Private Function newFSBoardFlight(ByRef flt As simAircraft, bType As StatusBoardType) As simulation.sb_fs_flight
        ' Split on a comma always yields at least one element, so the gate is the trimmed text
        ' before the first comma, or the whole fsGate when it has no comma.
        Dim locBits() As String = flt.fsGate.Split(",")
        Dim gate As String = locBits(0).Trim


        ' display_city and sched_time take opposite ends of the leg: a departure board shows the
        ' destination with the departure time, and an arrival board shows the origin with the
        ' arrival time. zulu_sched uses schedArrival for both board types.
        Return New simulation.sb_fs_flight With {
            .acID = CStr(flt.acftID),
            .tail = flt.tailNumber,
            .car = flt.car,
            .oper = flt.oper,
            .fltNum = flt.fltNum,
            .equip_code = flt.equip.useCode,
            .equip_name = flt.equip.name,
            .dep_city = flt.dep.location_name,
            .dep_icao = flt.dep.icao,
            .dep_time = flt.times(flt.curFlight_idx).local.schedDeparture,
            .arr_city = flt.arr.location_name,
            .arr_icao = flt.arr.icao,
            .arr_time = flt.times(flt.curFlight_idx).local.schedArrival,
            .display_city = IIf(bType = StatusBoardType.Departure, flt.arr.location_name, flt.dep.location_name),
            .sched_time = IIf(bType = StatusBoardType.Departure, flt.times(flt.curFlight_idx).local.schedDeparture, flt.times(flt.curFlight_idx).local.schedArrival),
            .zulu_sched = flt.times(flt.curFlight_idx).zulu.schedArrival,
            .zulu_land = flt.times(flt.curFlight_idx).zulu.land,
            .utlstatus = flt.status,
            .fsStatus = flt.fsState,
            .fsFreq = flt.fsFreq,
            .gate = gate,
            .runway = flt.fsRunway,
            .alt = flt.fsAlt,
            .ias = flt.fsSpd,
            .hdg = flt.fsHdg,
            .sbType = bType,
            .use24 = settings.use24Hour
        }
    End Function


    'this creates a new flight from a flight_schedule when it doesn't currently have a sim_aircraft, i.e. is in the future and drops into the FS session
    Private Function newFSBoardFlight(ByRef fs As fltinfo.flight_schedule, ByRef flt As simAircraft, bType As StatusBoardType) As simulation.sb_fs_flight
        Dim locBits() As String = flt.fsGate.Split(",")
        Dim gate As String = locBits(0).Trim
        Dim depApt As fltinfo.airport_information = info.airports.AirportByICAO(fs.dep)
        Dim arrApt As fltinfo.airport_information = info.airports.AirportByICAO(fs.arr)


        ' adjust is set when the aircraft's current leg matches this schedule entry's board-side
        ' airport. For example, on a departure board where both depart the same ICAO, the live
        ' status, gate and runway are used. Otherwise the status becomes servicing for departures
        ' or active for arrivals, and the gate and runway are left blank.
        Dim adjust As Boolean = False
        If bType = StatusBoardType.Departure Then
            If flt.dep.icao = depApt.icao Then
                adjust = True
            End If
        Else
            If flt.arr.icao = arrApt.icao Then
                adjust = True
            End If
        End If


        ' A future entry has no landing time, so zulu_sched and zulu_land both take fs.aZulu. Even
        ' when adjusted, only departure boards show a gate.
        Return New simulation.sb_fs_flight With {
            .acID = CStr(flt.acftID),
            .tail = flt.tailNumber,
            .car = flt.car,
            .oper = flt.oper,
            .fltNum = fs.fltnum,
            .equip_code = flt.equip.useCode,
            .equip_name = flt.equip.name,
            .dep_city = depApt.location_name,
            .dep_icao = depApt.icao,
            .dep_time = fs.dLocal,
            .arr_city = arrApt.location_name,
            .arr_icao = arrApt.icao,
            .arr_time = fs.aLocal,
            .display_city = IIf(bType = StatusBoardType.Departure, arrApt.location_name, depApt.location_name),
            .sched_time = IIf(bType = StatusBoardType.Departure, fs.dLocal, fs.aLocal),
            .zulu_sched = fs.aZulu,
            .zulu_land = fs.aZulu,
            .utlstatus = IIf(adjust, flt.status, IIf(bType = StatusBoardType.Departure, fltinfo.flight_phase.servicing, fltinfo.flight_phase.active)),
            .fsStatus = flt.fsState,
            .fsFreq = flt.fsFreq,
            .gate = IIf(adjust, IIf(bType = StatusBoardType.Departure, gate, String.Empty), String.Empty),
            .runway = IIf(adjust, flt.fsRunway, String.Empty),
            .alt = flt.fsAlt,
            .ias = flt.fsSpd,
            .hdg = flt.fsHdg,
            .sbType = bType,
            .use24 = settings.use24Hour
        }
    End Function

    ''' <summary>
    ''' Steps run in this order because set_current_flights fills curFlight_idx, which later
    ''' steps and the board builders read. An exception in any step skips every step after it
    ''' and is shown in a message.
    ''' </summary>
    Private Sub initialize_simulation(curZulu As Integer)
        Try
            generate_limits()
            update_distance_to_airports()
            set_current_flights(curZulu)
            set_simAircraft_status(curZulu)
            set_simAircraft_flights()
            ' Passes the full index range, 0 to Count-1, of the aircraft list. This runs after
            ' every aircraft has its current flight and before extra ground and touch-and-go
            ' aircraft are generated.
            SimAircraftByAcftID(0, aircraft.Count - 1, aircraft)
            generate_ground_aircraft()
            generate_touch_and_go_aircraft()
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
        Exit Sub
    End Sub

    ''' <summary>
    ''' Each leg gives two windows: the previous leg's completion to this leg's boarding, then
    ''' boarding to completion. The search starts from the last leg's completion, so the first leg's
    ''' waiting window wraps from the end of the list. Both windows assign the same index, so an
    ''' aircraft waiting between legs gets its upcoming leg. For example, with legs completing at
    ''' 800 and boarding at 1000, a curZulu of 900 falls in the second leg's waiting window and sets
    ''' index 1. When no window matches, the index stays -1. An empty times list makes Last throw.
    ''' </summary>
    Private Sub set_current_flights(curZulu As Integer)
        For Each sa As simAircraft In aircraft
            sa.curFlight_idx = -1
            Dim lastTime As Integer = sa.times.Last.zulu.complete
            Dim zulu As Integer = -1
            For i As Integer = 0 To sa.times.Count - 1
                zulu = sa.times(i).zulu.board
                If isTimeBetween(lastTime, zulu, curZulu) Then
                    sa.curFlight_idx = i
                    Exit For
                End If
                lastTime = zulu
                zulu = sa.times(i).zulu.complete
                If isTimeBetween(lastTime, zulu, curZulu) Then
                    sa.curFlight_idx = i
                    Exit For
                End If
                lastTime = zulu
            Next
        Next
    End Sub

    Private Sub set_simAircraft_status(curZulu As Integer)
        For Each sa As simAircraft In aircraft
            sa.set_initial_status(curZulu)
        Next
    End Sub

    Private Sub set_simAircraft_flights()
        For Each sa As simAircraft In aircraft
            sa.set_current_flight(info, _plansDictionary)
        Next
    End Sub

    Private Sub setup_weather_system()
        ' Built once here and used by ReadMETAR for every parse.
        weatherSerializer = XmlSerializer.FromTypes(New Type() {GetType(Weather.response)})(0)
        If settings.doWeatherDelay Then
            If internetAvailable() Then
                ' The paths are formatted in place; after the first call they hold no {0}, so a
                ' second format leaves them unchanged. Weather loads only when the delay setting
                ' is on and internet is available; otherwise metars stays empty and airport
                ' categories are not touched here.
                _metarCompressed = String.Format(_metarCompressed, productPath)
                _metarXML = String.Format(_metarXML, productPath)
                loadRealWorldWeather()
            End If
        End If
    End Sub
    Private Sub loadRealWorldWeather()
        ' Old files are deleted before the download so a stale file is never parsed, and again
        ' afterward so nothing is left on disk. Result blocks the caller until the download and
        ' the parse both finish.
        deleteExistingMetars()
        Dim t1 = Task(Of Dictionary(Of String, Weather.METAR)).Factory.StartNew(Function() getMETAR())
        metars = t1.Result
        deleteExistingMetars()
        ' Every airport is reset to VFR first, so an airport without a METAR still has a category.
        For Each apt As fltinfo.airport_information In info.airports
            apt.fltCategory = "VFR"
        Next
        If metars.Count >= 1 Then
            For Each metar As KeyValuePair(Of String, Weather.METAR) In metars
                ' A METAR with no category counts as VFR. Stations that match no known airport are
                ' ignored.
                If metar.Value.flight_category Is Nothing Then metar.Value.flight_category = "VFR"
                Dim apt As fltinfo.airport_information = info.airports.AirportByICAO(metar.Value.station_id)
                If Not apt Is Nothing Then apt.fltCategory = metar.Value.flight_category
            Next
        End If
        Return
    End Sub
    Private Function getMETAR() As Dictionary(Of String, Weather.METAR)
        ' The download must finish before reading starts, because ReadMETAR decompresses the
        ' downloaded file.
        Task.Factory.StartNew(AddressOf DownloadMetar).Wait()
        Dim retMetars As Task(Of Dictionary(Of String, Weather.METAR)) = Task(Of Dictionary(Of String, Weather.METAR)).Factory.StartNew(AddressOf ReadMETAR)
        Return retMetars.Result
    End Function
    Private Function ReadMETAR() As Dictionary(Of String, Weather.METAR)
        Decompress(New FileInfo(_metarCompressed), _metarXML)
        Dim ddc As Weather.response
        Using xstReader As New System.IO.StreamReader(_metarXML)
            ddc = CType(weatherSerializer.Deserialize(xstReader), Weather.response)
        End Using

        Dim metars As New Dictionary(Of String, Weather.METAR)
        ' Only the first METAR for each station is kept; later duplicates are dropped.
        For Each mit As Weather.METAR In ddc.data.METAR
            If Not metars.ContainsKey(mit.station_id) Then
                metars.Add(mit.station_id, mit)
            End If
        Next

        Return metars
    End Function


    Private _metarCompressed As String = "{0}\Data\metars.xml.gz"
    Private _metarXML As String = "{0}\Data\metars.xml"
    Public Property metars As Dictionary(Of String, Weather.METAR) = New Dictionary(Of String, Weather.METAR)()
    Private Sub DownloadMetar()
        Dim pass As String = "..."
        Dim user As String = "..."
        ' Downloads to the compressed path, replacing any file already there.
        Using client As New WebClient()
            client.Credentials = New NetworkCredential(user, pass)
            client.DownloadFile(settings.metarAddress, _metarCompressed)
        End Using
    End Sub
    Private Sub Decompress(ByVal inName As System.IO.FileInfo, ByVal outName As String)
        ' Deletes any old output, then streams the gzip data into a new file. Exceptions from
        ' opening or decompressing are caught here and not rethrown.
        Try
            Using ssFile As FileStream = inName.OpenRead
                If My.Computer.FileSystem.FileExists(outName) Then My.Computer.FileSystem.DeleteFile(outName)
                Using mecFile As FileStream = File.Create(outName)
                    Using sGZIP As New Compression.GZipStream(ssFile, CompressionMode.Decompress)
                        sGZIP.CopyTo(mecFile)
                    End Using
                End Using
            End Using
        Catch ex As Exception

        End Try
    End Sub
    Private Sub deleteExistingMetars()
        If My.Computer.FileSystem.FileExists(_metarCompressed) Then My.Computer.FileSystem.DeleteFile(_metarCompressed)
        If My.Computer.FileSystem.FileExists(_metarXML) Then My.Computer.FileSystem.DeleteFile(_metarXML)
    End Sub
    ''' <summary>
    ''' Linear scan over all METARs. Ties keep the first one found, and an empty dictionary returns
    ''' a new blank METAR rather than Nothing.
    ''' </summary>
    Private Function get_closest_metar(loc As Location) As Weather.METAR
        Dim closestDistance As Double = Double.PositiveInfinity
        Dim closestMetar As New Weather.METAR
        For Each kvp As KeyValuePair(Of String, Weather.METAR) In metars
            Dim metarloc As New Location(kvp.Value.latitude, kvp.Value.longitude)
            Dim curDist As Double = DistanceBetweenPoints(loc, metarloc)
            If curDist < closestDistance Then
                closestDistance = curDist
                closestMetar = kvp.Value
            End If
        Next
        Return closestMetar
    End Function

    Private Function find_closest_airport(loc As Location) As fltinfo.airport_information
        Dim closestDistance As Double = Double.PositiveInfinity
        Dim closestAirport As New fltinfo.airport_information
        For Each apt As fltinfo.airport_information In info.airports
            ' Airports with an empty category are skipped. After loadRealWorldWeather runs, every
            ' airport has VFR or a METAR category. If no airport qualifies, a new blank
            ' airport_information is returned.
            If apt.fltCategory = String.Empty Then Continue For
            Dim curDist As Double = DistanceBetweenPoints(loc, apt.loc)
            If curDist < closestDistance Then
                closestDistance = curDist
                closestAirport = apt
            End If
        Next
        Return closestAirport
    End Function
    ''' <summary>
    ''' Shared lock object that serializes the singleton creation in GetSingleton.
    ''' </summary>
    Private Shared PadLock As New Object


    'Protected Constructor
    Protected Sub New(ByVal thePath As String, createGA As Boolean)
        ' Per-user data folder under the roaming application data directory.
        productDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive\"
        _doLoadGA = createGA
        DefaultInformation_Serializer = XmlSerializer.FromTypes(New Type() {GetType(fltinfo.default_information)})(0)
        AddonInformation_Serializer = XmlSerializer.FromTypes(New Type() {GetType(fltinfo.addon_schedule)})(0)
        RepaintInformation_Serializer = XmlSerializer.FromTypes(New Type() {GetType(FltSim.repaints_information)})(0)
        'set up settings first
        productPath = thePath
        ' Settings must load before the data and maintenance steps, because maintenanceMax is read
        ' from settings.maintenancePercentage. External data must load before create_simAircraft
        ' builds the aircraft.
        settings = UI.settings_information.GetSingleton(thePath)
        'read in data
        load_external_data()
        setup_maintenance_list()
        'now set up simulation data
        maintenanceMax = settings.maintenancePercentage
        create_simAircraft()
    End Sub

    'PUBLIC STATIC ROUTINE
    Public Shared Function GetSingleton(ByVal thePath As String, createGA As Boolean) As utlActiveSimulator
        ' The lock lets concurrent first calls construct only one instance. Later calls return the
        ' existing instance and ignore their arguments.
        SyncLock PadLock
            If _thisInstance Is Nothing Then
                _thisInstance = New utlActiveSimulator(thePath, createGA)
            End If
            Return _thisInstance
        End SyncLock
    End Function

End Class
