' Holds the program's interface and simulator settings as one observable object, saves it to
' ui_settings.xml in a folder the caller gives, and keeps one shared instance. GetSingleton builds
' a default instance under a lock, which also creates the shared serializer, and then
' load_settings replaces that instance with the deserialized file if the file exists. Most
' property setters store the value and raise OnPropertyChanged from the PropertyChange base. A few
' also derive state: noga and nobiz rebuild their pipe-split lists, and simInfo updates simType.
' save_settings cleans the simulator paths before writing the shared instance, Clone builds a copy
' with most nested objects cloned, and Equals compares a chosen set of fields.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Xml.Serialization

Namespace UI

    ''' <summary>
    ''' Container for UI specific settings.
    ''' </summary>
    <Serializable()>
    Public Class settings_information : Inherits PropertyChange : Implements ICloneable

        ''' <summary>
        ''' One serializer is shared by all instances, and the first constructor call creates it.
        ''' load_settings is Shared and uses this field, so at least one instance must be built
        ''' before a load.
        ''' </summary>
        Private Shared settingsInformation_Serializer As XmlSerializer
        ''' <summary>
        ''' The one instance GetSingleton hands out. It is set on the first call and may then be
        ''' replaced by load_settings with the object read from disk, so callers should take it from
        ''' GetSingleton and not keep an older reference from before loading.
        ''' </summary>
        Private Shared _thisInstance As settings_information
        Private _doLogging As Boolean = False
        ''' <summary>
        ''' The default logging level is 2 until a loaded file or a caller changes it.
        ''' </summary>
        Private _logLevel As Integer = 2
        Private _use24Hour As Boolean = False
        Private _selectedAirport As New fltinfo.airport_information
        Private _SetupBoardType As StatusBoardType
        Private _drawLabels As Boolean = True
        Private _drawNight As Boolean = True
        Private _drawAirport As Boolean = True
        Private _drawBorders As Boolean = True
        Private _selectedPreset As New visualization.flightview.map_location
        Private _showDomestic As Boolean = True
        Private _showInternational As Boolean = True
        Private _onlyEquipment As String = String.Empty
        Private _onlyAirline As String = String.Empty
        Private _onlyAirport As String = String.Empty
        Private _notEquipment As String = String.Empty
        Private _notAirline As String = String.Empty
        Private _notAirport As String = String.Empty
        Private _limitType As simLimitType = simLimitType.by_only
        Private _limitInSim As Boolean = True
        Private _programVersion As String = "1.0.0.0"
        ''' <summary>
        ''' Now is evaluated each time an instance is built, so a default instance holds its
        ''' construction time. A value in a loaded file replaces it.
        ''' </summary>
        Private _programUpdate As Date = Now
        Private _simulatorNoNag As Boolean = False
        Private _uiNoNag As Boolean = False
        Private _simSettings As New simulator_settings
        Private _simKeystrokes As New simulator_keystrokes
        ''' <summary>
        ''' Each simulator entry starts with a display name and its fltsim_type. A loaded file that
        ''' contains these elements replaces them.
        ''' </summary>
        Private _fsx_info As New fltsimulator_info("Microsoft® FSX", fltsim_type.fsx)
        Private _p3d2_info As New fltsimulator_info("Lockheed Martin® Prepar3D v2", fltsim_type.prepar3d2)
        Private _p3d3_info As New fltsimulator_info("Lockheed Martin® Prepar3D v3", fltsim_type.prepar3d3)
        Private _p3d4_info As New fltsimulator_info("Lockheed Martin® Prepar3D v4", fltsim_type.prepar3d4)
        Private _steam_info As New fltsimulator_info("Dovetail Games® FSX Steam Edition", fltsim_type.steam)
        ''' <summary>
        ''' Unlike the named simulator entries, these two start from the parameterless
        ''' fltsimulator_info constructor.
        ''' </summary>
        Private _fsInfo As New fltsimulator_info()
        Private _addons As New List(Of fltinfo.addon_schedule_information)
        Private _contrails As Integer = 60
        Private _densityAirlines As Integer = 100
        Private _densityGenAv As Integer = 100
        Private _labelColor As String = "red"
        Private _labelDelay As New label_time_information
        Private _labelSelect As New label_selection_information
        Private _repaintSort As RepaintSortType = RepaintSortType.equipment
        Private _hidePopups As Boolean = False
        Private _hideToolTips As Boolean = False
        Private _currentLanguage As String = "English"
        Private _maintenancePercentage As Integer = 5
        Private _doWeatherDelay As Boolean = True
        ''' <summary>
        ''' The simulator info is not serialized (see the XmlIgnore on simInfo), so after a load
        ''' this stays a fresh default object, and only simType carries the choice across saves.
        ''' </summary>
        Private _simInfo As New fltsimulator_info()
        Private _simType As fltsim_type = fltsim_type.fsx
        Private _selEquipment As String = String.Empty
        Private _selCarrier As String = String.Empty
        Private _selOperator As String = String.Empty
        Private _aiOnly As Boolean = True
        Private _useGenericPaints As Boolean = False
        ''' <summary>
        ''' These two strings hold pipe-separated entries. Their setters keep _nogaList and
        ''' _nobizList in step with them.
        ''' </summary>
        Private _noga As String = String.Empty
        Private _nobiz As String = String.Empty
        Private _doUnconnected As Boolean = True
        ''' <summary>
        ''' The lists are derived from _noga and _nobiz and are never written to the file
        ''' themselves.
        ''' </summary>
        Private _nogaList As New List(Of String)
        Private _nobizList As New List(Of String)
        Private _metarAddress As String = "http://aviationweather.gov/adds/dataserver_current/current/metars.cache.xml.gz"
        Private _connectivityAddress As String = "http://www.google.com"
        ''' <summary>
        ''' Guards the check-and-create in GetSingleton, so concurrent first calls build and load
        ''' only one instance.
        ''' </summary>
        Private Shared PadLock As New Object

        ''' <summary>
        ''' This list is not persisted. When the deserializer sets noga through its setter, the list
        ''' is rebuilt from that string, so the saved string is the only source for it.
        ''' </summary>
        <XmlIgnore()>
        Public Property nogaList As List(Of String)
            Get
                Return _nogaList
            End Get
            Set(value As List(Of String))
                _nogaList = value
            End Set
        End Property

        ''' <summary>
        ''' Like nogaList, this list is rebuilt from the nobiz string and is left out of the XML.
        ''' </summary>
        <XmlIgnore()>
        Public Property nobizList As List(Of String)
            Get
                Return _nobizList
            End Get
            Set(value As List(Of String))
                _nobizList = value
            End Set
        End Property

        ''' <summary>
        ''' Setters in this class raise OnPropertyChanged with a name literal that must match the
        ''' property name exactly, or bound listeners miss the change. The event fires even when the
        ''' new value equals the old one.
        ''' </summary>
        Public Property doLogging As Boolean
            Get
                Return _doLogging
            End Get
            Set(value As Boolean)
                _doLogging = value
                OnPropertyChanged("doLogging")
            End Set
        End Property

        Public Property logLevel As Integer
            Get
                Return _logLevel
            End Get
            Set(value As Integer)
                _logLevel = value
                OnPropertyChanged("logLevel")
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

        Public Property selectedAirport As fltinfo.airport_information
            Get
                Return _selectedAirport
            End Get
            Set(value As fltinfo.airport_information)
                _selectedAirport = value
                OnPropertyChanged("selectedAirport")
            End Set
        End Property

        Public Property SetupBoardType As StatusBoardType
            Get
                Return _SetupBoardType
            End Get
            Set(value As StatusBoardType)
                _SetupBoardType = value
                OnPropertyChanged("SetupBoardType")
            End Set
        End Property

        Public Property drawBorders As Boolean
            Get
                Return _drawBorders
            End Get
            Set(value As Boolean)
                _drawBorders = value
                OnPropertyChanged("drawBorders")
            End Set
        End Property

        Public Property drawLabels As Boolean
            Get
                Return _drawLabels
            End Get
            Set(value As Boolean)
                _drawLabels = value
                OnPropertyChanged("drawLabels")
            End Set
        End Property

        Public Property drawNight As Boolean
            Get
                Return _drawNight
            End Get
            Set(value As Boolean)
                _drawNight = value
                OnPropertyChanged("drawNight")
            End Set
        End Property

        Public Property drawAirport As Boolean
            Get
                Return _drawAirport
            End Get
            Set(value As Boolean)
                _drawAirport = value
                OnPropertyChanged("drawAirport")
            End Set
        End Property

        ''' <summary>
        ''' Assigning Nothing is ignored and raises no event, so this property never becomes Nothing
        ''' through its setter.
        ''' </summary>
        Public Property selectedPreset As visualization.flightview.map_location
            Get
                Return _selectedPreset
            End Get
            Set(value As visualization.flightview.map_location)
                If value IsNot Nothing Then
                    _selectedPreset = value
                    OnPropertyChanged("selectedPreset")
                End If
            End Set
        End Property

        Public Property showDomestic As Boolean
            Get
                Return _showDomestic
            End Get
            Set(value As Boolean)
                _showDomestic = value
                OnPropertyChanged("showDomestic")
            End Set
        End Property

        Public Property showInternational As Boolean
            Get
                Return _showInternational
            End Get
            Set(value As Boolean)
                _showInternational = value
                OnPropertyChanged("showInternational")
            End Set
        End Property

        Public Property onlyEquipment As String
            Get
                Return _onlyEquipment
            End Get
            Set(value As String)
                _onlyEquipment = value
                OnPropertyChanged("onlyEquipment")
            End Set
        End Property

        Public Property onlyAirline As String
            Get
                Return _onlyAirline
            End Get
            Set(value As String)
                _onlyAirline = value
                OnPropertyChanged("onlyAirline")
            End Set
        End Property

        Public Property onlyAirport As String
            Get
                Return _onlyAirport
            End Get
            Set(value As String)
                _onlyAirport = value
                OnPropertyChanged("onlyAirport")
            End Set
        End Property

        Public Property notEquipment As String
            Get
                Return _notEquipment
            End Get
            Set(value As String)
                _notEquipment = value
                OnPropertyChanged("notEquipment")
            End Set
        End Property

        Public Property notAirline As String
            Get
                Return _notAirline
            End Get
            Set(value As String)
                _notAirline = value
                OnPropertyChanged("notAirline")
            End Set
        End Property

        Public Property notAirport As String
            Get
                Return _notAirport
            End Get
            Set(value As String)
                _notAirport = value
                OnPropertyChanged("notAirport")
            End Set
        End Property

        Public Property limitType As simLimitType
            Get
                Return _limitType
            End Get
            Set(value As simLimitType)
                _limitType = value
                OnPropertyChanged("limitType")
            End Set
        End Property

        Public Property limitInSim As Boolean
            Get
                Return _limitInSim
            End Get
            Set(value As Boolean)
                _limitInSim = value
                OnPropertyChanged("limitInSim")
            End Set
        End Property

        Public Property programVersion As String
            Get
                Return _programVersion
            End Get
            Set(value As String)
                _programVersion = value
                OnPropertyChanged("programVersion")
            End Set
        End Property

        Public Property programUpdate As Date
            Get
                Return _programUpdate
            End Get
            Set(value As Date)
                _programUpdate = value
                OnPropertyChanged("programUpdate")
            End Set
        End Property

        Public Property simulatorNoNag As Boolean
            Get
                Return _simulatorNoNag
            End Get
            Set(value As Boolean)
                _simulatorNoNag = value
                OnPropertyChanged("simulatorNoNag")
            End Set
        End Property

        Public Property uiNoNag As Boolean
            Get
                Return _uiNoNag
            End Get
            Set(value As Boolean)
                _uiNoNag = value
                OnPropertyChanged("uiNoNag")
            End Set
        End Property

        Public Property simSettings As simulator_settings
            Get
                Return _simSettings
            End Get
            Set(value As simulator_settings)
                _simSettings = value
                OnPropertyChanged("simSettings")
            End Set
        End Property

        Public Property simKeystrokes As simulator_keystrokes
            Get
                Return _simKeystrokes
            End Get
            Set(value As simulator_keystrokes)
                _simKeystrokes = value
                OnPropertyChanged("simKeystrokes")
            End Set
        End Property

        Public Property fsx_info As fltsimulator_info
            Get
                Return _fsx_info
            End Get
            Set(value As fltsimulator_info)
                _fsx_info = value
                OnPropertyChanged("fsx_info")
            End Set
        End Property

        Public Property p3d2_info As fltsimulator_info
            Get
                Return _p3d2_info
            End Get
            Set(value As fltsimulator_info)
                _p3d2_info = value
                OnPropertyChanged("p3d2_info")
            End Set
        End Property

        Public Property p3d3_info As fltsimulator_info
            Get
                Return _p3d3_info
            End Get
            Set(value As fltsimulator_info)
                _p3d3_info = value
                OnPropertyChanged("p3d3_info")
            End Set
        End Property

        Public Property p3d4_info As fltsimulator_info
            Get
                Return _p3d4_info
            End Get
            Set(value As fltsimulator_info)
                _p3d4_info = value
                OnPropertyChanged("p3d4_info")
            End Set
        End Property

        Public Property steam_info As fltsimulator_info
            Get
                Return _steam_info
            End Get
            Set(value As fltsimulator_info)
                _steam_info = value
                OnPropertyChanged("steam_info")
            End Set
        End Property

        Public Property fsInfo As fltsimulator_info
            Get
                Return _fsInfo
            End Get
            Set(value As fltsimulator_info)
                _fsInfo = value
                OnPropertyChanged("fsInfo")
            End Set
        End Property

        Public Property addons As List(Of fltinfo.addon_schedule_information)
            Get
                Return _addons
            End Get
            Set(value As List(Of fltinfo.addon_schedule_information))
                _addons = value
                OnPropertyChanged("addons")
            End Set
        End Property

        Public Property contrails As Integer
            Get
                Return _contrails
            End Get
            Set(value As Integer)
                _contrails = value
                OnPropertyChanged("contrails")
            End Set
        End Property

        Public Property densityAirlines As Integer
            Get
                Return _densityAirlines
            End Get
            Set(value As Integer)
                _densityAirlines = value
                OnPropertyChanged("densityAirlines")
            End Set
        End Property

        Public Property densityGenAv As Integer
            Get
                Return _densityGenAv
            End Get
            Set(value As Integer)
                _densityGenAv = value
                OnPropertyChanged("densityGenAv")
            End Set
        End Property

        Public Property labelColor As String
            Get
                Return _labelColor
            End Get
            Set(value As String)
                _labelColor = value
                OnPropertyChanged("labelColor")
            End Set
        End Property

        Public Property labelDelay As label_time_information
            Get
                Return _labelDelay
            End Get
            Set(value As label_time_information)
                _labelDelay = value
                OnPropertyChanged("labelDelay")
            End Set
        End Property

        Public Property labelSelect As label_selection_information
            Get
                Return _labelSelect
            End Get
            Set(value As label_selection_information)
                _labelSelect = value
                OnPropertyChanged("labelSelect")
            End Set
        End Property

        Public Property repaintSort As RepaintSortType
            Get
                Return _repaintSort
            End Get
            Set(value As RepaintSortType)
                _repaintSort = value
                OnPropertyChanged("repaintSort")
            End Set
        End Property

        Public Property hidePopups As Boolean
            Get
                Return _hidePopups
            End Get
            Set(value As Boolean)
                _hidePopups = value
                OnPropertyChanged("hidePopups")
            End Set
        End Property

        Public Property hideToolTips As Boolean
            Get
                Return _hideToolTips
            End Get
            Set(value As Boolean)
                _hideToolTips = value
                OnPropertyChanged("hideToolTips")
            End Set
        End Property

        Public Property currentLanguage As String
            Get
                Return _currentLanguage
            End Get
            Set(value As String)
                _currentLanguage = value
                OnPropertyChanged("currentLanguage")
            End Set
        End Property

        Public Property maintenancePercentage As Integer
            Get
                Return _maintenancePercentage
            End Get
            Set(value As Integer)
                _maintenancePercentage = value
                OnPropertyChanged("maintenancePercentage")
            End Set
        End Property

        Public Property doWeatherDelay As Boolean
            Get
                Return _doWeatherDelay
            End Get
            Set(value As Boolean)
                _doWeatherDelay = value
                OnPropertyChanged("doWeatherDelay")
            End Set
        End Property

        ''' <summary>
        ''' Excluded from the XML. The simulator choice persists only through simType, which this
        ''' setter keeps in step.
        ''' </summary>
        <XmlIgnore()>
        Public Property simInfo As fltsimulator_info
            Get
                Return _simInfo
            End Get
            Set(value As fltsimulator_info)
                ' Assigning Nothing leaves both simInfo and simType unchanged and raises no event.
                If value IsNot Nothing Then
                    _simInfo = value
                    OnPropertyChanged("simInfo")
                    ' Going through the simType property raises a second change event for
                    ' "simType" after the one for "simInfo". For example, assigning an info whose
                    ' fsType is prepar3d4 sets simType to prepar3d4.
                    Me.simType = value.fsType
                End If
            End Set
        End Property

        ''' <summary>
        ''' simType can also be set on its own, which does not update simInfo. The two can therefore
        ''' differ until simInfo is assigned again.
        ''' </summary>
        Public Property simType As fltsim_type
            Get
                Return _simType
            End Get
            Set(value As fltsim_type)
                _simType = value
                OnPropertyChanged("simType")
            End Set
        End Property

        Public Property selEquipment As String
            Get
                Return _selEquipment
            End Get
            Set(value As String)
                _selEquipment = value
                OnPropertyChanged("selEquipment")
            End Set
        End Property

        Public Property selCarrier As String
            Get
                Return _selCarrier
            End Get
            Set(value As String)
                _selCarrier = value
                OnPropertyChanged("selCarrier")
            End Set
        End Property

        Public Property selOperator As String
            Get
                Return _selOperator
            End Get
            Set(value As String)
                _selOperator = value
                OnPropertyChanged("selOperator")
            End Set
        End Property

        Public Property aiOnly As Boolean
            Get
                Return _aiOnly
            End Get
            Set(value As Boolean)
                _aiOnly = value
                OnPropertyChanged("aiOnly")
            End Set
        End Property

        Public Property useGenericPaints As Boolean
            Get
                Return _useGenericPaints
            End Get
            Set(value As Boolean)
                _useGenericPaints = value
                OnPropertyChanged("useGenericPaints")
            End Set
        End Property

        Public Property noga As String
            Get
                Return _noga
            End Get
            Set(value As String)
                _noga = value
                OnPropertyChanged("noga")
                ' VB compares Nothing equal to String.Empty, so both leave nogaList empty. Any
                ' other string is split on "|". For example, "C172|PA28" gives two entries, and
                ' "A||B" gives three, the middle one empty. Duplicates are kept.
                If value <> String.Empty Then
                    ' Clear empties the old list object before Split supplies a new one, so any
                    ' outside reference to the previous list ends up empty rather than stale.
                    nogaList.Clear()
                    nogaList = value.Split("|"c).ToList
                Else
                    ' For an empty value the same list object is kept and only emptied.
                    nogaList.Clear()
                End If
            End Set
        End Property

        Public Property nobiz As String
            Get
                Return _nobiz
            End Get
            Set(value As String)
                _nobiz = value
                OnPropertyChanged("nobiz")
                ' VB compares Nothing equal to String.Empty, so both leave nobizList empty.
                ' Any other string is split on "|" as for noga.
                If value <> String.Empty Then
                    ' Like noga, the old list is emptied in place and then replaced by the freshly
                    ' split list.
                    nobizList.Clear()
                    nobizList = value.Split("|"c).ToList
                Else
                    nobizList.Clear()
                End If
            End Set
        End Property

        Public Property doUnconnected As Boolean
            Get
                Return _doUnconnected
            End Get
            Set(value As Boolean)
                _doUnconnected = value
                OnPropertyChanged("doUnconnected")
            End Set
        End Property

        ''' <summary>
        ''' The addresses the simulation engine reads: the METAR feed (a gzipped XML file) and the
        ''' page it opens to see whether the internet can be reached.
        ''' </summary>
        Public Property metarAddress As String
            Get
                Return _metarAddress
            End Get
            Set(value As String)
                _metarAddress = value
                OnPropertyChanged("metarAddress")
            End Set
        End Property

        Public Property connectivityAddress As String
            Get
                Return _connectivityAddress
            End Get
            Set(value As String)
                _connectivityAddress = value
                OnPropertyChanged("connectivityAddress")
            End Set
        End Property

        ''' <summary>
        ''' XmlSerializer.FromTypes returns one serializer per type in the array, so element 0 is
        ''' the serializer for this class. It is created only while the shared field is Nothing.
        ''' Later constructions, including the ones XmlSerializer performs while deserializing, find
        ''' it already set.
        ''' </summary>
        Public Sub New()
            Dim arrayOfTypes(0) As Type
            arrayOfTypes(0) = GetType(settings_information)
            If settingsInformation_Serializer Is Nothing Then settingsInformation_Serializer = XmlSerializer.FromTypes(arrayOfTypes)(0)
        End Sub

        ''' <summary>
        ''' thePath is used only on the call that creates the instance. Later calls return the
        ''' existing instance whatever path they pass.
        ''' </summary>
        Public Shared Function GetSingleton(ByVal thePath As String) As settings_information
            SyncLock (PadLock)
                If _thisInstance Is Nothing Then
                    ' The instance is built before loading because its constructor creates the
                    ' shared serializer that load_settings needs. It also serves as the defaults
                    ' if no file is found.
                    _thisInstance = New settings_information
                    ' If Deserialize throws here, the exception leaves GetSingleton, but
                    ' _thisInstance already holds the default object. Later calls then return
                    ' those defaults without trying to load again.
                    Call load_settings(thePath)
                End If
                Return _thisInstance
            End SyncLock
        End Function

        Private Shared Sub load_settings(ByVal thePath As String)
            Dim filePath As String = thePath & "\ui_settings.xml"
            ' When the file is missing, nothing changes and the default instance built by
            ' GetSingleton stays in place.
            If My.Computer.FileSystem.FileExists(filePath) Then
                Using theReader As New StreamReader(filePath)
                ' The deserialized object replaces the shared instance outright. Its values come
                ' from the file, and elements the file lacks keep the field initializers run by
                ' the constructor.
                _thisInstance = CType(settingsInformation_Serializer.Deserialize(theReader), settings_information)
                theReader.Close()
                End Using
            End If
        End Sub

        ''' <summary>
        ''' The simulator info objects cleaned here are the ones on this object, while the XML
        ''' written below is the shared _thisInstance. The two are the same object when
        ''' save_settings is called on the instance GetSingleton returned.
        ''' </summary>
        Public Sub save_settings(ByVal thePath As String)
            ' Each simulator path is stripped of characters that are not allowed in a file path,
            ' and of nulls, before writing. Entries that are Nothing are skipped.
            If fsx_info IsNot Nothing Then Call remove_null_characters(fsx_info)
            If p3d2_info IsNot Nothing Then Call remove_null_characters(p3d2_info)
            If p3d3_info IsNot Nothing Then Call remove_null_characters(p3d3_info)
            If p3d4_info IsNot Nothing Then Call remove_null_characters(p3d4_info)
            If steam_info IsNot Nothing Then Call remove_null_characters(steam_info)
            If fsInfo IsNot Nothing Then Call remove_null_characters(fsInfo)
            ' Uses the same folder-plus-file-name rule as load_settings, so a save followed by a
            ' load with the same thePath reads back this file.
            Dim filePath As String = thePath & "\ui_settings.xml"
            ' StreamWriter creates the file or overwrites an existing one and writes UTF-8 text.
            Dim theWriter As New StreamWriter(filePath)
            ' A new serializer is built from the instance's runtime type on each save, rather than
            ' reusing the shared one that load_settings uses.
            Dim x As New XmlSerializer(_thisInstance.GetType)
            x.Serialize(theWriter, _thisInstance)
            theWriter.Close()
        End Sub

        ''' <summary>
        ''' Cleans the path stored in a simulator info object in place. info.path must not be
        ''' Nothing, because Trim is called on it directly.
        ''' </summary>
        Private Sub remove_null_characters(ByVal info As fltsimulator_info)
            Dim originalPath As String = info.path.Trim
            ' An empty or all-blank path returns early and leaves the stored value unchanged, even
            ' if it holds surrounding spaces.
            If originalPath.Trim = String.Empty Then Exit Sub
            ' The character class removes *, ?, ", <, >, |, carriage return and line feed anywhere
            ' in the path. Colons and backslashes remain, so "C:\FSX\fsx.exe" passes through
            ' unchanged while "C:\FSX?\r\n" becomes "C:\FSX".
            Dim noNullPath As String = Regex.Replace(originalPath, "[*?""<>|\r\n]", String.Empty, RegexOptions.Singleline) 'replaces invalid characters with String.Empty;, replaces nulls with String.Empty;
            ' Embedded null characters, which the regex does not cover, are removed separately.
            ' For example, "C:\P3D" followed by two nulls becomes "C:\P3D". The result is trimmed
            ' again in case the removals exposed spaces.
            noNullPath = Replace(noNullPath, vbNullChar, String.Empty).Trim
            info.path = noNullPath.Trim
        End Sub

        ''' <summary>
        ''' Creates a new copy of an instance in memory.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            ' The copy is built through the normal constructor, so it starts with all field
            ' defaults and then takes each value through the property setters, raising change
            ' events on the copy.
            Dim newSetting As New settings_information
            With newSetting
                .doLogging = Me.doLogging
                .logLevel = Me.logLevel
                .drawAirport = Me.drawAirport
                .drawBorders = Me.drawBorders
                .drawLabels = Me.drawLabels
                .drawNight = Me.drawNight
                .limitType = Me.limitType
                .limitInSim = Me.limitInSim
                .notAirline = Me.notAirline
                .notAirport = Me.notAirport
                .notEquipment = Me.notEquipment
                .onlyAirline = Me.onlyAirline
                .onlyAirport = Me.onlyAirport
                .onlyEquipment = Me.onlyEquipment
                .programUpdate = Me.programUpdate
                .programVersion = Me.programVersion
                ' Clone is called on selectedAirport, selectedPreset, simKeystrokes, simSettings,
                ' each simulator info, labelSelect and fsInfo without a null check, so all of them
                ' must be set before Clone is called.
                .selectedAirport = CType(Me.selectedAirport.Clone, fltinfo.airport_information)
                .selectedPreset = CType(Me.selectedPreset.Clone, visualization.flightview.map_location)
                .SetupBoardType = Me.SetupBoardType
                .showDomestic = Me.showDomestic
                .showInternational = Me.showInternational
                .simulatorNoNag = Me.simulatorNoNag
                .uiNoNag = Me.uiNoNag
                .use24Hour = Me.use24Hour
                .simKeystrokes = CType(Me.simKeystrokes.Clone, simulator_keystrokes)
                .simSettings = CType(Me.simSettings.Clone, simulator_settings)
                ' The simulator info objects are cloned, so a path chosen on the original
                ' differs from the copy. labelDelay and simInfo are assigned by reference.
                .fsx_info = CType(Me.fsx_info.Clone, fltsimulator_info)
                .p3d2_info = CType(Me.p3d2_info.Clone, fltsimulator_info)
                .p3d3_info = CType(Me.p3d3_info.Clone, fltsimulator_info)
                .p3d4_info = CType(Me.p3d4_info.Clone, fltsimulator_info)
                .steam_info = CType(Me.steam_info.Clone, fltsimulator_info)
                .contrails = Me.contrails
                .densityAirlines = Me.densityAirlines
                .densityGenAv = Me.densityGenAv
                .labelColor = Me.labelColor
                .labelDelay = Me.labelDelay
                .labelSelect = CType(Me.labelSelect.Clone, label_selection_information)
                .repaintSort = Me.repaintSort
                .fsInfo = CType(Me.fsInfo.Clone, fltsimulator_info)
                .hidePopups = Me.hidePopups
                .hideToolTips = Me.hideToolTips
                .currentLanguage = Me.currentLanguage
                .maintenancePercentage = Me.maintenancePercentage
                .doWeatherDelay = Me.doWeatherDelay
                ' Assigning simInfo also sets the copy's simType from simInfo.fsType. The next
                ' line then sets simType to the original's value, so the copy ends with the same
                ' simType as the original even if the two differed there.
                .simInfo = Me.simInfo
                .simType = Me.simType
                .selEquipment = Me.selEquipment
                .selCarrier = Me.selCarrier
                .selOperator = Me.selOperator
                .aiOnly = Me.aiOnly
                .useGenericPaints = Me.useGenericPaints
                ' The noga and nobiz setters rebuild the copy's nogaList and nobizList from these
                ' strings.
                .noga = Me.noga
                .nobiz = Me.nobiz
                .doUnconnected = Me.doUnconnected
                .metarAddress = Me.metarAddress
                .connectivityAddress = Me.connectivityAddress
            End With
            ' Addons are appended, each one cloned, to the copy's own list, which is empty from
            ' the constructor at this point.
            For Each addon As fltinfo.addon_schedule_information In Me.addons
                newSetting.addons.Add(CType(addon.Clone, fltinfo.addon_schedule_information))
            Next
            ' nogaList was already filled by the noga setter above. It is cleared and refilled
            ' from the original's list, so the copy ends with the original's entries even if that
            ' list no longer matched its noga string. nobizList keeps the list built from nobiz.
            newSetting.nogaList.Clear()
            For Each nogaItem As String In Me.nogaList
                newSetting.nogaList.Add(nogaItem)
            Next
            Return newSetting
        End Function

        ''' <summary>
        ''' Checks only a few key fields (not image paths).
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Try
                If obj Is Nothing Then Return False
                ' The runtime types must match exactly, so an instance of a derived class never
                ' equals a plain settings_information.
                If Not (Me.GetType() Is obj.GetType()) Then Return False
                Dim p As settings_information = CType(obj, settings_information)
                If p.use24Hour <> Me.use24Hour Then Return False
                ' Nested objects are compared by a single key field, and only when both sides hold
                ' one. If either side's selectedAirport is Nothing, the check is skipped and does
                ' not cause inequality.
                If Me.selectedAirport IsNot Nothing AndAlso p.selectedAirport IsNot Nothing AndAlso p.selectedAirport.icao <> Me.selectedAirport.icao Then Return False
                If p.SetupBoardType <> Me.SetupBoardType Then Return False
                If p.drawLabels <> Me.drawLabels Then Return False
                If p.drawNight <> Me.drawNight Then Return False
                If p.drawAirport <> Me.drawAirport Then Return False
                If p.drawBorders <> Me.drawBorders Then Return False
                If Me.selectedPreset IsNot Nothing AndAlso p.selectedPreset IsNot Nothing AndAlso p.selectedPreset.label <> Me.selectedPreset.label Then Return False
                If p.showDomestic <> Me.showDomestic Then Return False
                If p.showInternational <> Me.showInternational Then Return False
                If p.onlyEquipment <> Me.onlyEquipment Then Return False
                If p.onlyAirport <> Me.onlyAirport Then Return False
                If p.onlyAirline <> Me.onlyAirline Then Return False
                If p.notEquipment <> Me.notEquipment Then Return False
                If p.notAirport <> Me.notAirport Then Return False
                If p.notAirline <> Me.notAirline Then Return False
                If p.limitType <> Me.limitType Then Return False
                If p.limitInSim <> Me.limitInSim Then Return False
                If p.simulatorNoNag <> Me.simulatorNoNag Then Return False
                If p.uiNoNag <> Me.uiNoNag Then Return False
                ' Only four simulator settings fields take part. If either side's simSettings is
                ' Nothing, the whole block is skipped.
                If Me.simSettings IsNot Nothing AndAlso p.simSettings IsNot Nothing Then
                    If p.simSettings.maxInject <> Me.simSettings.maxInject Then Return False
                    If p.simSettings.ongroundAltitude <> Me.simSettings.ongroundAltitude Then Return False
                    If p.simSettings.ongroundDistance <> Me.simSettings.ongroundDistance Then Return False
                    If p.simSettings.targetFrameRate <> Me.simSettings.targetFrameRate Then Return False
                End If
                If Me.simKeystrokes IsNot Nothing AndAlso p.simKeystrokes IsNot Nothing Then
                    If p.simKeystrokes.clear_approach <> Me.simKeystrokes.clear_approach Then Return False
                    If p.simKeystrokes.density_decrease <> Me.simKeystrokes.density_decrease Then Return False
                    If p.simKeystrokes.density_increase <> Me.simKeystrokes.density_increase Then Return False
                    If p.simKeystrokes.traffic_reset <> Me.simKeystrokes.traffic_reset Then Return False
                    If p.simKeystrokes.traffic_toggle <> Me.simKeystrokes.traffic_toggle Then Return False
                End If
                ' Each simulator info comparison uses fltsimulator_info.Equals, and only when both
                ' sides are set.
                If Me.fsx_info IsNot Nothing AndAlso p.fsx_info IsNot Nothing Then
                    If Not Me.fsx_info.Equals(p.fsx_info) Then Return False
                End If
                If Me.p3d2_info IsNot Nothing AndAlso p.p3d2_info IsNot Nothing Then
                    If Not Me.p3d2_info.Equals(p.p3d2_info) Then Return False
                End If
                If Me.p3d3_info IsNot Nothing AndAlso p.p3d3_info IsNot Nothing Then
                    If Not Me.p3d3_info.Equals(p.p3d3_info) Then Return False
                End If
                If Me.p3d4_info IsNot Nothing AndAlso p.p3d4_info IsNot Nothing Then
                    If Not Me.p3d4_info.Equals(p.p3d4_info) Then Return False
                End If
                If Me.steam_info IsNot Nothing AndAlso p.steam_info IsNot Nothing Then
                    If Not Me.steam_info.Equals(p.steam_info) Then Return False
                End If
                If Me.fsInfo IsNot Nothing AndAlso p.fsInfo IsNot Nothing Then
                    If Not p.fsInfo.Equals(Me.fsInfo) Then Return False
                End If
                ' Addons must match in count and position: element i is compared only with element
                ' i, and only on IsSelected. Two lists holding the same addons in a different
                ' order are therefore unequal whenever their IsSelected values differ position by
                ' position.
                If Me.addons IsNot Nothing AndAlso p.addons IsNot Nothing Then
                    'quick check on count
                    If p.addons.Count <> Me.addons.Count Then Return False
                    For i As Integer = 0 To p.addons.Count - 1
                        If p.addons(i).IsSelected <> Me.addons(i).IsSelected Then Return False
                    Next
                End If
                If p.contrails <> Me.contrails Then Return False
                If p.densityAirlines <> Me.densityAirlines Then Return False
                If p.densityGenAv <> Me.densityGenAv Then Return False
                If p.labelColor <> Me.labelColor Then Return False
                ' Only val is compared for labelDelay, and labelDelay and labelSelect are used
                ' without a null check.
                If p.labelDelay.val <> Me.labelDelay.val Then Return False
                If p.labelSelect.manufacturer <> Me.labelSelect.manufacturer Then Return False
                If p.labelSelect.model <> Me.labelSelect.model Then Return False
                If p.labelSelect.tail <> Me.labelSelect.tail Then Return False
                If p.labelSelect.distance <> Me.labelSelect.distance Then Return False
                If p.labelSelect.altitude <> Me.labelSelect.altitude Then Return False
                If p.labelSelect.airspeed <> Me.labelSelect.airspeed Then Return False
                If p.labelSelect.heading <> Me.labelSelect.heading Then Return False
                If p.labelSelect.callsign <> Me.labelSelect.callsign Then Return False
                If p.labelSelect.fltnum <> Me.labelSelect.fltnum Then Return False
                If p.labelSelect.plan <> Me.labelSelect.plan Then Return False
                If p.labelSelect.acft_ai <> Me.labelSelect.acft_ai Then Return False
                If p.labelSelect.acft_user <> Me.labelSelect.acft_user Then Return False
                If p.repaintSort <> Me.repaintSort Then Return False
                If p.hidePopups <> Me.hidePopups Then Return False
                If p.hideToolTips <> Me.hideToolTips Then Return False
                If p.currentLanguage <> Me.currentLanguage Then Return False
                If p.maintenancePercentage <> Me.maintenancePercentage Then Return False
                If p.doWeatherDelay <> Me.doWeatherDelay Then Return False
                ' simType is compared, but simInfo is not, in line with simInfo being left out of
                ' the XML.
                If p.simType <> Me.simType Then Return False
                If p.selEquipment <> Me.selEquipment Then Return False
                If p.selCarrier <> Me.selCarrier Then Return False
                If p.selOperator <> Me.selOperator Then Return False
                If p.aiOnly <> Me.aiOnly Then Return False
                If p.useGenericPaints <> Me.useGenericPaints Then Return False
                ' noga and nobiz are compared as the stored strings, so "A|B" and "B|A" are
                ' unequal even though their lists hold the same entries.
                If p.noga <> Me.noga Then Return False
                If p.nobiz <> Me.nobiz Then Return False
                If p.doUnconnected <> Me.doUnconnected Then Return False
                Return True
            Catch ex As Exception
                ' Any exception raised by the checks above, such as one from a Nothing labelDelay
                ' or labelSelect, makes the method return True.
                Return True
            End Try
        End Function

    End Class
End Namespace
