' Loads the data a traffic simulation runs on and exposes it through properties, most of which
' raise change notifications. At startup load_external_data ensures a flight plan folder exists
' under the user's application data folder. It then reads default airport, airline and aircraft
' information, the encrypted schedule and the addon XML schedules, and the binary flight plan
' offset files, followed by further setup steps. The order matters because later steps read what
' earlier ones filled in: addon airports and airlines are merged into info, and addon and
' placeholder aircraft IDs are shifted past the ones already loaded. Most failures are caught and
' shown in a message box or ignored, so a failed step keeps whatever earlier steps produced.
Imports System.Xml.Serialization
Imports DataContainers.fltinfo
Imports utlSimulator.search
Imports System.ComponentModel
Imports DataContainers.simulation
Imports DataContainers.FltSim
Imports DataContainers.visualization.flightview
Imports DataContainers

<Serializable()>
Partial Public Class utlSimulator
    Inherits PropertyChange

    Public Event sb_boardUpdated As sb_boardUpdatedEventHandler

    Public Event clock_secondElapsed As clock_secondElapsedEventHandler

    Public Event fs_groundAircraftReady As fs_groundAircraftReadyEventHandler

    Public Event fs_enrouteAircraftReady As fs_enrouteAircraftReadyEventHandler

    Public Event fs_touchAndGoAircraftReady As fs_touchAndGoAircraftReadyEventHandler

    Public Event fs_flightPlanAircraftReady As fs_flightPlanAircraftReadyEventHandler

    Public Event fs_boardUpdated As fs_boardUpdatedEventHandler

    ''' <summary>
    ''' Both serializers must exist before load_external_data runs. load_default_information and
    ''' load_addon_schedule_file call Deserialize on them directly.
    ''' </summary>
    Private DefaultInformation_Serializer As XmlSerializer
    Private AddonInformation_Serializer As XmlSerializer
    Private RepaintInformation_Serializer As XmlSerializer
    Private _settings As DataContainers.UI.settings_information
    Private _info As DataContainers.fltinfo.default_information

    Private _numFlights As Int32
    Private _numDrawFlights As Int32

    Private _userLocation As AviationMath.Location
    Private weatherSerializer As XmlSerializer
    Private _metars As Dictionary(Of String, DataContainers.fltinfo.Weather.METAR)

    Private Shared _thisInstance As utlSimulator

    Public Property addons As List(Of DataContainers.fltinfo.addon_schedule)
        Get
            Return _addons
        End Get
        Set(value As List(Of DataContainers.fltinfo.addon_schedule))
            _addons = value
            OnPropertyChanged("addons")
        End Set
    End Property

    Public Property productPath As String
        Get
            Return _productPath
        End Get
        Set(value As String)
            _productPath = value
            OnPropertyChanged("productPath")
        End Set
    End Property

    Public Property settings As DataContainers.UI.settings_information
        Get
            Return _settings
        End Get
        Set(value As DataContainers.UI.settings_information)
            _settings = value
            OnPropertyChanged("settings")
        End Set
    End Property

    Public Property info As DataContainers.fltinfo.default_information
        Get
            Return _info
        End Get
        Set(value As DataContainers.fltinfo.default_information)
            _info = value
            OnPropertyChanged("info")
        End Set
    End Property

    ''' <summary>
    ''' Unlike addons, settings and info, this setter raises no change notification, so bound views
    ''' are not told when the schedule object is replaced.
    ''' </summary>
    Public Property sched As DataContainers.fltinfo.schedule_information
        Get
            Return _sched
        End Get
        Set(value As DataContainers.fltinfo.schedule_information)
            _sched = value
        End Set
    End Property

    Public Property repaintsInfo As DataContainers.FltSim.repaints_information
        Get
            Return _repaintsInfo
        End Get
        Set(value As DataContainers.FltSim.repaints_information)
            _repaintsInfo = value
        End Set
    End Property


    Public Property tails As List(Of DataContainers.fltinfo.tail_number_values)
        Get
            Return _tails
        End Get
        Set(value As List(Of DataContainers.fltinfo.tail_number_values))
            _tails = value
        End Set
    End Property

    Public Property maintenanceList As List(Of Int32)
        Get
            Return _maintenanceList
        End Get
        Set(value As List(Of Int32))
            _maintenanceList = value
        End Set
    End Property

    Public Property maintenanceMax As Int32
        Get
            Return _maintenanceMax
        End Get
        Set(value As Int32)
            _maintenanceMax = value
        End Set
    End Property

    Public Property flights As List(Of simFlight)
        Get
            Return _flights
        End Get
        Set(value As List(Of simFlight))
            _flights = value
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

    Public Property drawFlights As ObjectModel.ObservableCollection(Of DataContainers.fltinfo.aircraft_drawing_information)
        Get
            Return _drawFlights
        End Get
        Set(value As ObjectModel.ObservableCollection(Of DataContainers.fltinfo.aircraft_drawing_information))
            _drawFlights = value
            OnPropertyChanged("drawFlights")
        End Set
    End Property

    Public Property sbFlights As List(Of DataContainers.simulation.sb_flight_info)
        Get
            Return _sbFlights
        End Get
        Set(value As List(Of DataContainers.simulation.sb_flight_info))
            _sbFlights = value
            OnPropertyChanged("sbFlights")
        End Set
    End Property

    ''' <summary>
    ''' The value is stored before generate_board_flights runs, so the rebuild reads the new board
    ''' type. The notification comes only after the board flights have been regenerated.
    ''' </summary>
    Public Property boardType As DataContainers.StatusBoardType
        Get
            Return _boardType
        End Get
        Set(value As DataContainers.StatusBoardType)
            _boardType = value
            generate_board_flights(True)
            OnPropertyChanged("boardType")
        End Set
    End Property

    ''' <summary>
    ''' As with boardType, the airport is stored first so generate_board_flights(True) builds the
    ''' board for the new airport before listeners are notified.
    ''' </summary>
    Public Property boardAirport As DataContainers.fltinfo.airport_information
        Get
            Return _boardAirport
        End Get
        Set(value As DataContainers.fltinfo.airport_information)
            _boardAirport = value
            generate_board_flights(True)
            OnPropertyChanged("boardAirport")
        End Set
    End Property

    Public Property sbDepFlights As List(Of DataContainers.simulation.sb_fs_flight)
        Get
            Return _sbDepFlights
        End Get
        Set(value As List(Of DataContainers.simulation.sb_fs_flight))
            _sbDepFlights = value
            OnPropertyChanged("sbDepFlights")
        End Set
    End Property

    Public Property sbArrFlights As List(Of DataContainers.simulation.sb_fs_flight)
        Get
            Return _sbArrFlights
        End Get
        Set(value As List(Of DataContainers.simulation.sb_fs_flight))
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

    Public Property numFlights As Int32
        Get
            Return _numFlights
        End Get
        Set(value As Int32)
            _numFlights = value
            OnPropertyChanged("numFlights")
        End Set
    End Property

    Public Property numDrawFlights As Int32
        Get
            Return _numDrawFlights
        End Get
        Set(value As Int32)
            _numDrawFlights = value
            OnPropertyChanged("numDrawFlights")
        End Set
    End Property

    Public Property use24Hour As Boolean
        Get
            Return _use24Hour
        End Get
        Set(value As Boolean)
            _use24Hour = value
            OnPropertyChanged("use24Hour")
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

    Public Property userLocation As AviationMath.Location
        Get
            Return _userLocation
        End Get
        Set(value As AviationMath.Location)
            _userLocation = value
        End Set
    End Property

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
    ''' Appends the numbers 0 through 99, a hundred entries, to whatever maintenanceList already
    ''' holds, then passes the list to RandomizeMaintenance. A second call appends another hundred.
    ''' </summary>
    Private Sub setup_maintenance_list()
        For i As Int32 = 0 To 99
            maintenanceList.Add(i)
        Next
        RandomizeMaintenance(maintenanceList)
    End Sub

    Private Sub load_external_data()
        Try
            Dim appFolderPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            Dim utLiveFolder = appFolderPath & "\VelmeVik\utLive"
            Dim flightPlanFolder As String = utLiveFolder & "\Flight Plans\Flight Simulator"
            ' CreateDirectory also creates the parent Flight Plans folder, which
            ' load_plan_dictionary later enumerates with GetFiles.
            If My.Computer.FileSystem.DirectoryExists(flightPlanFolder) = False Then
                My.Computer.FileSystem.CreateDirectory(flightPlanFolder)
            End If

            ' Default information must load first, because the addon merge in load_schedule_files
            ' adds airports and airlines to info's lists. CheckUpdateNewInformation runs only when
            ' LicenseManager reports runtime use, not when the class is hosted by a designer.
            load_default_information()
            If LicenseManager.UsageMode = LicenseUsageMode.Runtime Then
                CheckUpdateNewInformation(True)
            End If

            load_schedule_files()
            assign_traffic_density()
            sort_default_information()
            load_plan_dictionary()
            load_repaints()
            generate_tail_numbers()
            setup_weather_system()
        Catch ex As Exception
            Dim msg As String = "Ultimate Traffic Live encountered an error while loading exeternal data into the simulation engine.  " _
                & "Error: " & ex.ToString
            MsgBox(msg, MsgBoxStyle.Critical, "Ultimate Traffic Live")
        End Try
    End Sub

    ''' <summary>
    ''' Builds one dictionary per .utp file found directly in the Flight Plans folder, keyed by the
    ''' file name with .utp removed. GetFiles does not recurse, so the Flight Simulator subfolder is
    ''' not read here.
    ''' </summary>
    Private Sub load_plan_dictionary()
        Try
            Dim appFolderPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            Dim utLiveFolder = appFolderPath & "\VelmeVik\utLive"
            Dim flightPlanFolder As String = utLiveFolder & "\Flight Plans\"
            Dim dFolder As New System.IO.DirectoryInfo(flightPlanFolder)
            Dim files() As System.IO.FileInfo = dFolder.GetFiles
            For Each plan As System.IO.FileInfo In files
                If Microsoft.VisualBasic.Right(plan.FullName.Trim, 4) = ".utp" Then
                    Dim dictionary As New Dictionary(Of String, DataContainers.fltinfo.flight_plan_offset)
                    Dim icaoName As String = Replace(plan.Name, ".utp", String.Empty)
                    Dim fs As New System.IO.FileStream(plan.FullName, IO.FileMode.Open)
                    Dim br As New System.IO.BinaryReader(fs)
                    Try
                        ' Each file starts with an Int32 record count, followed by that many
                        ' records that the flight_plan_offset constructor reads from the same
                        ' BinaryReader. A count of zero yields an empty dictionary for that
                        ' airport.
                        Dim count As Int32 = br.ReadInt32()
                        For i = 0 To count - 1
                            Dim offset As New DataContainers.fltinfo.flight_plan_offset(br)
                            ' The key joins the trimmed ICAO with the proc, rnav and low values
                            ' using underscores. Only the first record with a given key is kept,
                            ' and later records with the same key are dropped.
                            Dim key As String = offset.icao.Trim & "_" & offset.proc.ToString & "_" & offset.rnav.ToString & "_" & offset.low.ToString
                            Dim fpv As New DataContainers.fltinfo.flight_plan_offset
                            If dictionary.TryGetValue(key, fpv) = False Then
                                dictionary.Add(key, offset)
                            End If
                        Next
                    Finally
                        br.Close()
                        fs.Close()
                    End Try
                    _plansDictionary.Add(icaoName, dictionary)
                End If
            Next
        Catch ex As Exception
            ' Only the message is shown. The dictionaries added before the failure stay in
            ' _plansDictionary.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads information.xml into info. When the file is missing, a message is shown and info keeps
    ''' its previous value. Deserialization errors are swallowed silently, and info also stays as it
    ''' was.
    ''' </summary>
    Private Sub load_default_information()
        Try
            Dim appFolderPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            Dim utLiveFolder = appFolderPath & "\VelmeVik\utLive"
            Dim dataFileName As String = utLiveFolder & "\Data\information.xml"
            If My.Computer.FileSystem.FileExists(dataFileName) Then
                Using sr As New System.IO.StreamReader(dataFileName)
                    info = DefaultInformation_Serializer.Deserialize(sr)
                End Using
            Else
                MsgBox("Failure to load default data for airports, airlines, and aircraft")
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The addon IDs are shifted inside load_addon_schedules, so this maximum covers base and
    ''' addon flights, switched off addons too. The placeholder IDs therefore start above all. If
    ''' the schedule is empty, the maximum stays Int32.MinValue and the placeholders get IDs just
    ''' above it.
    ''' </summary>
    Private Sub load_schedule_files()
        Try
            ' read_encrypted_schedule has no handler of its own. If it throws, the catch below
            ' shows the error and leaves sched as it was, and the addon and placeholder flights
            ' are not added.
            sched = read_encrypted_schedule()
            update_schedule_timezone_information()
            load_addon_schedules()

            Dim maxAcftID As Int32 = Int32.MinValue
            For Each f In sched.flight.Concat(addons.SelectMany(Function(a) a.flight))
                If f.acftID > maxAcftID Then maxAcftID = f.acftID
            Next

            ' _doLoadGA selects between create_general_aviation_schedule and the six fixed
            ' placeholders. Either way the new flights are numbered from maxAcftID + 1, so with a
            ' maximum of 5000 the placeholders get IDs 5001 to 5006.
            If _doLoadGA Then
                sched.flight.AddRange(create_general_aviation_schedule(maxAcftID + 1))
            Else
                sched.flight.AddRange(create_default_ga_information(maxAcftID + 1))
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns six flights that all depart from and arrive at the same airport with zero local and
    ''' Zulu times and flight number -1. They differ only in eCode and in acftID, which runs from
    ''' index to index + 5.
    ''' </summary>
    Private Function create_default_ga_information(ByVal index As Int32) As List(Of DataContainers.fltinfo.flight_schedule)
        Dim gaList As New List(Of DataContainers.fltinfo.flight_schedule)

        Dim f1 As New DataContainers.fltinfo.flight_schedule With {.cCode = "XXX", .oCode = "XXX", .eCode = "BH0", .fltnum = -1, .dep = "KTYS", .dep_iso = "USA",
            .dZulu = 0, .dLocal = 0, .arr = "KTYS", .arr_iso = "USA", .aZulu = 0, .aLocal = 0, .acftID = index}
        Dim f2 As New DataContainers.fltinfo.flight_schedule With {.cCode = "XXX", .oCode = "XXX", .eCode = "BL0", .fltnum = -1, .dep = "KTYS", .dep_iso = "USA",
            .dZulu = 0, .dLocal = 0, .arr = "KTYS", .arr_iso = "USA", .aZulu = 0, .aLocal = 0, .acftID = index + 1}
        Dim f3 As New DataContainers.fltinfo.flight_schedule With {.cCode = "XXX", .oCode = "XXX", .eCode = "BM0", .fltnum = -1, .dep = "KTYS", .dep_iso = "USA",
            .dZulu = 0, .dLocal = 0, .arr = "KTYS", .arr_iso = "USA", .aZulu = 0, .aLocal = 0, .acftID = index + 2}
        Dim f4 As New DataContainers.fltinfo.flight_schedule With {.cCode = "XXX", .oCode = "XXX", .eCode = "GH0", .fltnum = -1, .dep = "KTYS", .dep_iso = "USA",
           .dZulu = 0, .dLocal = 0, .arr = "KTYS", .arr_iso = "USA", .aZulu = 0, .aLocal = 0, .acftID = index + 3}
        Dim f5 As New DataContainers.fltinfo.flight_schedule With {.cCode = "XXX", .oCode = "XXX", .eCode = "GL0", .fltnum = -1, .dep = "KTYS", .dep_iso = "USA",
          .dZulu = 0, .dLocal = 0, .arr = "KTYS", .arr_iso = "USA", .aZulu = 0, .aLocal = 0, .acftID = index + 4}
        Dim f6 As New DataContainers.fltinfo.flight_schedule With {.cCode = "XXX", .oCode = "XXX", .eCode = "GM0", .fltnum = -1, .dep = "KTYS", .dep_iso = "USA",
          .dZulu = 0, .dLocal = 0, .arr = "KTYS", .arr_iso = "USA", .aZulu = 0, .aLocal = 0, .acftID = index + 5}

        gaList.Add(f1)
        gaList.Add(f2)
        gaList.Add(f3)
        gaList.Add(f4)
        gaList.Add(f5)
        gaList.Add(f6)

        Return gaList
    End Function

    ''' <summary>
    ''' Decrypts the schedule file through FileProtection and reads it line by line. Lines starting
    ''' with a semicolon are headers and every other line becomes one flight.
    ''' </summary>
    Private Function read_encrypted_schedule() As DataContainers.fltinfo.schedule_information
        Dim sc As New DataContainers.fltinfo.schedule_information
        Dim fp As New DataContainers.UI.FileProtection
        Dim appFolderPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Dim utLiveFolder = appFolderPath & "\VelmeVik\utLive"
        Dim scheduleFile As String = utLiveFolder & "\Schedules\utl_airlines.utl"
        Dim sr As IO.StreamReader = fp.DecryptFromFile(scheduleFile)
        Dim scheduleStrings As New List(Of String)
        Do Until sr.EndOfStream
            Dim line As String = sr.ReadLine
            ' All semicolons are removed and the rest is split on "|". Field 0 becomes the name
            ' and field 1 the version, parsed with Double.Parse in the current culture. A header
            ' with fewer than two fields throws, and the exception reaches load_schedule_files. If
            ' several headers appear, the last one wins.
            If Left(line, 1) = ";" Then
                line = line.Replace(";", String.Empty)
                Dim hInfo As String() = line.Trim.Split("|")
                sc.name = hInfo(0).Trim
                sc.version = Double.Parse(hInfo(1))
            Else
                scheduleStrings.Add(line)
            End If
        Loop
        ' idx counts only flight lines, in file order and from zero. With a header followed by
        ' three flights, the flights get idx 0, 1 and 2.
        Dim idx As Int32 = 0
        For Each s As String In scheduleStrings
            sc.flight.Add(New flight_schedule(s))
            sc.flight.Last.idx = idx
            idx += 1
        Next
        sr.Close()
        ' Above 500,000 flights the backup file is deleted if present. The schedule itself is
        ' still returned unchanged.
        If sc.flight.Count > 500000 Then
            ' The user has been using Ultimate Traffic prior to the update and then corruption occurred in the airline file causing numerous false flights.
            Dim backupFile As String = utLiveFolder & "\Schedules\utl_airlines.bak"
            If IO.File.Exists(backupFile) Then
                IO.File.Delete(backupFile)
            End If
        End If
        Return sc
    End Function

    ''' <summary>
    ''' Reads every .xml file directly in the Schedules folder as an addon schedule, merges its
    ''' airports, airlines and aircraft into info, and builds its flights. It then shifts their
    ''' aircraft IDs and adds the flights of selected or newly seen addons to sched.
    ''' </summary>
    Private Sub load_addon_schedules()
        Try
            ' This is computed before any addon flight is appended, so the first addon's offset
            ' reflects only the encrypted schedule.
            Dim maxAcftID As Int32 = Int32.MinValue
            For Each f In sched.flight
                If f.acftID > maxAcftID Then maxAcftID = f.acftID
            Next

            ' Clearing first keeps a reload from listing the same addon twice.
            addons.Clear()
            Dim appFolderPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            Dim utLiveFolder = appFolderPath & "\VelmeVik\utLive"
            Dim addonFolder As String = utLiveFolder & "\Schedules\"
            Dim dFolder As New System.IO.DirectoryInfo(addonFolder)
            Dim files() As System.IO.FileInfo = dFolder.GetFiles()
            For Each file As IO.FileInfo In files
                If file.Extension = ".xml" Then
                    Dim adds As addon_schedule = load_addon_schedule_file(file.FullName)
                    ' Files that fail to deserialize come back as Nothing and are skipped without
                    ' a message.
                    If Not IsNothing(adds) Then
                        add_addon_airport(adds)
                        add_addon_airline(adds)
                        add_addon_aircraft(adds)
                        adds.create_flight_schedule()
                        addons.Add(adds)
                    End If
                End If
            Next
            For Each a In addons
                For Each f In a.flight
                    ' Addon IDs are offset past the highest ID so far rather than renumbered.
                    ' With a base maximum of 4200, addon aircraft 3 becomes 4204, and the next
                    ' addon is offset past its highest ID. If the base schedule is empty, the
                    ' first offset is Int32.MinValue + 1.
                    f.acftID += maxAcftID + 1
                Next
                ' After shifting, the running maximum becomes this addon's highest ID, so the next
                ' addon starts above it. An addon with no flights leaves the maximum unchanged.
                If a.flight.Count > 0 Then maxAcftID = a.flight.Max(Function(f) f.acftID)

                Dim FoundFile As Boolean = False
                ' Addons are matched to settings by trimmed, lower-cased name. An addon whose
                ' setting is unselected still stays in addons with shifted IDs, but its flights
                ' are not added to sched.
                For Each s In settings.addons
                    If a.name.Trim.ToLower = s.name.Trim.ToLower Then
                        FoundFile = True
                        If s.IsSelected Then
                            sched.flight.AddRange(a.flight)
                        End If
                        Exit For
                    End If
                Next
                ' An addon with no settings entry is registered as selected and its flights are
                ' added, so new files are switched on by default.
                If FoundFile = False Then
                    settings.addons.Add(New DataContainers.fltinfo.addon_schedule_information With {.IsSelected = True, .name = a.name})
                    sched.flight.AddRange(a.flight)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing on any read or deserialization error, which load_addon_schedules treats as a
    ''' file to skip.
    ''' </summary>
    Private Function load_addon_schedule_file(ByVal fileName As String) As DataContainers.fltinfo.addon_schedule
        Try
            Dim a As New DataContainers.fltinfo.addon_schedule
            Using r As New System.IO.StreamReader(fileName)
                a = AddonInformation_Serializer.Deserialize(r)
            End Using
            Return a
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Adds each addon airport whose ICAO is not already in info.airports, so existing entries win
    ''' over addon copies. The whole list is re-sorted by ICAO after each insertion, so the next
    ''' lookup in the loop sees it in order.
    ''' </summary>
    Private Sub add_addon_airport(ByRef addon As DataContainers.fltinfo.addon_schedule)
        For Each apt In addon.airports
            Dim foundApt As DataContainers.fltinfo.airport_information = SearchRoutines.AirportByICAO(info.airports, apt.icao)
            If foundApt Is Nothing Then
                info.airports.Add(apt)
                sort.ascending.SortRoutines.Airports_ByICAO(0, info.airports.Count - 1, info.airports)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same merge as add_addon_airport, keyed on airline code: existing airlines are kept, and
    ''' info.airlines is re-sorted by code after each insertion.
    ''' </summary>
    Private Sub add_addon_airline(ByRef addon As DataContainers.fltinfo.addon_schedule)
        For Each al In addon.airlines
            Dim foundale As DataContainers.fltinfo.airline_information = SearchRoutines.AirlineByCode(info.airlines, al.code)
            If foundale Is Nothing Then
                info.airlines.Add(al)
                sort.ascending.SortRoutines.Airlines_ByCode(0, info.airlines.Count - 1, info.airlines)
            End If
        Next
    End Sub

End Class
