' Holds the state that the main window binds to. Each property setter stores its value and raises
' a change notification. Some setters also do more work: they raise message-timer events, restart
' the airline search timer, rebuild the type list or refresh previews and labels. The private
' routines at the end find a simulator's install and config files through the registry and file
' system, count its installed aircraft, and register the client executable in the simulator's
' launch XML. Those routines fill info.path first, then cfgPath and objPath, which the counting
' and launch-registration routines later read.
Imports DataContainers
Imports utlSimulator
Imports System.Xml
Imports System.IO
Imports System.Windows.Threading

Partial Public Class UI_ViewModel
    Inherits DataContainers.PropertyChange

#Region "Settings saved event"

#End Region

#Region "Error event handling"

#End Region

#Region "Generic information display"

#End Region

#Region "Refresh language event"

#End Region

#Region "Label color definition timer"

#End Region

#Region "Tail airline search timer"

#End Region

#Region "Simulator class"

    ''' <summary>
    ''' Declared WithEvents so methods of this class can handle the simulator's events with Handles
    ''' clauses; assigning a new object through sim moves those handlers from the old object to the
    ''' new one.
    ''' </summary>
    Private WithEvents _sim As utlSimulator.utlSimulator

#End Region

#Region "Properties"

#Region "Program settings"

    ''' <summary>
    ''' The selectedColor, curLang and selectedManufacturer setters read from settings, so settings
    ''' must be assigned before any of them is set.
    ''' </summary>
    Public Property settings As UI.settings_information
        Get
            Return _settings
        End Get
        Set(value As UI.settings_information)
            _settings = value
            OnPropertyChanged("settings")
        End Set
    End Property

#End Region

#Region "Sim class property"

    Public Property sim As utlSimulator.utlSimulator
        Get
            Return _sim
        End Get
        Set(ByVal value As utlSimulator.utlSimulator)
            _sim = value
            OnPropertyChanged("sim")
        End Set
    End Property

#End Region

#Region "Error/Info messages"

    Public Property nonCriticalErrorMessage As String
        Get
            Return _nonCriticalErrorMessage
        End Get
        Set(ByVal value As String)
            _nonCriticalErrorMessage = value
            OnPropertyChanged("nonCriticalErrorMessage")
            ' In VB a Nothing string compares equal to String.Empty, so both values clear the
            ' message and notify without raising NonCriticalError; only non-empty text raises the
            ' event with 7000.
            If value = String.Empty Then Return
            'load errror timer to force clearing
            RaiseEvent NonCriticalError(7000)
        End Set
    End Property

    Public Property ErrorMessage As String
        Get
            Return _ErrorMessage
        End Get
        Set(ByVal value As String)
            _ErrorMessage = value
            OnPropertyChanged("ErrorMessage")
            ' Follows the same empty/Nothing rule as nonCriticalErrorMessage, but raises
            ' CriticalError instead.
            If value = String.Empty Then Return
            'load errror timer to force clearing
            RaiseEvent CriticalError(7000)
        End Set
    End Property

    Public Property infoMessage As String
        Get
            Return _infoMessage
        End Get
        Set(ByVal value As String)
            _infoMessage = value
            OnPropertyChanged("infoMessage")
            If value = String.Empty Then Return
            ' Information uses 5000 where the two error messages use 7000; empty or Nothing text
            ' raises no event.
            RaiseEvent DisplayInformation(5000)
        End Set
    End Property
#End Region

#Region "FS Simulators and paths"

    Public Property simulatorList As ObjectModel.ObservableCollection(Of UI.fltsimulator_info)
        Get
            Return _simulatorList
        End Get
        Set(ByVal value As ObjectModel.ObservableCollection(Of UI.fltsimulator_info))
            _simulatorList = value
            OnPropertyChanged("simulatorList")
        End Set
    End Property

#End Region

#Region "Dashboard label & color"

    Public Property labelColor As List(Of UI.label_color_information)
        Get
            Return _labelColor
        End Get
        Set(ByVal value As List(Of UI.label_color_information))
            _labelColor = value
            OnPropertyChanged("labelColor")
        End Set
    End Property

    Public Property selectedColor As UI.label_color_information
        Get
            Return _selectedColor
        End Get
        Set(ByVal value As UI.label_color_information)
            _selectedColor = value
            ' Copies the choice into settings as its internalName, so the settings object follows
            ' the combo selection; settings and value must both be non-Nothing here.
            settings.labelColor = value.internalName
            OnPropertyChanged("selectedColor")
        End Set
    End Property

    Public Property labelDelay As List(Of UI.label_time_information)
        Get
            Return _labelDelay
        End Get
        Set(ByVal value As List(Of UI.label_time_information))
            _labelDelay = value
            OnPropertyChanged("labelDelay")
        End Set
    End Property

    Public Property curLabel As String
        Get
            Return _curLabel
        End Get
        Set(ByVal value As String)
            _curLabel = value
            OnPropertyChanged("curLabel")
        End Set
    End Property

    Public Property curSelect As String
        Get
            Return _curSelect
        End Get
        Set(ByVal value As String)
            _curSelect = value
            OnPropertyChanged("curSelect")
        End Set
    End Property

#End Region

#Region "Tail Airline selection"

    Public Property tailAirline As fltinfo.airline_information
        Get
            Return _tailAirline
        End Get
        Set(ByVal value As fltinfo.airline_information)
            ' A Nothing selection is ignored: the previous airline, flag and preview stay as they
            ' are and no notification is raised.
            If value Is Nothing Then Return
            ' Two separate clones are stored, so _tailAirline can be changed without touching
            ' _origAirline or the caller's object; _origAirline keeps the values as they were
            ' selected.
            _tailAirline = DirectCast(value.Clone, fltinfo.airline_information)
            _origAirline = DirectCast(value.Clone, fltinfo.airline_information)
            OnPropertyChanged("tailAirline")
            'load new flag
            Dim path As String = productPath & "\Imagery\Flags\{0}.png"
            ' For example, a country of "FR" gives productPath & "\Imagery\Flags\FR.png"; the file
            ' is not checked for existence.
            path = String.Format(path, value.country)
            tailFlag = path
            'update preview
            execute_previewRule(Nothing)
        End Set
    End Property

    Public Property searchAirline As String
        Get
            Return _searchAirline
        End Get
        Set(ByVal value As String)
            _searchAirline = value
            ' Text whose lowercase form equals curLang.searchfor, or Nothing, does not touch the
            ' timer. Any other text calls ResetTimer with 300, so the search runs from the timer
            ' and not from each keystroke.
            If value IsNot Nothing AndAlso value.ToLower <> curLang.searchfor Then
                'need to reset search delay
                ResetTimer(airlineSearchTimer, 300)
            End If
            OnPropertyChanged("searchAirline")
        End Set
    End Property

    Public Property listAirline As List(Of fltinfo.airline_information)
        Get
            Return _listAirline
        End Get
        Set(ByVal value As List(Of fltinfo.airline_information))
            _listAirline = value
            OnPropertyChanged("listAirline")
        End Set
    End Property

#End Region

#Region "Tail preview"

    Public Property previewTail As String
        Get
            Return _previewTail
        End Get
        Set(ByVal value As String)
            _previewTail = value
            OnPropertyChanged("previewTail")
        End Set
    End Property

    Public Property tailFlag As String
        Get
            Return _tailFlag
        End Get
        Set(ByVal value As String)
            _tailFlag = value
            OnPropertyChanged("tailFlag")
        End Set
    End Property

#End Region

#Region "Flight Simulator"

#Region "Main Repaints informations"

    Public Property repaintsInfo As FltSim.repaints_information
        Get
            Return _repaintsInfo
        End Get
        Set(ByVal value As FltSim.repaints_information)
            _repaintsInfo = value
            OnPropertyChanged("repaintsInfo")
            ' The three dash_ properties are derived from repaintsInfo, so they are notified here
            ' as well, or bound dashboard fields would keep showing the old values.
            OnPropertyChanged("dash_totalCombo")
            OnPropertyChanged("dash_actualRepaint")
            OnPropertyChanged("dash_genericRepaint")
        End Set
    End Property

#End Region

#Region "Assigned repaints"

    Public Property assignedRepaints As ObjectModel.ObservableCollection(Of FltSim.repaint_visual)
        Get
            Return _assignedRepaints
        End Get
        Set(ByVal value As ObjectModel.ObservableCollection(Of FltSim.repaint_visual))
            _assignedRepaints = value
            OnPropertyChanged("assignedRepaints")
        End Set
    End Property

#End Region

#End Region

#Region "UI tab control - language-dependent name"

    Public Property mainTabIndex As Integer
        Get
            Return _mainTabIndex
        End Get
        Set(value As Integer)
            _mainTabIndex = value
            ' update_tab_labels runs before the notification, so the labels already match the new
            ' tab when bindings react.
            update_tab_labels()
            OnPropertyChanged("mainTabIndex")
        End Set
    End Property

    Public Property configTabIndex As Integer
        Get
            Return _configTabIndex
        End Get
        Set(value As Integer)
            _configTabIndex = value
            update_tab_labels()
            OnPropertyChanged("configTabIndex")
        End Set
    End Property

    Public Property simTabIndex As Integer
        Get
            Return _simTabIndex
        End Get
        Set(value As Integer)
            _simTabIndex = value
            update_tab_labels()
            OnPropertyChanged("simTabIndex")
        End Set
    End Property

#End Region

#Region "Popup open/close property"

    Public Property statsPopupOpen As Boolean
        Get
            Return _statsPopupOpen
        End Get
        Set(value As Boolean)
            _statsPopupOpen = value
            OnPropertyChanged("statsPopupOpen")
        End Set
    End Property

    Public Property mapPopupOpen As Boolean
        Get
            Return _mapPopupOpen
        End Get
        Set(value As Boolean)
            _mapPopupOpen = value
            OnPropertyChanged("mapPopupOpen")
        End Set
    End Property

    Public Property helpPopupOpen As Boolean
        Get
            Return _helpPopupOpen
        End Get
        Set(value As Boolean)
            _helpPopupOpen = value
            OnPropertyChanged("helpPopupOpen")
        End Set
    End Property

    Public Property helpText As String
        Get
            Return _helpText
        End Get
        Set(value As String)
            _helpText = value
            OnPropertyChanged("helpText")
        End Set
    End Property


#End Region

#Region "Language handling"

    Public Property curLang As UI.language_settings
        Get
            Return _curLang
        End Get
        Set(ByVal value As UI.language_settings)
            ' The stored object is the result of shown_texts, not the passed value; it depends on
            ' settings.fsInfo.desc, so settings and its fsInfo must be set first.
            ' refresh_dashboard then rebuilds texts from the new curLang.
            _curLang = shown_texts(value, settings.fsInfo.desc)
            OnPropertyChanged("curLang")
            ' The dashboard texts come from curLang.
            refresh_dashboard()
        End Set
    End Property

#End Region

#Region "Internet Connectivity"

    Public Property hasConnection As Boolean
        Get
            Return _hasConnection
        End Get
        Set(ByVal value As Boolean)
            _hasConnection = value
            OnPropertyChanged("hasConnection")
        End Set
    End Property

#End Region

#Region "Welcome Screen"

    Public Property welcomeHTML As String
        Get
            Return _welcomeHTML
        End Get
        Set(ByVal value As String)
            _welcomeHTML = value
            OnPropertyChanged("welcomeHTML")
        End Set
    End Property

#End Region

    Public Property dashboard_title As String
        Get
            Return _dashboard_title
        End Get
        Set(value As String)
            _dashboard_title = value
            OnPropertyChanged("dashboard_title")
        End Set
    End Property

    Public Property simulation_title As String
        Get
            Return _simulation_title
        End Get
        Set(value As String)
            _simulation_title = value
            OnPropertyChanged("simulation_title")
        End Set
    End Property

    Public Property statistics_title As String
        Get
            Return _statistics_title
        End Get
        Set(value As String)
            _statistics_title = value
            OnPropertyChanged("statistics_title")
        End Set
    End Property

    Public Property configuration_title As String
        Get
            Return _configuration_title
        End Get
        Set(value As String)
            _configuration_title = value
            OnPropertyChanged("configuration_title")
        End Set
    End Property

    Public Property displayWaitAdorner As Boolean
        Get
            Return _displayWaitAdorner
        End Get
        Set(value As Boolean)
            _displayWaitAdorner = value
            OnPropertyChanged("displayWaitAdorner")
        End Set
    End Property

#Region "Flightsim Aircraft List"

    Public Property fs_installed_aircraft As List(Of FltSim.fs_aircraft_information)
        Get
            Return _fs_installed_aircraft
        End Get
        Set(ByVal value As List(Of FltSim.fs_aircraft_information))
            _fs_installed_aircraft = value
            OnPropertyChanged("fs_installed_aircraft")
        End Set
    End Property

#End Region

#Region "Manufacturer list"

    Public Property manufacturerList As List(Of String)
        Get
            Return _manufacturerList
        End Get
        Set(ByVal value As List(Of String))
            _manufacturerList = value
            ' Sort works in place on the list that was passed in, because assignment stores the
            ' same object, so the caller's list also ends up in compare_manufacturers order.
            _manufacturerList.Sort(AddressOf compare_manufacturers)
            OnPropertyChanged("manufacturerList")
        End Set
    End Property

#End Region

#Region "Filtered manufacturer list"

    Public Property typeList As List(Of String)
        Get
            Return _typeList
        End Get
        Set(ByVal value As List(Of String))
            _typeList = value
            OnPropertyChanged("typeList")
        End Set
    End Property

#End Region

#Region "Aircraft Variations List (livery)"

    Public Property variationList As List(Of String)
        Get
            Return _variationList
        End Get
        Set(ByVal value As List(Of String))
            _variationList = value
            OnPropertyChanged("variationList")
        End Set
    End Property

#End Region

    Public Property selectedManufacturer As String
        Get
            Return _selectedManufacturer
        End Get
        Set(ByVal value As String)
            Dim v As String = value
            ' Empty or Nothing (equal in VB) is ignored, so clearing the combo keeps the previous
            ' manufacturer and its type list.
            If v = String.Empty Then Return
            _selectedManufacturer = v
            OnPropertyChanged("selectedManufacturer")
            'search for types
            typeList.Clear()
            ' With aiOnly set, only aircraft flagged isAI contribute types.
            If settings.aiOnly Then
                ' typeList.Clear above empties the old list object before a new list replaces it.
                ' With aiOnly set, aircraft not flagged isAI are filtered out. Example: aircraft
                ' of manufacturer M with types B, A, A give the distinct list A, B.
                typeList = (From fs_aircraft_information In fs_installed_aircraft Where fs_aircraft_information.ui_manufacturer = v AndAlso fs_aircraft_information.isAI Select fs_aircraft_information.ui_type Order By ui_type).Distinct.ToList
            Else
                typeList = (From fs_aircraft_information In fs_installed_aircraft Where fs_aircraft_information.ui_manufacturer = v Select fs_aircraft_information.ui_type Order By ui_type).Distinct.ToList
            End If
            ' Distinct does not promise to keep the Order By order, so this in-place sort decides
            ' the final order; it runs after the typeList notification raised by the assignment.
            typeList.Sort(AddressOf compare_types)

        End Set
    End Property
#End Region

#Region "Search Procedures"

    ''' <summary>
    ''' Fills info.path, info.cfgPath and info.objPath. A stored path is kept if its executable is
    ''' present; otherwise registry locations are tried in turn. The cfg files are then looked up,
    ''' and both file paths are set, or both cleared, depending on whether the install and both
    ''' files are found.
    ''' </summary>
    Private Sub search_for_steam(ByRef info As UI.fltsimulator_info)
        ' p/k, pa/ka and pe/ke are the three registry value locations tried in that order: current
        ' user, local machine, then the 32-bit view of local machine.
        Dim p = "HKEY_CURRENT_USER\Software\Microsoft\Microsoft Games\Flight Simulator - Steam Edition\10.0"
        Dim k = "AppPath"
        Dim e = "fsx.exe"
        ' cf and [of] point to the same folder, and cfgname and objname are the same file, so here
        ' one file serves as both the cfg and the object config.
        Dim cf = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Microsoft\FSX-SE\"
        Dim cfgname = "fsx_se.cfg"
        Dim pa = "HKEY_LOCAL_MACHINE\Software\DovetailGames\FSX"
        Dim ka = "Install_Path"
        Dim pe = "HKEY_LOCAL_MACHINE\Software\Wow6432Node\DovetailGames\FSX"
        Dim ke = "Install_Path"
        Dim [of] = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Microsoft\FSX-SE\"
        Dim objname = "fsx_se.cfg"

        ' An existing path survives only if e is found in it; otherwise it is cleared, which sends
        ' control into the registry search below.
        If info.path <> String.Empty Then
            info.path = clean_path_of_null(info.path)
            If is_file_path_valid(info.path, e) = False Then
                'directory is invalid, reset it up
                info.path = String.Empty
            End If
        End If

        If info.path = String.Empty Then
            Dim p_path As String = clean_path_of_null(read_registry_path(p, k, e)).Trim
            If p_path = String.Empty Then
                'test path access
                p_path = clean_path_of_null(read_registry_path(pa, ka, e)).Trim
                If p_path = String.Empty Then
                    p_path = clean_path_of_null(read_registry_path(pe, ke, e)).Trim
                End If
            End If
            ' If none of the three registry reads finds a folder holding e, info.path ends empty,
            ' and the block below clears both cfg paths.
            info.path = clean_path_of_null(p_path).Trim
        End If

        cf = clean_path_of_null(cf)
        [of] = clean_path_of_null([of])
        ' A cfg chosen by hand elsewhere (install_fsx, install_p3d3, install_p3d4) is kept while it is there.
        If My.Computer.FileSystem.FileExists(info.cfgPath) Then cf = Left(info.cfgPath, InStrRev(info.cfgPath, "\"))
        ' Left up to InStrRev keeps the folder including its last backslash, for example
        ' C:\Cfg\x.cfg gives C:\Cfg\, so the file name can be appended later.
        If My.Computer.FileSystem.FileExists(info.objPath) Then [of] = Left(info.objPath, InStrRev(info.objPath, "\"))

        ' cfgPath and objPath are set only as a pair: if the install or either file is missing,
        ' both become empty, and later readers can test either one.
        If info.path <> String.Empty Then
            'now check for cfg existance
            If is_file_path_valid(cf, cfgname) Then
                'check for obj cfg
                If is_file_path_valid([of], objname) Then
                    info.cfgPath = cf & cfgname
                    info.objPath = [of] & objname
                Else
                    info.cfgPath = String.Empty
                    info.objPath = String.Empty
                End If
            Else
                info.cfgPath = String.Empty
                info.objPath = String.Empty
            End If
        Else
            info.cfgPath = String.Empty
            info.objPath = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Same procedure as the search above, but every registry key and folder carries versionNumber;
    ''' for example, 4 gives keys ending in " v4" and folders ending in " v4\".
    ''' </summary>
    Private Sub search_for_prepar3d(ByRef info As UI.fltsimulator_info, versionNumber As Integer)
        Dim p = "HKEY_CURRENT_USER\Software\Lockheed Martin\Prepar3d v" & versionNumber.ToString
        Dim k = "AppPath"
        Dim e = "Prepar3D.exe"
        Dim pa = "HKEY_LOCAL_MACHINE\Software\Lockheed Martin\Prepar3d v" & versionNumber.ToString
        Dim ka = "SetupPath"
        Dim pe = "HKEY_LOCAL_MACHINE\Software\Wow6432Node\Lockheed Martin\Prepar3d v" & versionNumber.ToString
        Dim ke = "SetupPath"
        ' The cfg file is looked up under the roaming ApplicationData folder, while the object
        ' config is looked up under CommonApplicationData, so unlike the other search the two
        ' files live in different folders.
        Dim cf = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Lockheed Martin\Prepar3D v" & versionNumber.ToString & "\"
        Dim cfgname = "prepar3d.cfg"
        Dim [of] = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Lockheed Martin\Prepar3D v" & versionNumber.ToString & "\"
        Dim objname = "simobjects.cfg"

        If info.path <> String.Empty Then
            info.path = clean_path_of_null(info.path)
            If is_file_path_valid(info.path, e) = False Then
                'directory is invalid, reset it up
                info.path = String.Empty
            End If
        End If

        If info.path = String.Empty Then
            'test logged account access
            Dim p_path As String = clean_path_of_null(read_registry_path(p, k, e)).Trim
            If p_path = String.Empty Then
                'test path access
                p_path = clean_path_of_null(read_registry_path(pa, ka, e)).Trim
                If p_path = String.Empty Then
                    'test path access
                    p_path = clean_path_of_null(read_registry_path(pe, ke, e)).Trim
                End If
            End If
            info.path = clean_path_of_null(p_path)
        End If

        cf = clean_path_of_null(cf)
        [of] = clean_path_of_null([of])
        ' A cfg chosen by hand elsewhere (install_fsx, install_p3d3, install_p3d4) is kept while it is there.
        If My.Computer.FileSystem.FileExists(info.cfgPath) Then cf = Left(info.cfgPath, InStrRev(info.cfgPath, "\"))
        ' A cfg or object file that already exists at its stored location overrides the default
        ' folder, the same way as in the other search.
        If My.Computer.FileSystem.FileExists(info.objPath) Then [of] = Left(info.objPath, InStrRev(info.objPath, "\"))

        If info.path <> String.Empty Then
            'now check for cfg existance
            If is_file_path_valid(cf, cfgname) Then
                'check for obj cfg
                If is_file_path_valid([of], objname) Then
                    info.cfgPath = cf & cfgname
                    info.objPath = [of] & objname
                Else
                    info.cfgPath = String.Empty
                    info.objPath = String.Empty
                End If
            Else
                info.cfgPath = String.Empty
                info.objPath = String.Empty
            End If
        Else
            info.cfgPath = String.Empty
            info.objPath = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Trims the input and removes the characters * ? " &lt; &gt; | and CR/LF. For example, "
    ''' ""C:\Sim""" &amp; vbCrLf becomes C:\Sim. The input must not be Nothing.
    ''' </summary>
    Private Function clean_path_of_null(inVal As String) As String
        Dim s As String = inVal.Trim
        Return System.Text.RegularExpressions.Regex.Replace(s, "[*?""<>|\r\n]", String.Empty, System.Text.RegularExpressions.RegexOptions.Singleline)
    End Function

    ''' <summary>
    ''' Sums count_fs_aircraft over each aircraft folder listed in the object config. If
    ''' read_aircraftPaths_from_cfg returns Nothing, the count is zero. Any exception is swallowed,
    ''' leaving numAircraft at whatever had been added up to that point.
    ''' </summary>
    Private Sub count_installed_aircraft(ByRef info As UI.fltsimulator_info, isPrepar3d As Boolean)
        Try
            Dim paths As List(Of String) = read_aircraftPaths_from_cfg(info.objPath, isPrepar3d)
            If paths IsNot Nothing Then
                info.numAircraft = 0
                For Each p In paths
                    ' A colon is taken to mark a drive-qualified path, which is used as is; any
                    ' other entry is treated as relative to the install folder.
                    Dim copies_to_root As Boolean = InStr(p, ":", CompareMethod.Text) > 0
                    Dim ai_path As String = info.path
                    If Right(ai_path, 1) <> "\" Then ai_path &= "\"
                    Dim path As String = IIf(copies_to_root, p, ai_path & p)
                    ' Example: path D:\Sim with entry Obj\Planes gives D:\Sim\Obj\Planes\. An
                    ' entry C:\Extra gives C:\Extra\. The trailing backslash is tested on p, which
                    ' ends in the same character as path.
                    If Right(p, 1) <> "\" Then path &= "\"
                    info.numAircraft += count_fs_aircraft(path)
                Next
            Else
                info.numAircraft = 0
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the registry value only when the folder it names contains exe; a missing value, a
    ''' missing executable or any error gives String.Empty, which callers treat as not found.
    ''' </summary>
    Private Function read_registry_path(path As String, key As String, exe As String) As String
        Try
            Dim p As String = read_value_from_registry(path, key)
            If p <> String.Empty Then
                'check for presence of executable file
                If is_file_path_valid(p, exe) Then
                    Return p
                End If
            End If
        Catch ex As Exception

        End Try
        Return String.Empty
    End Function

    Private Function read_value_from_registry(path As String, key As String) As String
        Try
            ' The first read uses Nothing as the default, so a missing key or value is told apart
            ' from an empty one. The second read uses String.Empty so CType receives a string; a
            ' non-string value that cannot convert ends in the Catch and returns empty.
            If My.Computer.Registry.GetValue(path, key, Nothing) IsNot Nothing Then
                Return CType(My.Computer.Registry.GetValue(path, key, String.Empty), String)
            End If
        Catch ex As Exception

        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Strips vbNullChar, cleans the path and joins fileName with one separator. C:\Sim with x.exe
    ''' and C:\Sim\ with x.exe both test C:\Sim\x.exe, and a trailing / is kept as the separator.
    ''' Any exception returns False.
    ''' </summary>
    Private Function is_file_path_valid(path As String, fileName As String) As Boolean
        Try
            path = Replace(path.Trim, vbNullChar, String.Empty).Trim
            Dim rootPath As String = clean_path_of_null(path.Trim).Trim
            Select Case Right(rootPath.Trim, 1)
                Case "\"
                    rootPath &= fileName
                Case "/"
                    rootPath &= fileName
                Case Else
                    rootPath &= "\" & fileName
            End Select
            Return My.Computer.FileSystem.FileExists(rootPath)
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Writes one element of the form &lt;name&gt;val&lt;/name&gt; at the writer's current
    ''' position.
    ''' </summary>
    Private Sub write_xml_item(ByRef wtr As XmlWriter, name As String, val As String)
        wtr.WriteStartElement(name)
        wtr.WriteString(val)
        wtr.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Makes sure the simulator starts the client executable. For the type checked below it writes
    ''' a separate add-on XML and stops. Otherwise it edits exe.xml next to the cfg file: an entry
    ''' with the current path is left alone, a stale entry is replaced, and a missing file is
    ''' created.
    ''' </summary>
    Private Sub verify_add_launch_addon(ByRef info As UI.fltsimulator_info, isPrepar3d As Boolean)
        'check if UT entry is present in launch addons list. If not, add
        Dim p As String = info.cfgPath
        Dim path_expression As String = productPath & "\utl_client.exe"
        ' Forward slashes are turned into backslashes so the path written here matches the one
        ' compared in check_ut_included on later runs.
        path_expression = Replace(path_expression, "/", "\")
        'in PREPAR3d 4 UT uses its own custom XML aircraft documents
        If isPrepar3d Then
            ' The whole path is lowercased before the cfg file name is swapped for exe.xml. That
            ' works on the case-insensitive Windows file system and lets the lowercase search text
            ' match whatever case the stored cfgPath uses.
            p = p.ToLower.Replace("prepar3d.cfg", "exe.xml")
            'write new file here only for P3D4 (FSX already generates the file)
            If info.fsType = fltsim_type.fsx_p3d_4 Then
                Dim aircraft_expression As String = productPath & "\utLive Aircraft"
                aircraft_expression = Replace(aircraft_expression, "/", "\")
                add_ut_prepar3d4_addon_xml(path_expression, aircraft_expression)
                Return
            End If
        Else
            p = p.ToLower.Replace("fsx_se.cfg", "exe.xml").Replace("fsx.cfg", "exe.xml")
        End If

        If My.Computer.FileSystem.FileExists(p) Then


            'open file and check if utLive config XML node is included
            Dim xmlList As List(Of String) = check_ut_included(p, path_expression)
            ' Nothing means either that an entry with this exact path already exists or that the
            ' file could not be read; in both cases the file is left unchanged.
            If xmlList IsNot Nothing Then
                'if no utlive config is included, add at bottom of file
                add_ut_exe_xml(p, path_expression, xmlList)
            End If
        Else
            'create new XML docunment and return
            Dim wtr As XmlWriter
            Dim settings As New XmlWriterSettings
            settings.Indent = True
            ' A new launch document is created with one Launch.Addon entry. Its Name text is the
            ' same marker that check_ut_included looks for, so later runs recognise the entry.
            wtr = XmlWriter.Create(p, settings)
            wtr.WriteStartDocument()
            wtr.WriteStartElement("SimBase.Document")
            wtr.WriteAttributeString("Type", "Launch")
            wtr.WriteAttributeString("version", "1,0")
            write_xml_item(wtr, "Descr", "Launch")
            write_xml_item(wtr, "Filename", "EXE.xml")
            write_xml_item(wtr, "Disabled", "False")
            write_xml_item(wtr, "Launch.ManualLoad", "True")
            wtr.WriteStartElement("Launch.Addon")
            write_xml_item(wtr, "Disabled", "False")
            write_xml_item(wtr, "ManualLoad", "False")
            write_xml_item(wtr, "Name", "utLive fs client")
            write_xml_item(wtr, "Path", path_expression)
            write_xml_item(wtr, "NewConsole", "True")
            wtr.WriteEndElement()
            'end SimBase
            wtr.WriteEndElement()
            wtr.WriteEndDocument()
            wtr.Close()
        End If
    End Sub

    ''' <summary>
    ''' Reads the file line by line. It returns Nothing if a line containing "utlive fs client" (any
    ''' case) is followed by a Path line equal to clientPath, ignoring case and surrounding spaces,
    ''' or if reading fails. Otherwise it returns the file's lines with any stale client entry
    ''' removed.
    ''' </summary>
    Private Function check_ut_included(fileName As String, clientPath As String) As List(Of String)
        Dim lines As New List(Of String)
        Dim has_utlisting As Boolean = False
        Dim skip_line_end As Boolean = False
        Dim found_item As Boolean = False
        Try

            Dim sr As New IO.StreamReader(fileName)
            Do While sr.EndOfStream = False
                Dim l As String = sr.ReadLine
                If InStr(l.Trim.ToLower, "utlive fs client", CompareMethod.Text) > 0 Then
                    'it contains a utlive addon configuration
                    has_utlisting = True
                    lines.Add(l)
                    Continue Do
                End If

                ' The line straight after the marker is taken as the entry's path, with the <Path>
                ' tags and surrounding spaces stripped before the comparison.
                If has_utlisting Then
                    'line is utlive path: remove trailing white spaces, CrLf, and documentation tags
                    has_utlisting = False
                    l = l.Trim
                    l = Replace(l, "<Path>", String.Empty)
                    l = Replace(l, "</Path>", String.Empty)
                    ' On a mismatch, the four RemoveAt calls drop the Name line plus the three
                    ' lines before it (ManualLoad, Disabled and the Launch.Addon opening tag), and
                    ' the two flags then skip the next two lines. In the layout written by this
                    ' class, that removes the whole seven-line entry.
                    If l.Trim.ToLower = clientPath.Trim.ToLower Then
                        sr.Close()
                        sr.Dispose()
                        Return Nothing
                    Else
                        'remove xml launch items from array and signal end of array
                        lines.RemoveAt(lines.Count - 1)
                        lines.RemoveAt(lines.Count - 1)
                        lines.RemoveAt(lines.Count - 1)
                        lines.RemoveAt(lines.Count - 1)
                        skip_line_end = True
                        found_item = True
                    End If
                Else
                    'otherwise, add line to temp
                    If skip_line_end = False AndAlso found_item = False Then
                        ' Both flags are set together. The first later line clears skip_line_end,
                        ' and the second clears found_item; both lines are dropped. Copying then
                        ' resumes with the third line.
                        lines.Add(l)
                    ElseIf skip_line_end Then
                        skip_line_end = False
                    ElseIf found_item Then
                        found_item = False
                    End If
                End If
            Loop
            sr.Close()
            sr.Dispose()
            Return lines
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    Private Sub add_ut_exe_xml(fileName As String, clientPath As String, ByRef xmlList As List(Of String))
        Try
            ' Opening with append set to False truncates the file, which is then rebuilt from
            ' xmlList. The new entry goes just before the last kept line, which is expected to be
            ' the document's closing tag.
            Dim sr As New IO.StreamWriter(fileName, False)
            'rewrite array until end line
            For i As Integer = 0 To xmlList.Count - 2
                sr.WriteLine(xmlList(i))
            Next
            'write new xml configuration to file
            sr.WriteLine("  <Launch.Addon>")
            sr.WriteLine("    <Disabled>False</Disabled>")
            sr.WriteLine("    <ManualLoad>False</ManualLoad>")
            sr.WriteLine("    <Name>utLive fs client</Name>")
            ' The path is inserted as written and trimmed, and the Name line uses the marker text,
            ' so check_ut_included will accept this entry on the next run.
            Dim line As String = "    <Path>" & clientPath.Trim & "</Path>"
            sr.WriteLine(line)

            sr.WriteLine("    <NewConsole>True</NewConsole>")
            sr.WriteLine("  </Launch.Addon>")
            ' The last line read from the original file is written last, so the added entry ends
            ' up inside the root element.
            sr.WriteLine(xmlList(xmlList.Count - 1))
            sr.Close()
            sr.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes add-on.xml in a utLive folder under the user's Documents add-ons folder. The file
    ''' declares two components: the client executable as an EXE and the aircraft folder as
    ''' SimObjects. Any error is swallowed.
    ''' </summary>
    Private Sub add_ut_prepar3d4_addon_xml(clientPath As String, aircraftPath As String)
        Try
            Dim xmlPath As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\Prepar3d v4 Add-ons"
            Dim utlPath As String = xmlPath & "\utLive"
            If Directory.Exists(xmlPath) = False Then
                ' CreateDirectory also creates any missing parent folders, so this one call
                ' creates both the add-ons folder and its utLive subfolder.
                Directory.CreateDirectory(utlPath)
            Else
                If Directory.Exists(utlPath) = False Then
                    Directory.CreateDirectory(utlPath)
                End If
            End If
            Dim aoPath As String = utlPath & "\add-on.xml"
            ' The file is overwritten on every call, so its two paths always reflect the latest
            ' productPath.
            Dim sr As New IO.StreamWriter(aoPath, False)
            Dim line As String = "<?xml version=""1.0""?>"
            sr.WriteLine(line)
            line = "<SimBase.Document id=""add-on"" version=""4,0"" Type=""AddOnXml"">"
            sr.WriteLine(line)
            sr.WriteLine("  <Addon.Name>Ultimate Traffic Live</Addon.Name>")
            sr.WriteLine("  <Addon.Description>Real, scheduled, commercial ai aircraft traffic, for support please visit www.tellania.com</Addon.Description>")
            sr.WriteLine("  <Addon.Component>")
            sr.WriteLine("    <Category>EXE</Category>")
            line = "    <Path>" & clientPath.Trim & "</Path>"
            sr.WriteLine(line)
            sr.WriteLine("  </Addon.Component>")
            sr.WriteLine("  <Addon.Component>")
            sr.WriteLine("    <Category>SimObjects</Category>")
            line = "    <Path>" & aircraftPath.Trim & "</Path>"
            sr.WriteLine(line)
            sr.WriteLine("  </Addon.Component>")
            sr.WriteLine("</SimBase.Document>")

            sr.Close()
            sr.Dispose()
        Catch ex As Exception

        End Try
    End Sub

#End Region


End Class
