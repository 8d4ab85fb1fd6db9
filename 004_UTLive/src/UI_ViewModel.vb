' Holds the state behind the dashboard, configuration and simulation views and reports changes
' through OnPropertyChanged from PropertyChange. The constructor loads the settings singleton and
' subscribes to its PropertyChanged. It then keeps a clone of the settings for
' haveSettingsChanged, fills the label combos, gets the simulator singleton, probes connectivity
' and finds the installed simulators. settings_PropertyChanged turns each changed setting into an
' action: restarting a timer, refreshing a list or re-raising dash_ notifications. Two
' DispatcherTimers drive the UI: labelTimer cycles a sample aircraft label, and airlineSearchTimer
' runs a delayed airline search.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading

Imports Microsoft.Win32

Imports AviationMath.utlMath
Imports DataContainers.ACARS
Imports DataContainers.UI
Imports DataContainers.FltSim
Imports DataContainers.UT
Imports DataContainers.fltinfo
Imports utlSimulator.utls_FS
Imports utlSimulator.Networking
Imports UTLive.Helper

Partial Public Class UI_ViewModel
    Inherits PropertyChange

    'dashboard
    Private _dash_totalCombo As Integer = -1
    Private _dash_actualRepaint As Integer = -1
    Private _dash_genericRepaint As Integer = -1
    Private _dash_useLimits As String = "true"
    Private _dash_limitBy As String = "exclude all except"
    Private _dash_limitEquipment As String = String.Empty
    Private _dash_limitAirline As String = String.Empty
    Private _dash_limitAirport As String = String.Empty
    Private _dash_selectedLabels As String = String.Empty

    'shared events
    Public Event SettingsSaved As SettingsSavedEventHandler
    Public Event NonCriticalError As NonCriticalErrorEventHandler
    Public Event CriticalError As CriticalErrorEventHandler
    Public Event DisplayInformation As DisplayInformationEventHandler
    Public Event RefreshLanguage As RefreshLanguageEventHandler

    'configuration help
    Private WithEvents labelTimer As New DispatcherTimer
    ''' <summary>
    ''' Its Tick handler stops it before searching, so each start produces at most one search.
    ''' </summary>
    Private WithEvents airlineSearchTimer As New DispatcherTimer

    'xml serializers
    Private RepaintInformation_Serializer As XmlSerializer

    Private _doAutoSelectAircraft As Boolean = False

    'simulators

    Dim productPath As String

    'settings
    Private _settings As settings_information
    ''' <summary>
    ''' A clone of settings taken in the constructor; haveSettingsChanged compares the live settings
    ''' against it with Equals.
    ''' </summary>
    Private _prevSettings As settings_information
    Private _nonCriticalErrorMessage As String = String.Empty
    Private _ErrorMessage As String = String.Empty
    Private _infoMessage As String = String.Empty
    ''' <summary>
    ''' Cleared and refilled by build_available_simulators; as an ObservableCollection, bound views
    ''' see each Clear and Add.
    ''' </summary>
    Private _simulatorList As New ObservableCollection(Of fltsimulator_info)

    Private _labelColor As New List(Of label_color_information)
    Private _labelDelay As New List(Of label_time_information)
    Private _selectedColor As New label_color_information
    ''' <summary>
    ''' Together with _curSelect this is the starting state of the label preview cycle; the text is
    ''' the same sample the manufacturer step of labelTimer_Tick shows.
    ''' </summary>
    Private _curLabel As String = "Aerodyne AI Aircraft"
    Private _curSelect As String = "manufacturer"
    Private _searchAirline As String = "search for..."
    Private _listAirline As New List(Of airline_information)
    Private _tailAirline As New airline_information
    Private _origAirline As New airline_information
    Private _previewTail As String = "N129UA"
    Private _tailFlag As String
    Private _repaintsInfo As New repaints_information
    Private _assignedRepaints As New ObservableCollection(Of repaint_visual)
    Private _origRepaints As New ObservableCollection(Of repaint_visual)
    Private _mainTabIndex As Integer = 0
    Private _configTabIndex As Integer = 0
    Private _simTabIndex As Integer = 0
    Private _statsPopupOpen As Boolean = False
    Private _mapPopupOpen As Boolean = False
    Private _helpPopupOpen As Boolean = False
    Private _helpText As String = String.Empty
    Private _curLang As New DataContainers.UI.language_settings
    Private _hasConnection As Boolean = False
    Private _welcomeHTML As String = String.Empty

    'default titles
    Private _dashboard_title As String = "Dashboard"
    Private _simulation_title As String = "Simulation"
    Private _statistics_title As String = "Statistics"
    Private _configuration_title As String = "Configuration"
    Private _displayWaitAdorner As Boolean = False

    Private _fs_installed_aircraft As New List(Of fs_aircraft_information)
    Private _manufacturerList As New List(Of String)
    Private _typeList As New List(Of String)
    Private _variationList As New List(Of String)
    Private _selectedManufacturer As String = String.Empty
    Private _selectedType As String = String.Empty
    Private _selectedVariation As String = String.Empty
    Private _selectedPossibleAssign As New fs_aircraft_information
    Private _utEquipmentList As New ObservableCollection(Of aircraft_information)
    Private _utCarrierList As New ObservableCollection(Of airline_information)
    Private _utOperatorList As New ObservableCollection(Of airline_information)
    Private _utSelectedEquipment As New aircraft_information
    Private _utSelectedCarrier As New airline_information
    Private _utSelectedOperator As New airline_information

#Region "Settings"
    ''' <summary>
    ''' Exceptions in the Try are swallowed, so a failing step silently skips every later step in
    ''' it; Initialize_Commands sits outside the Try so the commands are still created. The
    ''' PropertyChanged handler is attached before simulator discovery, so settings changes made by
    ''' build_available_simulators reach settings_PropertyChanged if settings raises them.
    ''' </summary>
    Public Sub New(ByVal thePath As String)
        Try
            productPath = thePath

            ' FromTypes returns an array with one serializer per type given; the single
            ' repaints_information serializer is built once here and kept.
            RepaintInformation_Serializer = XmlSerializer.FromTypes({GetType(repaints_information)})(0)

            settings = DataContainers.UI.settings_information.GetSingleton(thePath)

            AddHandler settings.PropertyChanged, AddressOf settings_PropertyChanged

            load_languages()

            ' Settings changes made after this snapshot, including those from
            ' build_available_simulators below, are what haveSettingsChanged compares against it.
            _prevSettings = CType(settings.Clone, DataContainers.UI.settings_information)

            ' The combo display names come from curLang.
            fill_label_combos()

            sim = utlSimulator.utlSimulator.GetSingleton(productPath, False)

            ' Makes a blocking web request to settings.connectivityAddress while the view model is
            ' being built.
            hasConnection = internetAvailable()
            execute_setActiveWebpage(False)

            ' Find the simulators and their aircraft, then offer the available ones; choosing the
            ' active one (settings.fsInfo) loads its aircraft.
            validate_fs_installations()
            count_aircraft_installed_sims()
            build_available_simulators()

        Catch ex As Exception

        End Try

        ' Called outside the Try so the command properties are set even when construction fails
        ' part way.
        Initialize_Commands()
    End Sub
#End Region

#Region "shared procedures"
    ''' <summary>
    ''' Rebuilds both lists from scratch with localized names, so it can be run again after the
    ''' language changes. internalName is the value kept in settings.labelColor, and name is the
    ''' text shown.
    ''' </summary>
    Public Sub fill_label_combos()
        labelColor.Clear()
        labelColor.Add(New label_color_information With {.internalName = "dark blue", .name = curLang.config_fltsim_label_color_dblue, .color = Colors.DarkBlue, .display_color = Colors.DarkBlue})
        labelColor.Add(New label_color_information With {.internalName = "light blue", .name = curLang.config_fltsim_label_color_lblue, .color = Colors.LightBlue, .display_color = Colors.LightBlue})
        labelColor.Add(New label_color_information With {.internalName = "green", .name = curLang.config_fltsim_label_color_green, .color = Colors.Green, .display_color = Colors.Green})
        labelColor.Add(New label_color_information With {.internalName = "red", .name = curLang.config_fltsim_label_color_red, .color = Colors.Red, .display_color = Colors.Red})
        labelColor.Add(New label_color_information With {.internalName = "maroon", .name = curLang.config_fltsim_label_color_maroon, .color = Colors.Maroon, .display_color = Colors.Maroon})
        labelColor.Add(New label_color_information With {.internalName = "orange", .name = curLang.config_fltsim_label_color_orange, .color = Colors.Orange, .display_color = Colors.Orange})
        ' For yellow and white, display_color differs from color: Goldenrod and Black.
        labelColor.Add(New label_color_information With {.internalName = "yellow", .name = curLang.config_fltsim_label_color_yellow, .color = Colors.Yellow, .display_color = Colors.Goldenrod})
        labelColor.Add(New label_color_information With {.internalName = "white", .name = curLang.config_fltsim_label_color_white, .color = Colors.White, .display_color = Colors.Black})

        labelDelay.Clear()
        ' val is in seconds; settings_PropertyChanged multiplies it by 1000 for the timer, so 3
        ' becomes a 3000 ms interval.
        labelDelay.Add(New label_time_information With {.val = 1, .desc = "1 " & curLang.config_fltsim_label_second})
        labelDelay.Add(New label_time_information With {.val = 2, .desc = "2 " & curLang.config_fltsim_label_second})
        labelDelay.Add(New label_time_information With {.val = 3, .desc = "3 " & curLang.config_fltsim_label_second})
        labelDelay.Add(New label_time_information With {.val = 4, .desc = "4 " & curLang.config_fltsim_label_second})
        labelDelay.Add(New label_time_information With {.val = 5, .desc = "5 " & curLang.config_fltsim_label_second})

        ' The entries above are new instances, so settings and selectedColor are pointed at the
        ' matching ones again before the combos are notified.
        select_label_items()

        OnPropertyChanged("labelColor")
        OnPropertyChanged("labelDelay")
    End Sub
    ''' <summary>
    ''' The combos show the list items that match settings.labelColor and settings.labelDelay.
    ''' </summary>
    Private Sub select_label_items()
        ' Matching ignores case and surrounding spaces. For example, a stored " Dark Blue "
        ' matches "dark blue" and is rewritten as "dark blue". With no match, settings.labelColor
        ' and selectedColor keep their old values.
        For Each lab As label_color_information In labelColor
            If lab.internalName.Trim.ToLower = settings.labelColor.Trim.ToLower Then
                settings.labelColor = lab.internalName
                selectedColor = lab
                Exit For
            End If
        Next
        For Each delay As label_time_information In labelDelay
            If delay.val = settings.labelDelay.val Then
                ' The stored delay is replaced by the list's own instance with the same val; if
                ' settings reports this change, settings_PropertyChanged restarts labelTimer.
                settings.labelDelay = delay
                Exit For
            End If
        Next
    End Sub
    Private Sub settings_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        ' Property names are lowercased and trimmed, so matching ignores case; names not listed
        ' here are ignored.
        Select Case e.PropertyName.ToLower.Trim
            Case "siminfo" : execute_setSimulatorSelection()
            Case "fsinfo"
                ' The texts name the active simulator.
                curLang = selectedLanguage
                execute_setActiveSimulator(Nothing)
            Case "use24hour" : If Not sim Is Nothing Then sim.setUse24(settings.use24Hour)
            ' The setting is in seconds and ResetTimer takes milliseconds; a delay val of 2 gives
            ' a 2000 ms interval.
            Case "labeldelay" : ResetTimer(labelTimer, settings.labelDelay.val * 1000)
            Case "repaintsort"
                If settings.repaintSort = DataContainers.RepaintSortType.carrier Then
                    updateCarrierList(String.Empty)
                Else
                    updateEquipmentList(String.Empty, String.Empty)
                End If
            Case "limitinsim"
                OnPropertyChanged("dash_useLimits")
                OnPropertyChanged("dash_useLimitsColor")
            Case "limittype"
                OnPropertyChanged("dash_limitBy")
                OnPropertyChanged("dash_limitEquipment")
                OnPropertyChanged("dash_limitAirline")
                OnPropertyChanged("dash_limitAirport")
            ' The six include/exclude filters refresh the same four dash_ properties as a change
            ' of limit type.
            Case "onlyequipment", "onlyairline", "onlyairport", "notequipment", "notairline", "notairport"
                OnPropertyChanged("dash_limitBy")
                OnPropertyChanged("dash_limitEquipment")
                OnPropertyChanged("dash_limitAirline")
                OnPropertyChanged("dash_limitAirport")
        End Select
    End Sub
    ''' <summary>
    ''' Returns True when either the live settings or the snapshot is missing. When both exist, it
    ''' also raises dash_selectedLabels on every call before comparing.
    ''' </summary>
    Private Function haveSettingsChanged() As Boolean
        If Not settings Is Nothing AndAlso Not _prevSettings Is Nothing Then
            OnPropertyChanged("dash_selectedLabels")
            Return Not settings.Equals(_prevSettings)
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Only simulators marked available are listed, in the fixed order steam, p3d2, p3d3, p3d4,
    ''' fsx, so "first" means the earliest of these. With an empty list neither fsInfo nor simInfo
    ''' is touched.
    ''' </summary>
    Public Sub build_available_simulators()
        simulatorList.Clear()
        If settings.steam_info.available Then simulatorList.Add(settings.steam_info)
        If settings.p3d2_info.available Then simulatorList.Add(settings.p3d2_info)
        If settings.p3d3_info.available Then simulatorList.Add(settings.p3d3_info)
        If settings.p3d4_info.available Then simulatorList.Add(settings.p3d4_info)
        If settings.fsx_info.available Then simulatorList.Add(settings.fsx_info)

        If simulatorList.Count > 0 Then
            'set fs info
            If Not settings.fsInfo Is Nothing Then
                If settings.fsInfo.desc = "none" Then
                    ' A missing fsInfo, or one described as "none", becomes a clone of the first
                    ' entry. An existing one is swapped for the list's own instance with the same
                    ' desc, and stays unchanged if no desc matches.
                    settings.fsInfo = CType(simulatorList.First.Clone, fltsimulator_info)
                Else
                    For Each sim As fltsimulator_info In simulatorList
                        If sim.desc = settings.fsInfo.desc Then
                            settings.fsInfo = sim
                            Exit For
                        End If
                    Next
                End If
            Else
                settings.fsInfo = CType(simulatorList.First.Clone, fltsimulator_info)
            End If
            ' simInfo gets a clone of the entry whose fsType equals settings.simType; with no
            ' match it keeps its current value.
            For Each sim As fltsimulator_info In simulatorList
                If sim.fsType = settings.simType Then
                    settings.simInfo = CType(sim.Clone, fltsimulator_info)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' ticks is an interval in milliseconds, so 5000 gives five seconds. Stopping first makes the
    ''' countdown start over from the new interval.
    ''' </summary>
    Private Sub ResetTimer(ByRef t As DispatcherTimer, ByVal ticks As Long)
        If t.IsEnabled Then t.Stop()
        t.Interval = New TimeSpan(0, 0, 0, 0, CInt(ticks))
        t.Start()
    End Sub
    ''' <summary>
    ''' Each tick advances curSelect through ten steps: manufacturer, model, tail, distance,
    ''' altitude, airspeed, heading, callsign, fltnum, plan, then back to manufacturer. The new
    ''' step's sample text is shown only if that field is enabled in settings.labelSelect; otherwise
    ''' the label is emptied. A curSelect value outside these ten matches no case, and the cycle
    ''' stops advancing.
    ''' </summary>
    Private Sub labelTimer_Tick(sender As Object, e As EventArgs) Handles labelTimer.Tick
        Try
            Select Case curSelect
                Case "manufacturer"
                    curSelect = "model"
                    If settings.labelSelect.model Then
                        curLabel = "Boeing 737-800"
                    Else
                        curLabel = String.Empty
                    End If
                Case "model"
                    curSelect = "tail"
                    If settings.labelSelect.tail Then
                        curLabel = "N129UA"
                    Else
                        curLabel = String.Empty
                    End If
                Case "tail"
                    curSelect = "distance"
                    If settings.labelSelect.distance Then
                        curLabel = "0.5 nm"
                    Else
                        curLabel = String.Empty
                    End If
                Case "distance"
                    curSelect = "altitude"
                    If settings.labelSelect.altitude Then
                        curLabel = "24000 ft"
                    Else
                        curLabel = String.Empty
                    End If
                Case "altitude"
                    curSelect = "airspeed"
                    If settings.labelSelect.airspeed Then
                        curLabel = "295 KIAS"
                    Else
                        curLabel = String.Empty
                    End If
                Case "airspeed"
                    curSelect = "heading"
                    If settings.labelSelect.heading Then
                        ' Chr(176) is the degree sign, giving "60°".
                        curLabel = "60" & Chr(176)
                    Else
                        curLabel = String.Empty
                    End If
                Case "heading"
                    curSelect = "callsign"
                    If settings.labelSelect.callsign Then
                        curLabel = "UNITED"
                    Else
                        curLabel = String.Empty
                    End If
                Case "callsign"
                    curSelect = "fltnum"
                    If settings.labelSelect.fltnum Then
                        curLabel = "UNITED 1134"
                    Else
                        curLabel = String.Empty
                    End If
                Case "fltnum"
                    curSelect = "plan"
                    If settings.labelSelect.plan Then
                        curLabel = "KORD→KDCA (IFR)"
                    Else
                        curLabel = String.Empty
                    End If
                Case "plan"
                    curSelect = "manufacturer"
                    If settings.labelSelect.manufacturer Then
                        curLabel = "Aerodyne AI Aircraft"
                    Else
                        curLabel = String.Empty
                    End If
            End Select
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Works as a debounce: the timer stops itself, then filters sim.info.airlines by a
    ''' case-insensitive substring of the trimmed text. For example, "un" matches "United". Input
    ''' under two characters leaves listAirline unchanged.
    ''' </summary>
    Private Sub airlineSearchTimer_Tick(sender As Object, e As EventArgs) Handles airlineSearchTimer.Tick
        airlineSearchTimer.Stop()

        'only search for airlines of minimum length 2 characters
        If searchAirline.Trim.Length >= 2 Then listAirline = sim.info.airlines.Where(Function(f) f.name.ToLower.Contains(searchAirline.Trim.ToLower)).ToList()
    End Sub

    ''' <summary>
    ''' Only opening the stream is tested, and the Using blocks dispose the stream and the client.
    ''' Any exception, from a bad address to a timeout, yields False.
    ''' </summary>
    Private Function internetAvailable() As Boolean
        Try
            Using client = New Net.WebClient()
                Using stream = client.OpenRead(settings.connectivityAddress)
                    Return True
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function
#End Region

