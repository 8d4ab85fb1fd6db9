' Wires the window's commands to their handlers, covering window chrome, popups, tab navigation,
' help text, simulator paths, settings saving, tail-number rules with a random preview, and
' repaint weights. Initialize_Commands builds each RelayCommand, and some get a can-execute
' predicate that compares current state with a baseline (_origAirline, _origRepaints, or whatever
' haveSettingsChanged checks). The matching save handler resets that baseline after writing.
' Switching simulators sets displayWaitAdorner and the wait cursor as a busy guard, and the
' selection-rebuild routines below clear both once the lists are rebuilt on the dispatcher thread.
' Assigning repaints keeps the weights of entries that are not useOnce summing to 100.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Xml.Serialization
Imports System.IO
Imports DataContainers
Imports DataContainers.System_Time
Imports DataContainers.Connection
Imports DataContainers.Aircraft_Timetable
Imports DataContainers.FltSim
Imports DataContainers.FltInfo
Imports DataContainers.UI
Imports DataContainers.Weather
Imports DataContainers.Waypoint
Imports DataContainers.LiveCamera
Imports System.Text
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media

Imports NodaTime

Partial Public Class UI_ViewModel
    Inherits PropertyChange

#Region "Command Functions"

    ''' <summary>
    ''' Commands built with a second delegate get a can-execute check. The handlers receive the
    ''' command parameter as Object and convert it late-bound, so a wrong parameter type shows up as
    ''' a conversion failure inside the handler.
    ''' </summary>
    Private Sub Initialize_Commands()
        cmd_minimize = New RelayCommand(AddressOf execute_minimize)
        cmd_maximize = New RelayCommand(AddressOf execute_maximize)
        cmd_close = New RelayCommand(AddressOf execute_close)

        saveSettings = New RelayCommand(AddressOf execute_saveSettings, AddressOf can_saveSettings)
        saveRule = New RelayCommand(AddressOf execute_saveRule, AddressOf can_saveRule)
        previewRule = New RelayCommand(AddressOf execute_previewRule)
        setActiveSimulator = New RelayCommand(AddressOf execute_setActiveSimulator)

        ' The lambda throws the command parameter away, because execute_setSimulatorSelection
        ' takes none.
        setSimulatorSelection = New RelayCommand(Sub(param) execute_setSimulatorSelection())
        assignAircraft = New RelayCommand(AddressOf execute_assignAircraft, AddressOf can_assignAircraft)
        saveAircraftRepaints = New RelayCommand(AddressOf execute_saveAircraftRepaints, AddressOf can_saveAircraftRepaints)
        removeAssignedRepaint = New RelayCommand(AddressOf execute_removeAssignedRepaint)

        setMainTabIndex = New RelayCommand(AddressOf execute_setMainTabIndex)
        setConfigTabIndex = New RelayCommand(AddressOf execute_setConfigTabIndex)
        setSimTabIndex = New RelayCommand(AddressOf execute_setSimTabIndex)

        closeStatsPopup = New RelayCommand(AddressOf execute_closeStatsPopup)
        closeMapPopup = New RelayCommand(AddressOf execute_closeMapPopup)
        closeHelpPopup = New RelayCommand(AddressOf execute_closeHelpPopup)

        setSimulatorInformation = New RelayCommand(AddressOf execute_setSimulatorInformation)

        displayHelp = New RelayCommand(AddressOf execute_displayHelp)

        setActiveWebpage = New RelayCommand(AddressOf execute_setActiveWebpage)
    End Sub

    ''' <summary>
    ''' The parameter is converted implicitly to Boolean, so a Nothing parameter picks the small
    ''' page. With a connection, the welcomePage setting is used as a prefix with a fixed "gbr"
    ''' language part: a prefix P becomes P &amp; "gbr_lrg.html" or P &amp; "gbr_sml.html".
    ''' </summary>
    Private Sub execute_setActiveWebpage(param As Object)
        Dim useLargePage As Boolean = param

        If hasConnection = False Then
            welcomeHTML = productPath & "\welcome_default.html"
        Else
            Dim page As String = My.Settings.welcomePage
            Dim lang As String = "gbr"
            If useLargePage Then
                welcomeHTML = page & lang & "_lrg.html"
            Else
                welcomeHTML = page & lang & "_sml.html"
            End If
        End If
    End Sub

    ''' <summary>
    ''' The parameter is the window itself. WindowState is set late-bound, so a parameter without
    ''' that property fails quietly in the empty Catch.
    ''' </summary>
    Private Sub execute_minimize(ByVal theWindow As Object)
        Try
            Dim theObject As Object = theWindow

            theObject.WindowState = WindowState.Minimized
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The parameter is the button, not the window. Each click toggles between Normal and Maximized
    ''' and relabels the button with the text, tooltip and icon of the action the next click will
    ''' perform.
    ''' </summary>
    Private Sub execute_maximize(ByVal theObject As Object)
        Try
            ' This walks up the visual tree from the button to its PrimaryWindow. If there is none,
            ' the exception is swallowed and nothing changes.
            Dim parentObject As Object = Media.VisualTreeHelper.GetParent(theObject)
            Do Until TypeOf (parentObject) Is PrimaryWindow
                parentObject = Media.VisualTreeHelper.GetParent(parentObject)
            Loop

            Dim theButton As Object = theObject
            Dim theWindow As Object = parentObject

            ' A Minimized window matches neither case, so the click changes nothing.
            Select Case theWindow.WindowState
                Case WindowState.Normal
                    theButton.Content = curLang.window_restore
                    theButton.ToolTip = curLang.tt_window_restore
                    ' TryFindResource searches from the window upward and returns Nothing when the
                    ' key is missing, which leaves the Tag empty instead of throwing.
                    theButton.Tag = parentObject.TryFindResource("icon.Window.Restore")

                    theWindow.WindowState = WindowState.Maximized
                Case WindowState.Maximized
                    theButton.Content = curLang.window_expand
                    theButton.ToolTip = curLang.tt_window_expand
                    theButton.Tag = parentObject.TryFindResource("icon.Window.Maximize")

                    theWindow.WindowState = WindowState.Normal
            End Select
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The parameter is the window to close; it is typed as Object and close is called late-bound.
    ''' </summary>
    Private Sub execute_close(ByVal theWindow As Object)
        Try
            Dim theObject As Object = theWindow
            Dim myType As Type = theObject.GetType()
            ' Type equality is exact, so only a PrimaryWindow itself is closed, never a subclass or
            ' another window.
            Select Case myType
                Case GetType(PrimaryWindow)
                    theObject.close()
            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The three popup commands ignore their parameter and only clear the flag that keeps the
    ''' matching popup open.
    ''' </summary>
    Private Sub execute_closeStatsPopup(ByVal param As Object)
        statsPopupOpen = False
    End Sub
    Private Sub execute_closeMapPopup(ByVal param As Object)
        mapPopupOpen = False
    End Sub
    Private Sub execute_closeHelpPopup(ByVal param As Object)
        helpPopupOpen = False
    End Sub

    ''' <summary>
    ''' The parameter must be a non-null string. It is lowercased, so the key's case in the view
    ''' does not matter.
    ''' </summary>
    Private Sub execute_displayHelp(ByVal param As Object)
        Dim toggleKey As String = CType(param, String).ToLower

        Select Case toggleKey
            Case "help_config_traffic_shortcuts"
                helpText = curLang.help_config_traffic_shortcuts
            Case "help_config_traffic_spawn"
                helpText = curLang.help_config_traffic_spawn
            Case "help_config_traffic_addon"
                helpText = curLang.help_config_traffic_addon
            Case "help_config_install_simselect"
                helpText = curLang.help_config_install_simselect
            ' Three different selection keys share the same install simulator-selection text.
            Case "help_config_acft_simselect"
                helpText = curLang.help_config_install_simselect
            Case "help_dash_simselect"
                helpText = curLang.help_config_install_simselect
            Case "help_config_install"
                helpText = curLang.help_config_install
            Case "help_config_fs_density"
                helpText = curLang.help_config_fs_density
            Case "help_config_fs_tail"
                helpText = curLang.help_config_fs_tail
            Case "help_config_fs_contrail"
                helpText = curLang.help_config_fs_contrail
            Case "help_config_fs_labels"
                helpText = curLang.help_config_fs_labels
            Case "help_config_acft_schedule"
                helpText = curLang.help_config_acft_schedule
            Case "help_config_acft_aircraft"
                helpText = curLang.help_config_acft_aircraft
            Case "help_config_acft_repaint"
                helpText = curLang.help_config_acft_repaint
            Case "help_sim_setup_time"
                helpText = curLang.help_sim_setup_time
            Case "help_sim_setup_timeoption"
                helpText = curLang.help_sim_setup_timeoption
            Case "help_sim_setup_location"
                helpText = curLang.help_sim_setup_location
            Case "help_sim_setup_presets"
                helpText = curLang.help_sim_setup_presets
            Case "help_sim_setup_traffic"
                helpText = curLang.help_sim_setup_traffic
            Case "help_sim_setup_board"
                helpText = curLang.help_sim_setup_board
            Case "help_sim_board_option"
                helpText = curLang.help_sim_board_option
            Case "help_sim_board_count"
                helpText = curLang.help_sim_board_count
            Case "help_sim_board_board"
                helpText = curLang.help_sim_board_board
            Case "help_dash_fleet"
                helpText = curLang.help_dash_fleet
            Case "help_dash_limit"
                helpText = curLang.help_dash_limit
            Case "help_dash_fs"
                helpText = curLang.help_dash_fs
            Case "help_dash_spawn"
                helpText = curLang.help_dash_spawn
            Case "help_dash_db"
                helpText = curLang.help_dash_db
        End Select

        ' The popup opens even when no key matched, and then it shows whatever helpText was set
        ' last.
        helpPopupOpen = True
    End Sub
    ''' <summary>
    ''' fsType chooses which settings slot takes the path, and every type other than the three
    ''' listed goes to steam_info. The available simulator list is rebuilt only after a path is
    ''' stored. A parameter that is not a fltsimulator_info fails the cast and is ignored in the
    ''' Catch.
    ''' </summary>
    Private Sub execute_setSimulatorInformation(ByVal param As Object)
        Try
            Dim simInfo As fltsimulator_info = param
            If simInfo IsNot Nothing Then
                Select Case simInfo.fsType
                    Case fltsim_type.FSX_BOXED
                        settings.fsx_info.path = simInfo.path
                    Case fltsim_type.P3Dv3
                        settings.p3d3_info.path = simInfo.path
                    Case fltsim_type.P3Dv4
                        settings.p3d4_info.path = simInfo.path
                    Case Else
                        settings.steam_info.path = simInfo.path
                End Select
                build_available_simulators()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' IsNumeric filters out non-numeric parameters, so "2" selects tab 2 and "abc" leaves the
    ''' index unchanged.
    ''' </summary>
    Private Sub execute_setMainTabIndex(ByVal param As Object)
        If IsNumeric(param) Then
            mainTabIndex = Integer.Parse(param)
        End If
    End Sub
    Private Sub execute_setConfigTabIndex(ByVal param As Object)
        If IsNumeric(param) Then
            ' The configuration tabs sit inside main tab 3, so the main tab is switched first to
            ' make the sub-tab visible.
            mainTabIndex = 3
            configTabIndex = Integer.Parse(param)
        End If
    End Sub
    Private Sub execute_setSimTabIndex(ByVal param As Object)
        If IsNumeric(param) Then
            ' The simulator tabs sit inside main tab 1.
            mainTabIndex = 1
            simTabIndex = Integer.Parse(param)
        End If
    End Sub

