Imports System.Text

Imports DataContainers

Partial Public Class UI_ViewModel
    Inherits PropertyChange

#Region "Dashboard related sub's"
    ''' <summary>
    ''' The getter computes on every read, so the count follows repaintsInfo as it is at that
    ''' moment.
    ''' </summary>
    Public ReadOnly Property dash_actualRepaint As Integer
        Get
            Dim aCnt As Integer = 0

            For Each air In repaintsInfo.repaints
                ' A repaint whose first variation title contains "daedalus" counts as generic,
                ' and only the first title is checked. Non-generic repaints add every
                ' variation, while dash_genericRepaint adds one per repaint. Repaints with no
                ' variations count in neither.
                If air.vis.Count > 0 AndAlso InStr(air.vis.First.title.ToLower, "daedalus", CompareMethod.Text) = 0 Then aCnt += air.vis.Count
            Next

            Return aCnt
        End Get
    End Property

    Public ReadOnly Property dash_genericRepaint As Integer
        Get
            Dim aCnt As Integer = 0

            For Each air In repaintsInfo.repaints
                ' Adds one per generic repaint, whatever its number of variations.
                If air.vis.Count > 0 AndAlso InStr(air.vis.First.title.ToLower, "daedalus", CompareMethod.Text) <> 0 Then aCnt += 1
            Next

            Return aCnt
        End Get
    End Property

    Public ReadOnly Property dash_useLimits As String
        Get
            If settings.limitInSim = True Then
                Return curLang.base_true
            Else
                Return curLang.base_false
            End If
        End Get
    End Property

    Public ReadOnly Property dash_useLimitsColor As System.Windows.Media.Color
        Get
            If settings.limitInSim Then
                ' Both colours are fully opaque (alpha 255). Limits on and limits off are
                ' shown in different colours.
                Return System.Windows.Media.Color.FromArgb(255, 0, 72, 160)
            Else
                Return System.Windows.Media.Color.FromArgb(255, 196, 0, 7)
            End If
        End Get
    End Property

    Public ReadOnly Property dash_limitBy As String
        Get
            ' Under utLive_no_limit the only... lists are shown, and under any other type the
            ' not... lists are shown. dash_limitBy and the three list properties must keep to
            ' the same test.
            If settings.limitType = DataContainers.simLimitType.utLive_no_limit Then
                Return curLang.dash_simsetting_exclude
            Else
                Return curLang.dash_simsetting_include
            End If
        End Get
    End Property

    Public ReadOnly Property dash_limitEquipment As String
        Get
            If settings.limitType = DataContainers.simLimitType.utLive_no_limit Then
                Return settings.onlyEquipment
            Else
                Return settings.notEquipment
            End If
        End Get
    End Property

    Public ReadOnly Property dash_limitAirline As String
        Get
            If settings.limitType = DataContainers.simLimitType.utLive_no_limit Then
                Return settings.onlyAirline
            Else
                Return settings.notAirline
            End If
        End Get
    End Property

    Public ReadOnly Property dash_limitAirport As String
        Get
            If settings.limitType = DataContainers.simLimitType.utLive_no_limit Then
                Return settings.onlyAirport
            Else
                Return settings.notAirport
            End If
        End Get
    End Property

    ''' <summary>
    ''' The labels are joined with ", " in a fixed order, from manufacturer to plan. For
    ''' example, manufacturer and tail selected gives lbl_manufacturer &amp; ", " &amp;
    ''' lbl_tail. With nothing selected the result is an empty string.
    ''' </summary>
    Public ReadOnly Property dash_selectedLabels As String
        Get
            Dim nextName As Boolean = False
            Dim label As String
            Dim tLbl As New StringBuilder

            If settings.labelSelect.manufacturer Then
                label = curLang.lbl_manufacturer
                tLbl.Append(label)
                nextName = True
            End If

            If settings.labelSelect.model Then
                label = curLang.lbl_model

                ' nextName keeps a separator from being placed before the first label.
                If Not nextName Then
                    tLbl.Append(label)
                Else
                    tLbl.Append(", ").Append(label)
                End If

                nextName = True
            End If

            If settings.labelSelect.tail Then
                label = curLang.lbl_tail

                If Not nextName Then
                    tLbl.Append(label)
                Else
                    tLbl.Append(", ").Append(label)
                End If

                nextName = True
            End If

            If settings.labelSelect.distance Then
                label = curLang.lbl_distance

                If Not nextName Then
                    tLbl.Append(label)
                Else
                    tLbl.Append(", ").Append(label)
                End If

                nextName = True
            End If

            If settings.labelSelect.altitude Then
                label = curLang.lbl_altitude

                If Not nextName Then
                    tLbl.Append(label)
                Else
                    tLbl.Append(", ").Append(label)
                End If

                nextName = True
            End If

            If settings.labelSelect.airspeed Then
                label = curLang.lbl_airspeed

                If Not nextName Then
                    tLbl.Append(label)
                Else
                    tLbl.Append(", ").Append(label)
                End If

                nextName = True
            End If

            If settings.labelSelect.heading Then
                label = curLang.lbl_heading

                If Not nextName Then
                    tLbl.Append(label)
                Else
                    tLbl.Append(", ").Append(label)
                End If

                nextName = True
            End If

            If settings.labelSelect.callsign Then
                label = curLang.lbl_callsign

                If Not nextName Then
                    tLbl.Append(label)
                Else
                    tLbl.Append(", ").Append(label)
                End If

                nextName = True
            End If

            If settings.labelSelect.fltnum Then
                label = curLang.lbl_fltnum

                If Not nextName Then
                    tLbl.Append(label)
                Else
                    tLbl.Append(", ").Append(label)
                End If

                nextName = True
            End If

            ' plan is last, so nextName is not set after it.
            If settings.labelSelect.plan Then
                label = curLang.lbl_plan

                If Not nextName Then
                    tLbl.Append(label)
                Else
                    tLbl.Append(", ").Append(label)
                End If

            End If

            Return tLbl.ToString
        End Get
    End Property

    ''' <summary>
    ''' The getters compute their value on every read, so raising a name is what makes the view
    ''' read it again. A dash_ property that is not raised here is not refreshed by this call.
    ''' </summary>
    Public Sub refresh_dashboard()
        OnPropertyChanged("dash_useLimits")
        OnPropertyChanged("dash_useLimitsColor")
        OnPropertyChanged("dash_limitBy")
        OnPropertyChanged("dash_limitEquipment")
        OnPropertyChanged("dash_limitAirline")
        OnPropertyChanged("dash_limitAirport")
        OnPropertyChanged("dash_selectedLabels")
        OnPropertyChanged("curLang")
    End Sub
#End Region

#Region "Aircraft.cfg file related sub's"
    ''' <summary>
    ''' This is plain concatenation, so thePath must end with a separator. For example,
    ''' "C:\FSX\" with "fsx.cfg" gives "C:\FSX\fsx.cfg".
    ''' </summary>
    Public Function fscfg_exists(ByVal thePath As String, ByVal fileName As String) As Boolean
        Dim cfgFilePath As String = thePath & fileName

        Return My.Computer.FileSystem.FileExists(cfgFilePath)
    End Function

    Public Function read_aircraftPaths_from_cfg(ByVal fileName As String, ByVal doPrepar3d As Boolean) As List(Of String)
        '-------------------------------------------------------------------------------------
        '   FS aircraft.cfg file can include a lot of entries, in P3D at least. But, usually
        '   the file starts without a specified entry reference as 'SimObjectPaths.0' or
        '   'SimObjectPaths.1', or, P3D = 'Entry.0', Steam = 'fltsim.0', and as a result
        '   cannot be accessed with a simple ReadValue command. There is certain convention
        '   to try and terminate entries that contain no reference to the end user label and
        '   no path to repaints either, but this is more optimistic than assured.
        '
        '   Significantly better to read in everything from the SimObjectPaths or, Entry.xx
        '   and fltsim.xx nodes, 0 thru 99, checking each iteration to see if a path resides
        '   in the node. When cycling, terminate upon finding an empty node.
        '---------------------------------------------------------------------------------------------
        Dim paths As New List(Of String)
        Dim node As String
        Dim pos2Add As Integer = -1
        Dim pathOK As Boolean = False
        ' The folder name must keep "utlive aircraft" in it, ignoring case, or the scans below
        ' will not find our own entry again.
        Dim uPath As String = productPath & "\utLive Aircraft"
        Dim user_cfg As DataContainers.FltSim.IniFile   'each file will be different
        Dim curPath As String = String.Empty

        ' Forward slashes become backslashes so that the stored path uses one form.
        uPath = Replace(uPath, "/", "\")
        user_cfg = New DataContainers.FltSim.IniFile(fileName)

        '   get the paths
        If doPrepar3d = False Then  'steam
            ' Capped at 100 nodes so that a file without an empty node cannot keep the loop
            ' going.
            For i As Integer = 0 To 99  'only going to check this many to avoid dead circular loops, if any
                pos2Add = i
                node = "SimObjectPaths." & i.ToString

                Dim testPath = user_cfg.GetString("Main", node, String.Empty)

                If InStr(testPath.Trim.ToLower, "utlive aircraft", CompareMethod.Text) > 0 Then
                    pathOK = True
                    ' Any entry whose path contains "utlive aircraft" counts as ours. If it
                    ' differs from the current product folder it is rewritten in place, so the
                    ' simulator follows the product folder when it moves.
                    If testPath.Trim.ToLower <> uPath Then
                        user_cfg.WriteString("Main", node, uPath)
                        testPath = uPath
                    End If
                End If

                ' The first empty node ends the scan. pos2Add then holds that node's index,
                ' which is where a missing entry of ours is appended. For example, with
                ' SimObjectPaths.0 to .3 filled, the scan stops at 4 and a new entry goes to
                ' SimObjectPaths.4.
                If testPath = String.Empty Then Exit For   'EOL
                paths.Add(testPath)
            Next

            'if we didn't find a reference to our path, add it and write it to the cfg file
            If pathOK = False Then
                node = "SimObjectPaths." & pos2Add.ToString
                user_cfg.WriteString("Main", node, uPath)
                paths.Add(uPath)
            End If

            If paths.Count > 0 Then Return paths

        Else   'p3d
            ' Prepar3D keeps each path in its own Entry.N section under the key Path, while
            ' the other simulators keep SimObjectPaths.N keys in [Main].
            For i As Integer = 0 To 99
                pos2Add = i
                node = "Entry." & i.ToString

                Dim testPath = user_cfg.GetString(node, "Path", String.Empty)

                If InStr(testPath.Trim.ToLower, "utlive aircraft", CompareMethod.Text) > 0 Then
                    pathOK = True
                    If testPath.Trim.ToLower <> uPath Then
                        user_cfg.WriteString(node, "Path", uPath)
                        testPath = uPath
                    End If
                End If

                If testPath = String.Empty Then Exit For
                paths.Add(testPath)
            Next

            ' A new Prepar3D entry needs Title, Path, Required and Active written together.
            If pathOK = False Then
                node = "Entry." & pos2Add.ToString
                user_cfg.WriteString(node, "Title", "utLive Aircraft")
                user_cfg.WriteString(node, "Path", uPath)
                user_cfg.WriteString(node, "Required", "True")
                user_cfg.WriteString(node, "Active", "True")
                paths.Add(uPath)
            End If

            If paths.Count > 0 Then Return paths
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Sums the fltsim sections of every subfolder. A missing folder gives 0, and only one
    ''' level of subfolders is searched.
    ''' </summary>
    Public Function count_fs_aircraft(ByVal thePath As String) As Integer
        Dim fullCount As Integer = 0

        If My.Computer.FileSystem.DirectoryExists(thePath) Then

            Dim dir As New System.IO.DirectoryInfo(thePath)
            Dim folders As List(Of System.IO.DirectoryInfo) = dir.GetDirectories.ToList
            Dim cfg As String = String.Empty

            For Each fldr In folders
                cfg = fldr.FullName & "\aircraft.cfg"
                ' aircraft.cfg takes precedence. sim.cfg is only tried when aircraft.cfg is
                ' absent, and a folder with neither file adds 0.
                If My.Computer.FileSystem.FileExists(cfg) Then
                    fullCount += count_aircraft_directory(cfg)
                Else
                    cfg = fldr.FullName & "\sim.cfg"
                    fullCount += count_aircraft_directory(cfg)
                End If
            Next

        End If

        Return fullCount
    End Function

    Private Sub read_fs_aircraft(ByVal inType As DataContainers.UI.fltsimulator_info)
        If inType Is Nothing Then Exit Sub

        Try
            ' Cleared first so that each run replaces the list. An exception part way through
            ' leaves only the aircraft added before it.
            fs_installed_aircraft.Clear()

            '--- Setup ---------------------------------------------------------------------------------------
            '   Read in the aircraft.cfg file
            '   collect the available paths
            '       a) NOTE: absolute paths are many, but not more than 100 in number
            '       b) SimObject path belongs to the [Main] section
            '       c) Entry.# belongs to the [Title] section
            '   cycle through the list of paths
            '   for each path, check for an aircraft folder
            '       a) if none exists then skip
            '       b) collect all the sub-folder names
            '       c) check if an aircraft.cfg file exists for each sub-folder
            '       d) read in the aircraft.cfg file for the fltsim# information
            '       e) continue reading fltism. nodes, 0 thru No Match or 999, which comes first
            '       f) store in aircraft information
            '----------------------------------------------------------------------------------------------------
            Dim list_of_paths As List(Of String)
            Dim _cfgPath As String = path_to_objects(inType.fsType)
            Dim simPath As String = path_to_main(inType.fsType)
            Dim usePath As String
            Dim isAbsolute As Boolean
            Dim objCfg As String

            '   setup the cfg & paths
            list_of_paths = read_aircraftPaths_from_cfg(_cfgPath, path_is_prepar3d(inType.fsType))    'returns possibly absolute paths, need full names

            ' With the shown code this is never Nothing, because our own path is always added,
            ' but the guard keeps the loop off a Nothing list.
            If list_of_paths Is Nothing Then Exit Sub     'nothing to work with - strange...

            '   read aircraft.cfg file for each path
            For Each thisPath In list_of_paths

                ' A colon marks an absolute path such as "C:\Traffic". Anything else is joined
                ' to the simulator's main folder, for example "SimObjects\Airplanes" becomes
                ' simPath & "SimObjects\Airplanes\".
                isAbsolute = InStr(thisPath, ":", CompareMethod.Text) > 0

                ' Makes sure the join below has a separator. The change persists into later
                ' iterations, where it has no further effect.
                If Right(simPath, 1) <> "\" Then simPath = simPath & "\"       'just in case this happens
                usePath = CStr(IIf(isAbsolute, thisPath, simPath & thisPath))    'make things OS compatible

                ' Checking thisPath is enough because usePath always ends with thisPath.
                If Right(thisPath, 1) <> "\" Then usePath = usePath & "\"

                If My.Computer.FileSystem.DirectoryExists(usePath) Then
                    Dim dir As New System.IO.DirectoryInfo(usePath)
                    Dim folders As List(Of System.IO.DirectoryInfo) = dir.GetDirectories.ToList
                    objCfg = String.Empty

                    For Each fldr In folders
                        objCfg = fldr.FullName & "\aircraft.cfg"
                        ' aircraft.cfg takes precedence. sim.cfg is only read when
                        ' aircraft.cfg is absent.
                        If My.Computer.FileSystem.FileExists(objCfg) Then
                            ' read_aircraft_directory returns Nothing after an exception.
                            ' That file is then skipped and the read goes on.
                            Dim found = read_aircraft_directory(objCfg)
                            If found IsNot Nothing Then fs_installed_aircraft.AddRange(found)
                        Else
                            objCfg = fldr.FullName & "\sim.cfg"
                            Dim found = read_aircraft_directory(objCfg)
                            If found IsNot Nothing Then fs_installed_aircraft.AddRange(found)
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Reads one aircraft or sim cfg file and returns its usable fltsim entries. It returns an
    ''' empty list for a missing file or a category other than airplane, and Nothing on any
    ''' exception.
    ''' </summary>
    Private Function read_aircraft_directory(ByVal fileName As String) As List(Of DataContainers.FltSim.fs_aircraft_information)
        Try
            Dim rec As New List(Of DataContainers.FltSim.fs_aircraft_information)

            If My.Computer.FileSystem.FileExists(fileName) Then
                Dim aircraft_cfg As New DataContainers.FltSim.IniFile(fileName)
                Dim category As String = aircraft_cfg.GetString("General", "category", String.Empty)

                '   read and add fs_aircraft_information entries until non-found
                If category.Trim.ToLower = "airplane" Then
                    Dim section As String = String.Empty

                    For ndx As Integer = 0 To 999
                        section = "fltsim." & ndx.ToString
                        Dim simVar = aircraft_cfg.GetString(section, "sim", String.Empty)

                        ' The fltsim sections must be numbered without gaps. The first index
                        ' with no sim key ends the scan, and 999 is the upper bound.
                        If simVar = String.Empty Then Exit For

                        ' A section is kept only when both ui_manufacturer and ui_type are
                        ' present.
                        Dim afInfo As New DataContainers.FltSim.fs_aircraft_information(aircraft_cfg, section, ndx, fileName)

                        '   only need to check manufacter or type, if EITHER is missing its not for an aircraft, just a thing...
                        If afInfo.ui_manufacturer <> String.Empty AndAlso afInfo.ui_type <> String.Empty Then
                            rec.Add(afInfo)
                        End If
                    Next
                End If
            End If

            Return rec
        Catch ex As Exception
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Same reading as the overload above. It also writes a new fltsim section for each newCFG
    ''' entry whose eCode matches pathName, numbered after the existing ones.
    ''' </summary>
    Private Function read_aircraft_directory(ByVal fileName As String, ByVal pathName As String, ByRef newCFG As List(Of newCFGentry)) As List(Of DataContainers.FltSim.fs_aircraft_information)
        Try
            Dim rec As New List(Of DataContainers.FltSim.fs_aircraft_information)

            If My.Computer.FileSystem.FileExists(fileName) Then
                Dim aircraft_cfg As New DataContainers.FltSim.IniFile(fileName)
                Dim category As String = aircraft_cfg.GetString("General", "category", String.Empty)

                '   read and add fs_aircraft_information entries until non-found
                If category.Trim.ToLower = "airplane" Then
                    Dim section As String = String.Empty
                    Dim standardEntries As Integer = 0

                    For ndx As Integer = 0 To 999
                        section = "fltsim." & ndx.ToString
                        Dim simVar = aircraft_cfg.GetString(section, "sim", String.Empty)

                        '   we found an end to the standard entries
                        If simVar = String.Empty Then Exit For

                        ' Counts the standard entries so that new sections go directly after
                        ' them. For example, with fltsim.0 to fltsim.2 present,
                        ' standardEntries is 3, the first new section is fltsim.3 and the next
                        ' is fltsim.4.
                        standardEntries = ndx + 1

                        Dim afInfo As New DataContainers.FltSim.fs_aircraft_information(aircraft_cfg, section, ndx, fileName)

                        '   only need to check manufacter or type, if EITHER is missing its not for an aircraft, just a thing...
                        If afInfo.ui_manufacturer <> String.Empty AndAlso afInfo.ui_type <> String.Empty Then
                            rec.Add(afInfo)
                        End If
                    Next

                    '   now we process the newCFG entries based on the pathName and insert them into the aircraft_cfg file
                    For Each nCFG In newCFG
                        ' eCode is matched against pathName ignoring case and outer spaces.
                        ' Each match writes one more fltsim section to the file, but none of
                        ' these sections are added to rec.
                        If nCFG.eCode.Trim.ToLower = pathName.Trim.ToLower Then
                            '   this is a match, but since we've built the new entries, multiple entries
                            '   would belong to the same fltsim lines, we need to go through them all to build
                            '   the string for the texture name (or match this string)
                            section = "fltsim." & standardEntries.ToString
                            Dim aType As String = find_type(nCFG.eCode)
                            Dim aVar As String = find_variation(nCFG.cCode, nCFG.oCode)
                            ' For example, cCode "ABC", oCode "XYZ" and extra "bw" give the
                            ' texture "ABC.XYZ.bw" and the title "UTLive_" & eCode &
                            ' ".ABC.XYZ.bw".
                            Dim texture As String = nCFG.cCode.Trim & "." & nCFG.oCode.Trim

                            If nCFG.extra.Trim <> String.Empty Then    'expecting this to be 'bw' or 'none' - not empty
                                texture = texture & "." & nCFG.extra.Trim
                            End If

                            Dim tgtTitle As String = "UTLive_" & nCFG.eCode.Trim & "." & texture.Trim
                            Dim atcModel As String = nCFG.eCode.Trim
                            ' A single parking code when both codes are equal, otherwise
                            ' "cCode,oCode".
                            Dim atcPark As String = CStr(IIf(nCFG.cCode = nCFG.oCode, nCFG.cCode, nCFG.cCode & "," & nCFG.oCode))
                            Dim atcNum As String = find_callsign(nCFG.oCode)

                            aircraft_cfg.WriteString(section, "title", tgtTitle)
                            aircraft_cfg.WriteString(section, "sim", atcModel)
                            aircraft_cfg.WriteString(section, "model", "")
                            aircraft_cfg.WriteString(section, "panel", "")
                            aircraft_cfg.WriteString(section, "sound", "")
                            aircraft_cfg.WriteString(section, "texture", texture)

                            aircraft_cfg.WriteString(section, "atc_airline", atcNum)
                            aircraft_cfg.WriteString(section, "atc_flight_number", "")
                            aircraft_cfg.WriteString(section, "atc_parking_types", "GATE")
                            aircraft_cfg.WriteString(section, "atc_parking_codes", atcPark)
                            aircraft_cfg.WriteString(section, "ui_manufacturer", "Ultimate Traffic Live")
                            aircraft_cfg.WriteString(section, "ui_type", aType)
                            aircraft_cfg.WriteString(section, "ui_variation", aVar)
                            aircraft_cfg.WriteString(section, "ui_typerole", "Commercial Airliner")
                            aircraft_cfg.WriteString(section, "ui_createdby", "Ultimate Traffic Live")
                            aircraft_cfg.WriteString(section, "description", "Repainted by Alex Doe")

                            standardEntries += 1
                        End If
                    Next

                End If
            End If

            Return rec
        Catch ex As Exception
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Counts the fltsim sections that have a sim key, without the manufacturer or type test
    ''' used when listing. Any exception returns the count reached so far.
    ''' </summary>
    Private Function count_aircraft_directory(ByVal fileName As String) As Integer
        Dim cnt As Integer = 0

        Try
            Dim rec As New List(Of DataContainers.FltSim.fs_aircraft_information)

            If My.Computer.FileSystem.FileExists(fileName) Then
                Dim aircraft_cfg As New DataContainers.FltSim.IniFile(fileName)
                Dim category As String = aircraft_cfg.GetString("General", "category", String.Empty)

                '   read and add fs_aircraft_information entries until non-found
                If category.Trim.ToLower = "airplane" Then
                    Dim section As String = String.Empty

                    For ndx As Integer = 0 To 999
                        section = "fltsim." & ndx.ToString
                        Dim simVar = aircraft_cfg.GetString(section, "sim", String.Empty)

                        If simVar = String.Empty Then Exit For

                        cnt += 1
                    Next
                End If
            End If

            Return cnt
        Catch ex As Exception
            Return cnt
        End Try
    End Function

    ''' <summary>
    ''' Any type other than FSX, Prepar3D v3 and Prepar3D v4 is treated as the Steam edition.
    ''' </summary>
    Private Function path_to_main(ByVal inType As DataContainers.fltsim_type) As String
        '--- Setup ---------------------------------------------------------------------
        '   Return the core OS path to the main directory
        '   examples:   c:\fsx
        '               c:\program files\lockheedmartin\prepar3d v3
        '               c:\program files\lockheedmartin\prepar3d v4
        '               d:\program files (x86)\steam\steamapps\common\flightsimulator
        '-------------------------------------------------------------------------------
        Select Case inType
            Case DataContainers.fltsim_type.fsFSX
                ' Returns the main folder that relative object paths are joined to.
                Return settings.fsx_info.path

            Case DataContainers.fltsim_type.fsPrepar3d_v3
                Return settings.p3d3_info.path

            Case DataContainers.fltsim_type.fsPrepar3d_v4
                Return settings.p3d4_info.path

            Case Else
                Return settings.steam_info.path

        End Select
    End Function

    Private Function path_to_cfg() As String
        '--- Setup -------------------------------------------------------------------------------
        '   Return the full OS path (and file name) to the appropriate sim.cfg or fsx.cfg file
        '   steam:  c:\program files (x86)\steam\SteamApps\common\FlightSimulator\Modules\sim.cfg
        '   fsx:    %APPDATA%\Microsoft\FSX\fsx.cfg
        '   p3d3:   %APPDATA%\Lockheed Martin\Prepar3D v3\prepar3d.cfg
        '   p3d4:   %APPDATA%\Lockheed Martin\Prepar3D v4\prepar3d.cfg
        '-------------------------------------------------------------------------------------------
        Select Case settings.fsInfo.fsType
            Case DataContainers.fltsim_type.fsFSX
                Return settings.fsx_info.cfgPath

            Case DataContainers.fltsim_type.fsPrepar3d_v3
                Return settings.p3d3_info.cfgPath

            Case DataContainers.fltsim_type.fsPrepar3d_v4
                Return settings.p3d4_info.cfgPath

            Case Else
                Return settings.steam_info.cfgPath

        End Select
    End Function

    ''' <summary>
    ''' Any type other than FSX, Prepar3D v3 and Prepar3D v4 is treated as the Steam edition.
    ''' </summary>
    Private Function path_to_objects(ByVal inType As DataContainers.fltsim_type) As String
        '--- Setup -------------------------------------------------------------------------------
        '   Return the full OS path (and file name) to the appropriate sim.cfg or fsx.cfg file
        '   steam:  c:\program files (x86)\steam\SteamApps\common\FlightSimulator\Modules\sim.cfg
        '   fsx:    %APPDATA%\Microsoft\FSX\fsx.cfg
        '   p3d3:   %APPDATA%\Lockheed Martin\Prepar3D v3\prepar3d.cfg
        '   p3d4:   %APPDATA%\Lockheed Martin\Prepar3D v4\prepar3d.cfg
        '-------------------------------------------------------------------------------------------
        Select Case inType
            Case DataContainers.fltsim_type.fsFSX
                Return settings.fsx_info.objPath

            Case DataContainers.fltsim_type.fsPrepar3d_v3
                Return settings.p3d3_info.objPath

            Case DataContainers.fltsim_type.fsPrepar3d_v4
                Return settings.p3d4_info.objPath

            Case Else
                Return settings.steam_info.objPath

        End Select
    End Function

    ''' <summary>
    ''' Only v3 and v4 count as Prepar3D. This choice decides which node layout
    ''' read_aircraftPaths_from_cfg reads and writes.
    ''' </summary>
    Private Function path_is_prepar3d(ByVal inType As DataContainers.fltsim_type) As Boolean
        '----------------------------------------------------------------------------
        '   Return if the simulator is a version of prepar3d
        '----------------------------------------------------------------------------
        Select Case inType
            Case DataContainers.fltsim_type.fsPrepar3d_v3
                Return True

            Case DataContainers.fltsim_type.fsPrepar3d_v4
                Return True

            Case Else
                Return False

        End Select
    End Function