#Region "command handlers"
    ''' <summary>
    ''' These command properties are assigned in Initialize_Commands, which the constructor calls
    ''' last.
    ''' </summary>
    Public Property cmd_minimize As Windows.Input.ICommand
    Public Property cmd_maximize As Windows.Input.ICommand
    Public Property cmd_close As Windows.Input.ICommand

    Public Property saveSettings As Windows.Input.ICommand
    Public Property saveRule As Windows.Input.ICommand
    Public Property previewRule As Windows.Input.ICommand

    Public Property setActiveSimulator As Windows.Input.ICommand
    Public Property setSimulatorSelection As Windows.Input.ICommand

    Public Property assignAircraft As Windows.Input.ICommand
    Public Property saveAircraftRepaints As Windows.Input.ICommand
    Public Property removeAssignedRepaint As Windows.Input.ICommand

    Public Property setMainTabIndex As Windows.Input.ICommand
    Public Property setConfigTabIndex As Windows.Input.ICommand
    Public Property setSimTabIndex As Windows.Input.ICommand

    Public Property closeStatsPopup As Windows.Input.ICommand
    Public Property closeMapPopup As Windows.Input.ICommand
    Public Property closeHelpPopup As Windows.Input.ICommand

    Public Property displayHelp As Windows.Input.ICommand

    Public Property setSimulatorInformation As Windows.Input.ICommand

    Public Property setActiveWebpage As Windows.Input.ICommand
#End Region
End Class