#Region "Save Settings"

    ''' <summary>
    ''' Save stays disabled until haveSettingsChanged reports a difference.
    ''' </summary>
    Private Function can_saveSettings() As Boolean
        Return haveSettingsChanged()
    End Function
    Private Sub execute_saveSettings(ByVal param As Object)
        If settings IsNot Nothing Then
            settings.save_settings(productPath)
            ' The just-saved settings are cloned into _prevSettings, so later edits to settings
            ' are tracked against a separate copy.
            _prevSettings = settings.Clone()
            update_cfg_labels_with_settings()

            RaiseEvent SettingsSaved()
        End If
    End Sub

#End Region

#Region "Save Information Settings"
    ''' <summary>
    ''' This returns True only when both airlines exist and their rule lists differ in length or in
    ''' any position; otherwise it returns False. For example, ["A", "1-9"] against ["A"] differs in
    ''' count and enables Save.
    ''' </summary>
    Private Function can_saveRule() As Boolean
        Dim changesFound As Boolean = False

        If tailAirline IsNot Nothing Then
            If _origAirline IsNot Nothing Then
                If tailAirline.rules.Count <> _origAirline.rules.Count Then
                    'Difference in conditional rules
                    Return True
                Else
                    'Same amount of conditional rules for both, lets compare.....
                    For i = 0 To tailAirline.rules.Count - 1
                        ' The comparison goes position by position, so the same rules in a
                        ' different order also count as a change.
                        If tailAirline.rules(i) <> _origAirline.rules(i) Then
                            Return True
                        End If
                    Next
                End If
            End If
        End If

        Return False
    End Function
    Private Sub execute_saveRule(ByVal param As Object)
        ' The parameter only gates the save. The rules copied come from tailAirline and go to the
        ' first airline in sim.info.airlines with the same code.
        Dim theAirline As airline_information = param
        If theAirline IsNot Nothing Then
            For Each airline In sim.info.airlines
                If airline.code = tailAirline.code Then
                    airline.rules.Clear()
                    airline.rules.AddRange(tailAirline.rules)
                    Exit For
                End If
            Next

            'Save the information.xml file to the applicationdata directory
            Dim appdir As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\VelmeVik\utLive"
            Dim filepath As String = appdir + "\Data\information.xml"
            ' The StreamWriter creates or overwrites information.xml, and the whole sim.info
            ' object is written, not only the edited airline. Nothing here catches a missing Data
            ' folder or a write failure.
            Dim infoWriter As New System.IO.StreamWriter(filepath)
            Dim infoSerializer As XmlSerializer = New XmlSerializer(sim.info.GetType)
            infoSerializer.Serialize(infoWriter, sim.info)
            infoWriter.Close()

            RaiseEvent SettingsSaved()

            ' Cloning tailAirline into _origAirline makes can_saveRule return False until the
            ' rules are edited again.
            _origAirline = tailAirline.Clone
        End If
    End Sub

    ''' <summary>
    ''' Each non-empty rule adds one segment to the preview, in rule order. A rule is a list of
    ''' alternatives separated by colons, and one alternative is picked at random. Because Rnd is
    ''' below 1, Fix(count * Rnd()) falls in 0 to count-1. For "AB:CD:EF" with Rnd 0.7, Fix(2.1) = 2
    ''' picks "EF".
    ''' </summary>
    Private Sub execute_previewRule(ByVal param As Object)
        Dim newTail As New StringBuilder

        For Each rule In tailAirline.rules
            If rule <> String.Empty Then
                Dim findRule As String() = rule.Split(":")
                If findRule.Count > 0 Then
                    Randomize()
                    Dim useRule As String = findRule(Fix(findRule.Count * Rnd()))

                    'Check if a range is provided
                    Dim rangePos = InStr(1, useRule, "-", vbTextCompare)
                    ' A dash marks a range. Only the first two dash-separated parts are used, so
                    ' "1-5-9" draws from 1 to 5.
                    If rangePos > 0 Then
                        Dim useRange As String() = useRule.Split("-")

                        'Is this a numeric range, or a character range?
                        If IsNumeric(useRange(0)) And IsNumeric(useRange(1)) Then
                            'Numeric
                            Dim startRange As Integer = useRange(0)
                            ' The numeric draw is Int((end - start + 1) * Rnd + start). For
                            ' "10-19" with Rnd 0.35, that is Int(10 * 0.35 + 10) = Int(13.5) = 13,
                            ' and every value from 10 to 19 inclusive is possible.
                            Dim endRange As Integer = useRange(1)

                            Randomize()
                            newTail.Append(Int(((endRange - startRange + 1) * Rnd()) + startRange))
                        Else
                            'Character
                            Dim sRange As Integer = Asc(Trim(useRange(0)))
                            ' Asc takes the first character of each trimmed bound. "A-Z" therefore
                            ' spans codes 65 to 90, and Rnd 0.5 gives Int(26 * 0.5 + 65) = 78,
                            ' which is "N".
                            Dim eRange As Integer = Asc(Trim(useRange(1)))

                            Randomize()
                            newTail.Append(Chr(Int(((eRange - sRange + 1) * Rnd()) + sRange)))
                        End If
                    Else
                        ' An alternative without a dash is appended exactly as written.
                        newTail.Append(useRule)
                    End If
                End If
            End If
        Next

        ' previewTail is assigned only once, after every rule has been processed, so the view sees
        ' one change per preview.
        previewTail = newTail.ToString
    End Sub