#End Region

#Region "Update settings with saved flight simulators label settings"
    Private Sub update_settings_with_cfg_labels()
        ' Unlike the other path helpers, this one uses the current settings.fsInfo type rather
        ' than a parameter.
        Dim cfgPath = path_to_cfg()
        Dim user_cfg As New DataContainers.FltSim.IniFile(cfgPath)
        Dim colorVal As String
        Dim delayVal As String

        With settings.labelSelect
            ' Each flag is True only when the value is exactly "1". A missing key or any other
            ' value gives False.
            .acft_ai = CBool(IIf(user_cfg.GetString("AContain", "ShowLabels", String.Empty) = "1", True, False))
            .acft_user = CBool(IIf(user_cfg.GetString("AContain", "ShowUserLabel", String.Empty) = "1", True, False))
            .manufacturer = CBool(IIf(user_cfg.GetString("AContain", "ShowLabelManufacturer", String.Empty) = "1", True, False))
            .model = CBool(IIf(user_cfg.GetString("AContain", "ShowLabelModel", String.Empty) = "1", True, False))
            .tail = CBool(IIf(user_cfg.GetString("AContain", "ShowLabelTailNumber", String.Empty) = "1", True, False))
            .distance = CBool(IIf(user_cfg.GetString("AContain", "ShowLabelDistance", String.Empty) = "1", True, False))
            .altitude = CBool(IIf(user_cfg.GetString("AContain", "ShowLabelAltitude", String.Empty) = "1", True, False))
            .airspeed = CBool(IIf(user_cfg.GetString("AContain", "ShowLabelAirspeed", String.Empty) = "1", True, False))
            .heading = CBool(IIf(user_cfg.GetString("AContain", "ShowLabelHeading", String.Empty) = "1", True, False))
            .callsign = CBool(IIf(user_cfg.GetString("AContain", "ShowLabelAirline", String.Empty) = "1", True, False))
            .fltnum = CBool(IIf(user_cfg.GetString("AContain", "ShowLabelAirlineAndFlightNumber", String.Empty) = "1", True, False))
            .plan = CBool(IIf(user_cfg.GetString("AContain", "ShowLabelFlightPlan", String.Empty) = "1", True, False))
        End With

        'just read it in, we will see what we can do with it later perhaps
        delayVal = user_cfg.GetString("AContain", "LabelDelay", String.Empty)
        colorVal = user_cfg.GetString("AContain", "LabelColor", String.Empty)

        ' An empty or missing value leaves the previous delay setting as it was.
        If delayVal <> String.Empty Then
            ' The delay is read in milliseconds and divided by 1000 with integer division. For
            ' example, 2500 gives 2, so 2 seconds, and 500 gives 0, which falls to the 5
            ' second default. A value that is not a number makes Integer.Parse throw. It is
            ' written into a new object, not into the delay combo's item.
            settings.labelDelay = New DataContainers.UI.label_time_information
            Select Case Integer.Parse(delayVal) \ 1000
                Case 1
                    settings.labelDelay.val = 1
                    settings.labelDelay.desc = "1 second"
                Case 2
                    settings.labelDelay.val = 2
                    settings.labelDelay.desc = "2 second"
                Case 3
                    settings.labelDelay.val = 3
                    settings.labelDelay.desc = "3 second"
                Case 4
                    settings.labelDelay.val = 4
                    settings.labelDelay.desc = "4 second"
                Case Else   'the default is 5 sec
                    settings.labelDelay.val = 5
                    settings.labelDelay.desc = "5 second"
            End Select
        End If

        ' An empty or missing value leaves the previous colour as it was.
        If colorVal <> String.Empty Then
            ' The match is exact and case-sensitive, so any other text, including the same hex
            ' in lower case, becomes red.
            Select Case colorVal
                Case "FF00008B"
                    settings.labelColor = "dark blue"
                Case "FFADD8E6"
                    settings.labelColor = "light blue"
                Case "FF008000"
                    settings.labelColor = "green"
                Case "FF800000"
                    settings.labelColor = "maroon"
                Case "FFFFA500"
                    settings.labelColor = "orange"
                Case "FFFFFF00"
                    settings.labelColor = "yellow"
                Case "FFFFFFFF"
                    settings.labelColor = "white"
                Case Else       'the default is red
                    settings.labelColor = "red"
            End Select
        End If
    End Sub
#End Region

End Class
