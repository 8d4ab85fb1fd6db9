Imports System.Xml.Serialization
Imports System.IO
Imports DataContainers
Imports NodaTime
Imports utility

Partial Public Class UI_ViewModel
    Inherits PropertyChange


    'With respect, be sure to check changes in this file with the autoPilot.vb in the utlSimulator when editing.

    ' <summary>
    ' Writes the UI_settings to the utLive.cfg file.
    ' </summary>
    ' <remarks></remarks>
    Private Sub update_cfg_labels_with_settings()
        ' Get the path to the utLive.cfg file.
        Dim cfg_path As String = path_to_cfg()

        Dim color As String
        Dim delay As String

        ' Open this cfg with the INI handler.
        Dim cfg As New FltSim.IniFile(cfg_path)
        Dim selectT As UI.label_selection_information = settings.labelSelect

        ' Flags are written as "1" or "0" in the AContain section.
        cfg.WriteString("AContain", "ShowLabels", IIf(selectT.acft_ai = True, "1", "0"))
        cfg.WriteString("AContain", "ShowUserLabel", IIf(selectT.acft_user = True, "1", "0"))
        cfg.WriteString("AContain", "ShowLabelManufacturer", IIf(selectT.manufacturer = True, "1", "0"))
        cfg.WriteString("AContain", "ShowLabelModel", IIf(selectT.model = True, "1", "0"))
        cfg.WriteString("AContain", "ShowLabelTailNumber", IIf(selectT.tail = True, "1", "0"))
        cfg.WriteString("AContain", "ShowLabelDistance", IIf(selectT.distance = True, "1", "0"))
        cfg.WriteString("AContain", "ShowLabelAltitude", IIf(selectT.altitude = True, "1", "0"))
        cfg.WriteString("AContain", "ShowLabelAirspeed", IIf(selectT.airspeed = True, "1", "0"))
        cfg.WriteString("AContain", "ShowLabelHeading", IIf(selectT.heading = True, "1", "0"))
        cfg.WriteString("AContain", "ShowLabelAirline", IIf(selectT.callsign = True, "1", "0"))
        cfg.WriteString("AContain", "ShowLabelAirlineAndFlightNumber", IIf(selectT.fltnum = True, "1", "0"))
        cfg.WriteString("AContain", "ShowLabelFlightPlan", IIf(selectT.plan = True, "1", "0"))

        selectT = Nothing

        ' Determine the selected delay (in milliseconds)
        Dim T As Integer = settings.labelDelay.val * 1000
        delay = T.ToString("0000")

        ' Determine the selected ARGB vlaue.
        color = "FFFF0000"
        ' Values are ARGB hex strings with full alpha. Names must match exactly, so any other name
        ' or letter case falls back to red.
        Select Case settings.labelColor.ToString
            Case "dark blue"
                color = "FF00008B"
            Case "light blue"
                color = "FFADD8E6"
            Case "green"
                color = "FF008000"
            Case "maroon"
                color = "FF800000"
            Case "orange"
                color = "FFFFA500"
            Case "yellow"
                color = "FFFFFF00"
            Case "white"
                color = "FFFFFFFF"
            Case Else
                color = "FFFF0000"
        End Select

        cfg.WriteString("AContain", "LabelDelay", delay)
        cfg.WriteString("AContain", "LabelColor", color)
    End Sub

    Private Sub load_repaints()
        Dim path_data As String
        Try
            path_data = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive"

            Dim fullPath As String = path_data & "\Data\repaints.xml"

            ' When the file is missing, repaintsInfo is left as it was. Any read or deserialize
            ' error sets the same error message.
            If My.Computer.FileSystem.FileExists(fullPath) Then
                Using reader As StreamReader = New StreamReader(fullPath)
                    repaintsInfo = CType(RepaintInformation_Serializer.Deserialize(reader), FltSim.repaints_information)
                End Using
            Else
                ErrorMessage = "utLive is unable to load the repaints data"
            End If
        Catch ex As Exception
            ErrorMessage = "utLive is unable to load the repaints data"
        End Try


    End Sub

    Private Sub save_repaints(showMessage As Boolean)
        Try

            Dim path_data As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive"

            Dim fullPath As String = path_data & "\Data\repaints.xml"
            ' StreamWriter overwrites repaints.xml. If the Data folder is missing, an error
            ' message is shown.
            Dim reader As StreamWriter = New StreamWriter(fullPath)
            Dim writer As XmlSerializer = New XmlSerializer(repaintsInfo.GetType)
            writer.Serialize(reader, repaintsInfo)
            reader.Close()
            If showMessage Then infoMessage = "utLive repaints have been saved."

        Catch ex As Exception
            ErrorMessage = "utLive is unable to save the repaints data"
        End Try

    End Sub

    Private Sub update_repaints_for_missing()

        Try

            Dim allCodes As String = String.Empty
            Dim addedNew As Integer = 0


            ' First, collect all of he unique eCode-cCode combinations from the active schedules.
            Dim uniqueFleet = sim.sched.flight.Select(Function(x) New With {Key .eCode = x.eCode, Key .cCode = x.cCode, Key .oCode = x.oCode}).Distinct.ToList

            ' Now see if any of them are not in the repaintsInfo variable.   We'll keep a list of equipCodes and carCodes.
            Dim activeFleet As New List(Of uniqueFleetCombo)
            For Each l In uniqueFleet
                activeFleet.Add(New uniqueFleetCombo(l.eCode, l.cCode, l.oCode))
            Next

            For Each revenueFleet In activeFleet

                ' A combination with any empty code is skipped and never gets a fleet entry.
                If revenueFleet.eCode = String.Empty Or revenueFleet.cCode = String.Empty Or revenueFleet.oCode = String.Empty Then
                    Continue For
                End If

                Dim match As List(Of FltSim.repaint_fleet) = repaintsInfo.repaints.Where(Function(x) x.equip = revenueFleet.eCode AndAlso x.car = revenueFleet.cCode AndAlso x.oper = revenueFleet.oCode).ToList

                ' FIRST, test for a NO MATCH fleet condition.
                If match.Count = 0 Then

                    ' Create a new fleet_repaints structure - with just the equipment and carrier codes.
                    Dim newFleet As New FltSim.repaint_fleet With {.equip = revenueFleet.eCode, .car = revenueFleet.cCode, .oper = revenueFleet.oCode}

                    ' The purpose of the add_new_fleet function is to fill out the newFleet structre with dynamic repaint options.
                    newFleet = add_new_fleet(newFleet, revenueFleet.eCode, revenueFleet.cCode, revenueFleet.oCode)

                    ' Add the new fleet to eh repaints listing.
                    repaintsInfo.repaints.Add(newFleet)
                    ' addedNew counts fleets, not individual visuals, even though the message
                    ' below says repaints.
                    addedNew += 1

                Else
                    For Each fleet In match
                        ' A fleet was found in the existing repaints listing.

                        ' SECOND, test for an EXISTING fleet condition with no available repaints material.
                        If fleet.vis.Count <= 0 Then

                            ' Add new repaint skins to this fleet, replacing what currently exists.
                            fleet = add_new_fleet(fleet, fleet.equip, fleet.car, fleet.oper)

                            '' Find the fleet in the repaints structure.
                            Dim index As Integer = -1
                            ' The refilled fleet replaces the first entry with the same three
                            ' codes. Only the append branch counts toward addedNew.
                            For f = 0 To repaintsInfo.repaints.Count - 1
                                If repaintsInfo.repaints(f).equip = revenueFleet.eCode AndAlso repaintsInfo.repaints(f).car = revenueFleet.cCode AndAlso repaintsInfo.repaints(f).oper = revenueFleet.oCode Then
                                    index = f
                                    Exit For
                                End If
                            Next
                            If index >= 0 Then
                                repaintsInfo.repaints(index) = fleet.Clone
                            Else
                                repaintsInfo.repaints.Add(fleet)
                                addedNew += 1
                            End If

                        End If
                    Next
                End If
            Next

            ' The store is saved only when addedNew is above zero. Refilling an existing empty
            ' fleet does not by itself save or report anything.
            If addedNew > 0 Then
                save_repaints(False)

                If addedNew = 1 Then
                    infoMessage = "utLive added 1 new repaint"
                Else
                    infoMessage = "utLive added " & addedNew.ToString & " new repaints"
                End If

            End If
        Catch ex As Exception
            ' Any exception stops the remaining fleets. Changes already made to repaintsInfo stay
            ' in memory without being saved.
            ErrorMessage = "utLive encountered an error while checking repaints"
        End Try


    End Sub

    Private Function add_new_fleet(newFleet As FltSim.repaint_fleet, eCode As String, cCode As String, oCode As String) As FltSim.repaint_fleet

        ' FIRST, determine the aircraft TYPE from the equipment code.
        '
        Dim aircraftType As New newRepaint
        aircraftType.eCode = eCode
        Dim fallback As utlGlobal.fallback_information = sim.info.fallbacks.Where(AddressOf aircraftType.eMatchCode).FirstOrDefault

        ' When the equipment code has no fallback entry, the fleet is returned with its visuals
        ' untouched.
        If fallback IsNot Nothing Then

            ' SECOND, try and find a set of repaints for any primary match.
            ' Note: a primary match searches for an equipment-carrier-operator match to a FallbackAircraft structure.
            '
            Dim repaintPriority As Boolean = True

            ' Stage two looks for exact carrier and operator matches, first on the fleet's own
            ' equipment code and then on each fallback code in order. It stops at the first code
            ' that yields any new visual.
            Dim repaints As List(Of FltSim.repaint_visual) = linq_add_repaints(newFleet.vis, aircraftType.eCode, cCode, oCode)
            If repaints IsNot Nothing Then
                newFleet.vis.AddRange(repaints)
                repaintPriority = False
            Else
                For Each s As String In fallback.fallback
                    repaints = linq_add_repaints(newFleet.vis, s, cCode, oCode)
                    If repaints IsNot Nothing Then
                        newFleet.vis.AddRange(repaints)
                        repaintPriority = False
                        Exit For
                    End If
                Next
            End If

            'THIRD, try and find a The fallbacks structures always have a "blank" repaint that can be used to find a built - in repaint for that particular equipment code.
            If repaintPriority Then
                ' Stage three runs only when stage two found nothing. It matches on equipment code
                ' alone, with empty carrier and operator codes.
                Dim lastMatch As List(Of FltSim.repaint_visual) = linq_add_repaints(newFleet.vis, aircraftType.eCode, String.Empty, String.Empty)
                If lastMatch IsNot Nothing Then
                    newFleet.vis.AddRange(lastMatch)
                Else
                    For Each s As String In fallback.fallback
                        lastMatch = linq_add_repaints(newFleet.vis, s, String.Empty, String.Empty)
                        If lastMatch IsNot Nothing Then
                            newFleet.vis.AddRange(lastMatch)
                            Exit For
                        End If
                    Next
                End If
            End If

            ' Weights are recomputed over every visual in the fleet, including any it held before
            ' this call.
            limit_repaints_precentage(newFleet)

        End If

        Return newFleet

    End Function

    ''' <summary>
    ''' existingList is only read here. Titles are compared trimmed and lower-cased against both
    ''' existingList and this call's own results, so repeats are dropped.
    ''' </summary>
    Private Function linq_add_repaints(ByRef existingList As List(Of FltSim.repaint_visual), eCode As String, cCode As String, oCode As String) As List(Of FltSim.repaint_visual)
        Dim addRepaintInfo As New newCFGentry
        addRepaintInfo.eCode = eCode
        addRepaintInfo.cCode = cCode
        addRepaintInfo.oCode = oCode

        Dim newRepaints As New List(Of FltSim.repaint_visual)
        Dim MatchedAircraft As List(Of FltSim.fs_aircraft_information)
        ' An aircraft must pass both the primary and the secondary match to count.
        MatchedAircraft = fs_installed_aircraft.Where(AddressOf addRepaintInfo.cfgPrimaryMatch).ToList
        MatchedAircraft = MatchedAircraft.Where(AddressOf addRepaintInfo.cfgSecondaryMatch).ToList

        If MatchedAircraft IsNot Nothing AndAlso MatchedAircraft.Count > 0 Then
            For Each a As FltSim.fs_aircraft_information In MatchedAircraft
                Dim newVisual As New FltSim.repaint_visual(a.title)

                ' Don't add visuals already listed
                Dim foundVisual As Boolean = False
                For Each v As FltSim.repaint_visual In existingList
                    If v.title.Trim.ToLower = newVisual.title.Trim.ToLower Then
                        foundVisual = True
                        Exit For
                    End If
                Next
                For Each v As FltSim.repaint_visual In newRepaints
                    If v.title.Trim.ToLower = newVisual.title.Trim.ToLower Then
                        foundVisual = True
                        Exit For
                    End If
                Next

                If foundVisual = False Then
                    newRepaints.Add(newVisual.Clone)
                End If

            Next
        End If

        ' Returns Nothing rather than an empty list, and the callers test for that.
        If newRepaints.Count > 0 Then Return newRepaints
        Return Nothing
    End Function

    ''' <summary>
    ''' Spreads exactly 100 percentage points across the fleet's visuals, so the weights always sum
    ''' to 100. With zero or one visual nothing is changed, and a single visual keeps whatever val
    ''' it already had.
    ''' </summary>
    Private Sub limit_repaints_precentage(ByRef fleet As FltSim.repaint_fleet)

        If fleet.vis.Count > 1 Then
            Dim c As Integer
            Dim v As Integer
            Dim m As Integer

            ' Integer division gives each visual an equal floor share. With 3 visuals c = 33 and v
            ' = 99, which leaves 1 point over.
            c = 100 \ fleet.vis.Count
            v = 0
            For m = 0 To fleet.vis.Count - 1
                v += c
                fleet.vis(m).val = c
            Next

            ' Now fill the remaining possibilites, one increment at a time.
            Dim z As Integer = 100 - v
            Dim f As Integer = 0
            ' The leftover points go out one at a time from the first visual onward, so 3 visuals
            ' end up 34, 33, 33. Above 100 visuals c is 0 and the loop wraps, so only the first
            ' 100 visuals get 1 point each.
            For i = 1 To z
                fleet.vis(f).val += 1
                f += 1
                If f > fleet.vis.Count - 1 Then
                    f = 0
                End If
            Next

        End If

    End Sub

    Private Function get_new_cfg_entries() As List(Of newCFGentry)
        Dim results As List(Of newCFGentry)
        Dim pathName As String = "C:\Users\Sample User\Desktop\NewCFG.csv"

        results = New List(Of newCFGentry)
        Dim base_entries As List(Of String) = Read_BaseFile(pathName)
        For Each s As String In base_entries
            results.Add(New newCFGentry(s))
        Next

        Return results
    End Function

    Private Function get_new_repaint_entries() As List(Of newRepaint)
        Dim results As List(Of newRepaint)
        Dim pathName As String = "C:\Users\Sample User\Desktop\NewPaints.csv"

        results = New List(Of newRepaint)
        Dim base_entries As List(Of String) = Read_BaseFile(pathName)
        For Each s As String In base_entries
            results.Add(New newRepaint(s))
        Next

        Return results
    End Function

    Private Function update_this_cfg(ByRef newCFG As List(Of newCFGentry), pathName As String) As Boolean
        For Each cfg In newCFG
            ' Matches eCode against the given name, trimmed and case-insensitive, and stops at the
            ' first hit.
            If cfg.eCode.Trim.ToLower = pathName.Trim.ToLower Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Function find_type(eCode As String) As String
        For Each a As DataContainers.fltinfo.aircraft_information In sim.info.aircraft
            If a.code.Trim.ToLower = eCode.Trim.ToLower Then Return a.name.Trim
        Next
        Return String.Empty
    End Function

    Private Function find_variation(cCode As String, oCode As String) As String
        Dim carrier As String = String.Empty
        Dim operator2 As String = String.Empty

        ' No Exit For here, so the last airline with a matching code supplies the name.
        For Each a As DataContainers.fltinfo.airline_information In sim.info.airlines
            If a.code.Trim.ToLower = cCode.Trim.ToLower Then
                carrier = a.name.Trim
            End If
        Next
        For Each b As DataContainers.fltinfo.airline_information In sim.info.airlines
            If b.code.Trim.ToLower = oCode.Trim.ToLower Then
                operator2 = b.name.Trim
            End If
        Next

        ' This comparison is exact, while the lookups above are trimmed and case-insensitive. An
        ' unknown operator yields "<carrier> operated by " with an empty name.
        If cCode = oCode Then
            Return carrier
        Else
            Dim variation As String = carrier & " operated by " & operator2
            Return variation
        End If

    End Function

    Private Function find_callsign(oCode As String) As String
        For Each a As DataContainers.fltinfo.airline_information In sim.info.airlines
            If a.code.Trim.ToLower = oCode.Trim.ToLower Then
                Return a.callsign.ToUpper.Trim
            End If
        Next
        Return String.Empty
    End Function

    Private Function Read_BaseFile(fileName As String) As List(Of String)
        Dim results As List(Of String)

        'Read Entry
        Dim sr As New StreamReader(fileName)
        results = New List(Of String)
        While Not sr.EndOfStream
            Dim line As String = sr.ReadLine
            ' Lines starting with ";" are skipped as comments. Blank lines are kept and passed on,
            ' and a missing file throws to the caller.
            If Left(line, 1) <> ";" Then
                results.Add(line)
            End If
        End While
        sr.Close()
        Return results
    End Function

    ''' <summary> Searches for a flight sim through the default and portable install paths, and saves the results of the findings to the simulaotr configuration variables. </summary>
    Public Sub validate_fs_installations()

        ' Carbon copy the settings path information
        Dim savefsxInfo As UI.fltsimulator_info = settings.fsx_info.Clone
        Dim savesteamInfo As UI.fltsimulator_info = settings.steam_info.Clone
        Dim savep3d3Info As UI.fltsimulator_info = settings.p3d3_info.Clone
        Dim savep3d4Info As UI.fltsimulator_info = settings.p3d4_info.Clone

        ' Search for primary simulator lcoations in the registry.
        search_for_fsx(savefsxInfo, True)
        search_for_steam(savesteamInfo)
        ' This must run after search_for_steam. The Steam info gets an FSX-style registry search
        ' only when both results are unavailable, and crossCheckSteam is False here so a Steam
        ' folder is not rejected.
        If savesteamInfo.available = False AndAlso savefsxInfo.available = False Then search_for_fsx(savesteamInfo, False) ' The S!M strings are maintained in FSX builds if valid. However, if the Steam info is incorrect AND the FSX info is also incorrect, trigger a full S!M scan.
        search_for_prepar3d(savep3d3Info, 3)
        search_for_prepar3d(savep3d4Info, 4)

        Dim save As Boolean = False
        If (savefsxInfo.Equals(settings.fsx_info) = False) Then
            settings.fsx_info = savefsxInfo.Clone
            save = True
        End If
        If (savesteamInfo.Equals(settings.steam_info) = False) Then
            settings.steam_info = savesteamInfo.Clone
            save = True
        End If
        If (savep3d3Info.Equals(settings.p3d3_info) = False) Then
            settings.p3d3_info = savep3d3Info.Clone
            save = True
        End If
        If (savep3d4Info.Equals(settings.p3d4_info) = False) Then
            settings.p3d4_info = savep3d4Info.Clone
            save = True
        End If
        ' Settings are saved once, after all four searches.
        If save Then execute_saveSettings(Nothing)


        ' Add-on registration reads the settings after any update above. The True argument is
        ' passed only for the Prepar3D entries.
        If settings.fsx_info.available Then
            verify_add_launch_addon(settings.fsx_info, False)
        End If
        If settings.steam_info.available Then
            verify_add_launch_addon(settings.steam_info, False)
        End If
        If settings.p3d3_info.available Then
            verify_add_launch_addon(settings.p3d3_info, True)
        End If
        If settings.p3d4_info.available Then
            verify_add_launch_addon(settings.p3d4_info, True)
        End If

    End Sub

    Public Sub count_aircraft_installed_sims()

        If settings.fsx_info.available Then count_installed_aircraft(settings.fsx_info, False)
        If settings.steam_info.available Then count_installed_aircraft(settings.steam_info, False)
        If settings.p3d3_info.available Then count_installed_aircraft(settings.p3d3_info, True)
        If settings.p3d4_info.available Then count_installed_aircraft(settings.p3d4_info, True)

    End Sub

    Private Sub search_for_fsx(ByRef info As UI.fltsimulator_info, crossCheckSteam As Boolean)

        ' Find the current user data path for the "FSX" settings folder.
        ' ###################################################################################################
        Dim reg_path_current_user As String = "HKEY_CURRENT_USER\Software\Microsoft\Microsoft Games\Flight Simulator\10.0"
        Dim reg_key_current_user As String = "AppPath"
        Dim reg_path_local_machine_default As String = "HKEY_LOCAL_MACHINE\Software\Microsoft\Microsoft Games\Flight Simulator\10.0"
        Dim reg_key_local_machine_default As String = "SetupPath"
        Dim reg_path_local_machine_portable As String = "HKEY_LOCAL_MACHINE\Software\Wow6432Node\Microsoft\Microsoft Games\Flight Simulator\10.0"
        Dim reg_key_local_machine_portable As String = "SetupPath"
        Dim sim_program_name As String = "fsx.exe"

        Dim cfg_path As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Microsoft\FSX\"
        Dim cfg_name As String = "fsx.cfg"

        Dim obj_path As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Microsoft\FSX\"
        Dim obj_name As String = "fsx.cfg"


        ' FIRST, check the existing user settings for a valid path.
        If info.path <> String.Empty Then
            info.path = clean_path_of_null(info.path)
            If is_file_path_valid(info.path, sim_program_name) = False Then info.path = String.Empty
        End If

        ' SECOND, if no settings path was found, then try the registry for current user settings.
        If info.path = String.Empty Then
            ' The registry is tried in order: current-user AppPath, then machine SetupPath, then
            ' the Wow6432Node SetupPath.
            Dim found_path As String = clean_path_of_null(read_registry_path(reg_path_current_user, reg_key_current_user, sim_program_name)).Trim
            ' THIRD, if no current user registry path was found, then check the local machine default location.
            If found_path = String.Empty Then
                found_path = clean_path_of_null(read_registry_path(reg_path_local_machine_default, reg_key_local_machine_default, sim_program_name)).Trim
                ' FOURTH, if no default machine path was found, then check the local machine portable location.
                If found_path = String.Empty Then
                    found_path = clean_path_of_null(read_registry_path(reg_path_local_machine_portable, reg_key_local_machine_portable, sim_program_name)).Trim
                End If
            End If

            info.path = clean_path_of_null(found_path).Trim

        End If

        cfg_path = clean_path_of_null(cfg_path)
        obj_path = clean_path_of_null(obj_path)
        ' A cfg chosen by hand elsewhere (install_fsx) is kept while it is there.
        If My.Computer.FileSystem.FileExists(info.cfgPath) Then cfg_path = Left(info.cfgPath, InStrRev(info.cfgPath, "\"))
        If My.Computer.FileSystem.FileExists(info.objPath) Then obj_path = Left(info.objPath, InStrRev(info.objPath, "\"))

        ' If the ssim.cfg file can't be found it may not be recognized as a valid installation.
        If info.path <> String.Empty Then

            ' A folder that also holds FSXSEConfig.exe is the Steam edition, so the FSX entry is
            ' cleared. It is then left to the Steam search rather than counted twice.
            If crossCheckSteam Then
                Dim bin_file As String = "FSXSEConfig.exe"
                If is_file_path_valid(info.path, bin_file) Then
                    info.path = String.Empty
                    info.cfgPath = String.Empty
                    info.objPath = String.Empty
                    Exit Sub
                End If
            End If

            ' cfgPath and objPath are set together or cleared together. Both point to fsx.cfg in
            ' the user's AppData FSX folder, unless one was chosen by hand.
            If is_file_path_valid(cfg_path, cfg_name) Then
                If is_file_path_valid(obj_path, obj_name) Then
                    info.cfgPath = cfg_path & cfg_name
                    info.objPath = obj_path & obj_name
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

End Class