#End Region

#Region "Set Active Simulator"

    ''' <summary>
    ''' While the wait adorner shows, repeated clicks are ignored. load_simulator runs on a
    ''' thread-pool task that is not awaited, so RefreshLanguage fires right away. Errors inside the
    ''' task never reach this Catch, which only resets the cursor and the auto-select flag when the
    ''' setup itself fails.
    ''' </summary>
    Private Sub execute_setActiveSimulator(ByVal param As Object)
        Try
            If displayWaitAdorner Then Exit Sub

            _doAutoSelectAircraft = True
            Mouse.OverrideCursor = Cursors.Wait

            displayWaitAdorner = True

            Dim t As Task = Task.Factory.StartNew(Sub() load_simulator())

            RaiseEvent RefreshLanguage()
        Catch ex As Exception
            Mouse.OverrideCursor = Nothing
            _doAutoSelectAircraft = False
        End Try
    End Sub

    ''' <summary>
    ''' This uses the same busy guard as execute_setActiveSimulator but passes doMessage False, so
    ''' labels, missing-repaint pruning and the status message are skipped.
    ''' </summary>
    Private Sub execute_setSimulatorSelection()
        Try
            If displayWaitAdorner Then Exit Sub

            _doAutoSelectAircraft = True
            Mouse.OverrideCursor = Cursors.Wait

            displayWaitAdorner = True
            ' This rebuilds lists from aircraft already loaded in fs_installed_aircraft, without
            ' re-reading the simulator, on the UI thread that owns the bound lists and the cursor.
            Application.Current.Dispatcher.BeginInvoke(Sub() async_update_aircraft_selection(False))
        Catch ex As Exception
            Mouse.OverrideCursor = Nothing
            _doAutoSelectAircraft = False
        End Try
    End Sub

    ''' <summary>
    ''' read_fs_aircraft runs on whichever thread calls this method. Everything that touches bound
    ''' lists, the adorner or the cursor is queued to the dispatcher afterwards. The list-building
    ''' code repeats async_update_aircraft_selection.
    ''' </summary>
    Private Sub task_update_aircraft_selection(ByVal doMessage As Boolean, ByRef useInfo As fltsimulator_info)
        read_fs_aircraft(useInfo)

        Application.Current.Dispatcher.BeginInvoke(Sub()
                                                       ' With no installed aircraft only the wait adorner and
                                                       ' wait cursor are cleared.
                                                       If fs_installed_aircraft.Count > 0 Then
                                                           manufacturerList.Clear()
                                                           If settings.aiOnly Then
                                                               ' With aiOnly set, only aircraft whose isAI is
                                                               ' true supply manufacturers.
                                                               manufacturerList = fs_installed_aircraft.ToList.Where(Function(x) CBool(x.isAI) = True).Select(Function(y) y.ui_manufacturer).Distinct.ToList
                                                           Else
                                                               ' Each manufacturer appears once, and the list is
                                                               ' sorted next. For aircraft from "B", "A" and "B",
                                                               ' the result is "A", "B".
                                                               manufacturerList = fs_installed_aircraft.ToList.Select(Function(y) y.ui_manufacturer).Distinct.ToList
                                                           End If
                                                           manufacturerList.Sort(Function(x, y) x.CompareTo(y))

                                                           ' repaintSort decides whether the carrier list or
                                                           ' the equipment list is rebuilt, and both are
                                                           ' started with empty filter arguments.
                                                           If settings.repaintSort = RepaintSortType.Carrier Then
                                                               updateCarrierList(String.Empty)
                                                           Else
                                                               updateEquipmentList(String.Empty, String.Empty)
                                                           End If

                                                           ' Repaints load after the manufacturer and carrier
                                                           ' or equipment lists are rebuilt.
                                                           load_repaints()

                                                           ' Only a full simulator load passes True. It then
                                                           ' syncs settings with the configuration labels,
                                                           ' selects them in the combos, drops assigned
                                                           ' repaints that are no longer installed, and reports
                                                           ' the simulator description.
                                                           If doMessage Then
                                                               update_settings_with_cfg_labels() 'Update settings with config labels
                                                               select_label_items() 'The label combos show the labels read
                                                               update_repaints_for_missing() 'Update repaints to remove any missing assigned in new sim version

                                                               infoMessage = curLang.status_modify & vbCrLf & settings.fsInfo.desc
                                                           End If
                                                       End If

                                                       ' Clearing the adorner releases the busy guard used
                                                       ' by the two simulator commands.
                                                       displayWaitAdorner = False

                                                       Mouse.OverrideCursor = Nothing
                                                   End Sub)
    End Sub

    ''' <summary>
    ''' This must run on the dispatcher thread, because it changes bound lists and the cursor
    ''' directly. It rebuilds only from fs_installed_aircraft as it stands.
    ''' </summary>
    Private Sub async_update_aircraft_selection(ByVal doMessage As Boolean)
        If fs_installed_aircraft.Count > 0 Then
            ' manufacturerList is cleared and then replaced by a new list instance, so bindings
            ' see a new object rather than changes to the old one.
            manufacturerList.Clear()
            If settings.aiOnly Then
                manufacturerList = fs_installed_aircraft.ToList.Where(Function(x) CBool(x.isAI) = True).Select(Function(y) y.ui_manufacturer).Distinct.ToList
            Else
                manufacturerList = fs_installed_aircraft.ToList.Select(Function(y) y.ui_manufacturer).Distinct.ToList
            End If
            manufacturerList.Sort(Function(x, y) x.CompareTo(y))

            If settings.repaintSort = RepaintSortType.Carrier Then
                updateCarrierList(String.Empty)
            Else
                updateEquipmentList(String.Empty, String.Empty)
            End If

            load_repaints()

            If doMessage Then
                update_settings_with_cfg_labels() 'Update settings with config labels
                select_label_items() 'The label combos show the labels read
                update_repaints_for_missing() 'Update repaints to remove any missing assigned in new sim version

                infoMessage = curLang.status_modify & vbCrLf & settings.fsInfo.desc
            End If
        End If

        displayWaitAdorner = False

        Mouse.OverrideCursor = Nothing
    End Sub

#End Region

#Region "Assign Aircraft Repaint"
    ''' <summary>
    ''' At 100 entries, assigning is disabled. A candidate counts as a duplicate when its
    ''' manufacturer, type and variation all match an existing entry; the title is not compared.
    ''' With nothing selected, the command is disabled.
    ''' </summary>
    Private Function can_assignAircraft() As Boolean
        If assignedRepaints.Count > 99 Then
            Return False 'Maxed Assigned Repaints
        End If

        If selectedPossibleAssign IsNot Nothing Then
            Dim isAlreadyAssigned As Boolean = False
            For Each asn In assignedRepaints
                If asn.ui_manufacturer = selectedPossibleAssign.ui_manufacturer Then
                    If asn.ui_type = selectedPossibleAssign.ui_type Then
                        If asn.ui_variation = selectedPossibleAssign.ui_variation Then
                            isAlreadyAssigned = True
                            Exit For
                        End If
                    End If
                End If
            Next

            Return Not isAlreadyAssigned
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' The new entry's share is roughly 100/(n+1) of the weight. The other entries that are not
    ''' useOnce are scaled down in proportion, and the new entry gets whatever remains, so their
    ''' total stays exactly 100. With 50 and 50: usePct = 33.33, each becomes Round(66.67 * 0.5) =
    ''' 33, and the new entry gets 100 - 66 = 34.
    ''' </summary>
    Private Sub execute_assignAircraft(ByVal param As Object)
        If selectedPossibleAssign IsNot Nothing Then
            Dim newAsn As New repaint_visual With {.title = selectedPossibleAssign.title, .ui_manufacturer = selectedPossibleAssign.ui_manufacturer, _
                                                   .ui_type = selectedPossibleAssign.ui_type, .ui_variation = selectedPossibleAssign.ui_variation}

            Select Case assignedRepaints.Count
                Case 0 'No Assignments
                    newAsn.val = 100
                    newAsn.pctTotal = 100
                Case Else
                    For Each asn In assignedRepaints
                        ' pctTotal is recomputed from each current val as a fraction, so values
                        ' the user edited by hand since the last assignment are scaled correctly.
                        If Not asn.useOnce Then asn.pctTotal = asn.val / 100
                    Next

                    Dim usePct As Double = 100 / (assignedRepaints.Count + 1)
                    Dim aTotal As Integer = 100
                    For Each asn In assignedRepaints
                        If Not asn.useOnce Then
                            ' Math.Round rounds halves to even by default. Whatever rounding loses
                            ' or gains is absorbed by the new entry through aTotal.
                            asn.val = Math.Round((100 - usePct) * asn.pctTotal)
                            aTotal -= asn.val
                        End If
                    Next

                    newAsn.val = aTotal
            End Select

            assignedRepaints.Add(newAsn)

            ' pctTotal is refreshed for all entries, including the new one. A first entry's
            ' placeholder of 100 becomes 1.0, and a new val of 34 becomes 0.34.
            For Each asn In assignedRepaints
                If Not asn.useOnce Then asn.pctTotal = asn.val / 100
            Next

            ' Vals are changed on existing items in place, so a change is raised for the whole
            ' property to make views re-read them.
            OnPropertyChanged("assignedRepaints")
        End If
    End Sub

    ''' <summary>
    ''' Save needs the vals of entries that are not useOnce to total exactly 100, as in 34 + 33 +
    ''' 33. It also needs a difference from _origRepaints in count, or in val or useOnce at the same
    ''' index. A change to the title alone does not enable Save.
    ''' </summary>
    Private Function can_saveAircraftRepaints() As Boolean
        Dim total As Integer = 0
        For Each asn In assignedRepaints
            If Not asn.useOnce Then total += asn.val
        Next

        'Verify ending percent is 100%
        If total <> 100 Then
            Return False
        End If

        'Check values
        If assignedRepaints.Count <> _origRepaints.Count Then
            Return True
        Else
            'Same amount of repaints, lets compare.....
            For i = 0 To assignedRepaints.Count - 1
                If assignedRepaints(i).val <> _origRepaints(i).val Then
                    Return True
                End If

                If assignedRepaints(i).useOnce <> _origRepaints(i).useOnce Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function
    ''' <summary>
    ''' The group key is the codes of the selected equipment, carrier and operator. Only the first
    ''' matching group in repaintsInfo gets its list replaced. When no group matches, the repaint
    ''' data is still saved and reloaded without that change.
    ''' </summary>
    Private Sub execute_saveAircraftRepaints(ByVal param As Object)
        'Save repaint data
        Dim equip As String = utSelectedEquipment.code
        Dim carrier As String = utSelectedCarrier.code
        Dim oper As String = utSelectedOperator.code

        'Add the selected repaints to the "repaint" collection for this group
        For Each theRepaint In repaintsInfo.repaints
            If theRepaint.equip = equip AndAlso theRepaint.car = carrier AndAlso theRepaint.oper = oper Then
                theRepaint.vis.Clear()
                theRepaint.vis.AddRange(assignedRepaints)
                Exit For
            End If
        Next


        ' The repaints are written first and then reloaded into sim, so the running simulator data
        ' uses the new assignment.
        save_repaints(True)
        sim.reload_repaints()

        'Reset repaint data
        _origRepaints.Clear()
        For Each asn In assignedRepaints
            _origRepaints.Add(asn.Clone)
        Next
    End Sub
    ''' <summary>
    ''' Removing an entry does not rebalance the remaining weights. Unless the removed entry was
    ''' useOnce, the total drops below 100, and Save stays disabled until the vals are adjusted.
    ''' </summary>
    Private Sub execute_removeAssignedRepaint(ByVal param As Object)
        Dim removeItem As repaint_visual = param
        If removeItem IsNot Nothing Then
            assignedRepaints.Remove(removeItem)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' This counts the repaint groups in repaintsInfo, not the entries assigned in the current
    ''' group.
    ''' </summary>
    Public ReadOnly Property dash_totalCombo As Integer
        Get
            Return repaintsInfo.repaints.Count
        End Get
    End Property

#End Region

End Class
