' Loads the flight schedule and the addon schedules, fills in per-leg data, and builds repaint
' pools and tower count files for the simulator. load_schedule_files reads the encrypted base
' schedule into sched and then merges each addon, so the addon code can number its aircraft above
' the base schedule's highest acftID. It then filters the legs and sorts them by acftID.
' load_repaints sorts repaint fleets by a CAR.OPER.EQUIP key that retrieve_repaint rebuilds to
' look fleets up, and it fills each fleet's pools that retrieve_repaint then draws from. The tower
' routines pass list results from builder functions to writers that overwrite fixed-name text
' files under productPath.
Imports System.IO
Imports System.Xml.Serialization
Imports AviationMath
Imports System.Security.Cryptography
Imports System.Text
Imports DataContainers.FltSim
Imports DataContainers.fltinfo
Imports DataContainers.UI

Imports NodaTime

Partial Public Class utlActiveSimulator
    Inherits PropertyChange


    ''' <summary>
    ''' Converts each leg's zulu times to airport-local times with NodaTime's TZDB zones, using the
    ''' offset in effect at each departure or arrival instant, so daylight saving follows the date.
    ''' The zone id is trimmed because the provider indexer needs an exact id and throws on an
    ''' unknown one. If either airport is missing, the leg's local times stay unchanged and only a
    ''' beep signals it.
    ''' </summary>
    Private Sub update_schedule_local_times(ByRef theSchedule As List(Of flight_schedule))
        Dim arrApt As airport_information
        Dim depApt As airport_information
        For Each F As flight_schedule In theSchedule
            depApt = search.SearchRoutines.AirportByICAO(info.airports, F.dep)
            arrApt = search.SearchRoutines.AirportByICAO(info.airports, F.arr)
            If depApt IsNot Nothing AndAlso arrApt IsNot Nothing Then
                Dim dZulu As Integer = F.dZulu
                Dim aZulu As Integer = F.aZulu

                Dim provider = DateTimeZoneProviders.Tzdb
                Dim dZone = provider(depApt.isoTZ.Trim)
                Dim aZone = provider(arrApt.isoTZ.Trim)
                Dim t1 = Instant.FromUnixTimeSeconds(get_epoch_seconds(F.dZulu))
                Dim t2 = Instant.FromUnixTimeSeconds(get_epoch_seconds(F.aZulu))
                Dim dServerOffset = dZone.GetUtcOffset(t1)
                Dim aServerOffset = aZone.GetUtcOffset(t2)

                ' The zulu times are minutes, so the offset is added in minutes. For example,
                ' dZulu 600 with an offset of -05:00 passes 600 - 300 = 300 to safe_ut_time.
                F.dLocal = safe_ut_time(CInt(F.dZulu + dServerOffset.ToTimeSpan.TotalMinutes))
                F.aLocal = safe_ut_time(CInt(F.aZulu + aServerOffset.ToTimeSpan.TotalMinutes))
            Else
                Beep()
            End If
        Next F
    End Sub
    ''' <summary>
    ''' Shuffles destination lists only for ramp sizes the airport actually has, checking each of
    ''' the three ramp counts on its own.
    ''' </summary>
    Private Sub randomize_destinations()
        For Each apt As airport_information In info.airports
            If apt.parking.sml_ramp > 0 Then
                randomize_airport_destinations(apt.smlDest)
            End If
            If apt.parking.med_ramp > 0 Then
                randomize_airport_destinations(apt.lrgDest)
            End If
            If apt.parking.lrg_ramp > 0 Then
                randomize_airport_destinations(apt.lrgDest)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Fisher-Yates shuffle in place, so each ordering is equally likely. The Static Random is
    ''' created once and shared by every call, so calls made close together do not get the same
    ''' time-based seed. An empty list gives nEnd = -1, and the loop does not run.
    ''' </summary>
    Private Sub randomize_airport_destinations(ByRef aptList As List(Of String))
        Static rndObj As New Random
        Dim Tempstoreage As String
        Dim nEnd As Integer = aptList.Count - 1

        Dim bucket As Integer
        For n As Integer = 0 To nEnd
            ' The upper bound of Next is exclusive, so bucket falls in n..nEnd. With 4 items, step
            ' 0 picks from 0..3 and step 3 can only pick 3.
            bucket = rndObj.Next(n, nEnd + 1)
            Tempstoreage = aptList.Item(bucket)
            aptList(bucket) = aptList(n)
            aptList(n) = Tempstoreage
        Next

    End Sub
    ''' <summary>
    ''' If the repaints file is missing, repaintsInfo keeps whatever it already held, and the
    ''' preparation below runs only when that is not Nothing.
    ''' </summary>
    Private Sub load_repaints()
        Dim FilePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive"
        Dim fileNAME As String = FilePath & "\Data\repaints.xml"
        If My.Computer.FileSystem.FileExists(fileNAME) Then
            Using rText = New StreamReader(fileNAME)
                repaintsInfo = CType(RepaintInformation_Serializer.Deserialize(rText), repaints_information)
            End Using
        End If

        If repaintsInfo IsNot Nothing Then

            '/- sort the repaints ----------------------------------
            For Each fleet In repaintsInfo.repaints
                ' The key must match the one retrieve_repaint builds: trimmed, upper case,
                ' dot-joined. For example, " ab", "cd ", "b738" becomes "AB.CD.B738".
                Dim fleetString As String = String.Concat(fleet.car.Trim.ToUpper(), ".", fleet.oper.Trim.ToUpper(), ".", fleet.equip.Trim.ToUpper())
                fleet.sortString = fleetString
            Next
            ' The list is sorted by that key so SearchRoutines.RepaintInformation can find a fleet
            ' by it.
            sort.ascending.SortRoutines.RepaintsInformation(0, repaintsInfo.repaints.Count - 1, repaintsInfo.repaints)


            For Each fleet In repaintsInfo.repaints
                ' The pools are rebuilt from vis on every load, and curindex is reset, so repeated
                ' loads do not pile up entries.
                fleet.onceList.Clear()
                fleet.repaintBucket.Clear()
                fleet.curindex = 0
                If fleet.vis.Count > 0 Then
                    For Each paint In fleet.vis
                        If paint.useOnce Then
                            fleet.onceList.Add(paint.title)
                        Else
                            Dim index As Integer
                            ' A paint's val is its weight: val = 3 adds three copies of the title,
                            ' so the paint comes up three times per cycle. A val of zero or less
                            ' adds none.
                            For index = 1 To paint.val
                                fleet.repaintBucket.Add(paint.title)
                            Next index
                        End If
                    Next paint
                    RandomizeRepaintBucket(fleet.repaintBucket)
                End If
            Next fleet
        End If

    End Sub
    ''' <summary>
    ''' Returns a repaint title for a carrier/operator/equipment trio, or an empty string when no
    ''' fleet matches or both pools are empty. Use-once paints are handed out first, in order, and
    ''' each is removed as it is used. After those run out, the weighted bucket is walked
    ''' round-robin.
    ''' </summary>
    Private Function retrieve_repaint(c As String, o As String, e As String) As String
        Dim aString As String = ""
        Dim writeDebugData As Boolean = False
        Dim fleetString As String = String.Concat(c.Trim.ToUpper(), ".", o.Trim.ToUpper(), ".", e.Trim.ToUpper())
        Dim fleet As repaint_fleet = search.SearchRoutines.RepaintInformation(repaintsInfo.repaints, fleetString)
        aString = String.Empty
        If fleet IsNot Nothing Then
            If fleet.onceList.Count > 0 Then
                aString = fleet.onceList.First
                fleet.onceList.RemoveAt(0)
            ElseIf fleet.repaintBucket.Count > 0 Then
                Dim cTemp As String = fleet.repaintBucket(fleet.curindex)
                If Not settings.useGenericPaints Then
                    ' When generic paints are disabled, a bucket entry containing the marker
                    ' substring yields an empty string, but the cursor still advances past it.
                    aString = IIf(InStr(cTemp.ToLower, "daedalus") > 0, String.Empty, cTemp)
                Else
                    aString = cTemp
                End If
                ' Wraps the cursor: with 3 entries and curindex 2, the next value is 0.
                fleet.curindex = IIf(fleet.curindex + 1 >= fleet.repaintBucket.Count, 0, fleet.curindex + 1)
                If InStr(cTemp.ToLower, "daedalus") > 0 Then
                    If writeDebugData Then
                        write_generic_repaint(c, o, e)
                    End If
                End If
            Else
                aString = String.Empty
            End If
        End If
        Return aString
    End Function
    ''' <summary>
    ''' Appends one line, eCode|carrier name|operator name, to a text file under productPath,
    ''' creating the file if needed. Both codes must resolve to airlines, because .name is read
    ''' straight from the lookup result.
    ''' </summary>
    Private Sub write_generic_repaint(c As String, o As String, eCode As String)
        Dim cName As String = search.SearchRoutines.AirlineByCode(info.airlines, c.Trim).name
        Dim oName As String = search.SearchRoutines.AirlineByCode(info.airlines, o.Trim).name

        Dim fileName As String = productPath & "\generic_aircraft.txt"
        Dim SW As New StreamWriter(fileName, True)
        Dim dataLine As String = String.Concat(eCode.Trim(), "|", cName.Trim, "|", oName.Trim)
        SW.WriteLine(dataLine)
        SW.Close()

    End Sub
    ''' <summary>
    ''' Order matters. The base schedule must be in sched before load_addon_schedules runs, because
    ''' that routine takes the max acftID from sched and appends to it. Filtering comes before the
    ''' GA block, so GA IDs start above the surviving legs. The acftID sort comes last.
    ''' </summary>
    Private Sub load_schedule_files()
        Dim maxID As Integer

        sched = read_encrypted_schedule()
        load_addon_schedules()
        If settings.doUnconnected Then
            ' Unconnected legs are marked with acftID -1. Each one gets its own new ID above the
            ' current maximum: with a max of 120, they become 121, 122 and so on.
            maxID = get_max_acftID()
            For Each aFlight As flight_schedule In sched.flight
                If aFlight.acftID = -1 Then
                    maxID = maxID + 1
                    aFlight.acftID = maxID
                End If
            Next
        End If
        sched.flight.RemoveAll(AddressOf remove_retired_aircraft)
        sched.flight.RemoveAll(AddressOf remove_helicopters)

        If _doLoadGA Then
            ' If sched.flight is empty here, maxFromSched stays at Integer.MinValue, and GA
            ' numbering starts at Integer.MinValue + 1.
            Dim maxFromSched As Integer = Integer.MinValue
            For Each F In sched.flight
                If F.acftID > maxFromSched Then maxFromSched = F.acftID
            Next F
            sched.flight.AddRange(create_general_aviation_schedule(maxFromSched + 1))
        End If

        sched.flight.RemoveAll(AddressOf remove_no_demand)
        ' The board's limit filter reads each leg's carrier flag.
        For Each F In sched.flight
            Dim car As airline_information = search.SearchRoutines.AirlineByCode(info.airlines, F.cCode)
            If car IsNot Nothing Then F.carIsDomestic = car.isDomestic
        Next F
        sort.ascending.SortRoutines.ScheduleByAcftID(0, sched.flight.Count - 1, sched.flight)
    End Sub
    ''' <summary>
    ''' Lines beginning with ";" are the header, name|version. Every other line is a flight. The
    ''' header's position does not affect idx, which counts only flight lines, from 0, in file
    ''' order.
    ''' </summary>
    Private Function read_encrypted_schedule() As schedule_information
        Dim scheduleInfo = New schedule_information
        Dim d As New FileProtection()
        Dim filePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive"
        Dim fileNAme As String = filePath & "\Schedules\utl_airlines.utl"
        Dim encryptText As StreamReader = d.DecryptFromFile(fileNAme)

        Dim contents As String
        Dim theList As New List(Of String)
        While Not encryptText.EndOfStream
            contents = encryptText.ReadLine()
            'schedules starts with ; , aircraft.operators and flights start with seqID
            If Left(contents, 1) <> ";" Then
                theList.Add(contents)
            Else
                contents = contents.Replace(";", String.Empty)
                Dim aStr() As String = contents.Trim().Split("|"c)
                scheduleInfo.name = aStr(0).Trim()
                ' Double.Parse uses the current culture, so the version text must match that
                ' culture's decimal separator.
                scheduleInfo.version = Double.Parse(aStr(1))
            End If

        End While

        Dim seqID As Integer = 0
        For Each sLine In theList
            scheduleInfo.flight.Add(New flight_schedule(sLine))
            scheduleInfo.flight.Last.idx = seqID
            seqID = seqID + 1
        Next sLine
        encryptText.Close()

        '/-	<Do not delete> ---------------------------------------
        If scheduleInfo.flight.Count > 500000 Then
            Dim bakName As String = filePath & "\Schedules\utl_airlines.bak"
            If File.Exists(bakName) Then File.Delete(bakName)
        End If

        Return scheduleInfo
    End Function
    ''' <summary>
    ''' Only files whose extension is exactly ".xml" are loaded, because the comparison is
    ''' case-sensitive. The airports, airlines and aircraft of each addon are registered before
    ''' create_flight_schedule runs.
    ''' </summary>
    Private Sub load_addon_schedules()
        Dim nextID As Integer = get_max_acftID()
        Dim acftList As List(Of Integer)
        addons.Clear()

        Dim filePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive"
        Dim fileName As String = filePath & "\Schedules\"
        Dim di As New IO.DirectoryInfo(fileName)
        Dim files As IO.FileInfo() = di.GetFiles()
        For Each file In files
            If file.Extension = ".xml" Then
                Dim anAddon As addon_schedule = load_addon_schedule_file(file.FullName)
                If anAddon IsNot Nothing Then
                    add_addon_airport(anAddon)
                    add_addon_airline(anAddon)
                    add_addon_aircraft(anAddon)
                    anAddon.create_flight_schedule()
                    addons.Add(anAddon)
                End If
            End If
        Next file


        '/-------- we need to get a unique acftID for each repeat aircraft
        '/here. We're not going to do any addon paperwork. The repeated aircraft will 
        '/just blend in to the general fleet.
        For Each addon In addons
            ' Every distinct acftID in an addon gets a fresh number above all IDs given out so
            ' far. With a base max of 500 and addon IDs {1, 2}, they become 501 and 502, and the
            ' next addon starts at 503.
            acftList = addon.flight.Select(Function(theFlight) theFlight.acftID).Distinct.ToList
            For Each ID In acftList
                nextID = nextID + 1
                For Each aFlight In addon.flight
                    If aFlight.acftID = ID Then aFlight.acftID = nextID
                Next aFlight
            Next ID

            Dim addonHandled As Boolean = False
            ' Addons are matched to saved settings by trimmed, case-insensitive name. A known but
            ' unselected addon is left out of sched. An unknown addon is recorded as selected and
            ' merged.
            For Each anAddon In settings.addons
                If addon.name.Trim.ToLower = anAddon.name.Trim.ToLower Then
                    addonHandled = True
                    If anAddon.IsSelected Then
                        sched.flight.AddRange(addon.flight)
                    End If
                    Exit For
                End If
            Next
            If Not addonHandled Then
                settings.addons.Add(New addon_schedule_information With {.IsSelected = True, .name = addon.name})
                sched.flight.AddRange(addon.flight)
            End If

        Next addon
    End Sub
    Private Function load_addon_schedule_file(fileName As String) As addon_schedule

        Dim anAddon As New addon_schedule
        Using textStream = New StreamReader(fileName)
            anAddon = CType(AddonInformation_Serializer.Deserialize(textStream), addon_schedule)
        End Using

        Return anAddon
    End Function
    ''' <summary>
    ''' Adds only airports whose ICAO code is not already known, so existing entries take
    ''' precedence. The list is re-sorted after each add so the next ICAO lookup still finds entries
    ''' in order.
    ''' </summary>
    Private Sub add_addon_airport(ByRef addon As addon_schedule)
        Dim infoApt As airport_information
        For Each apt In addon.airports
            infoApt = search.SearchRoutines.AirportByICAO(info.airports, apt.icao)
            If infoApt Is Nothing Then
                info.airports.Add(apt)
                sort.ascending.SortRoutines.Airports_ByICAO(0, info.airports.Count - 1, info.airports)
            End If
        Next apt
    End Sub
    ''' <summary>
    ''' Same pattern for airlines by code: existing entries win, and the list is re-sorted after
    ''' each add so lookups by code keep working.
    ''' </summary>
    Private Sub add_addon_airline(ByRef addon As addon_schedule)
        Dim infoAirline As airline_information
        For Each airline In addon.airlines
            infoAirline = search.SearchRoutines.AirlineByCode(info.airlines, airline.code)
            If infoAirline Is Nothing Then
                info.airlines.Add(airline)
                sort.ascending.SortRoutines.Airlines_ByCode(0, info.airlines.Count - 1, info.airlines)
            End If
        Next airline
    End Sub
    ''' <summary>
    ''' Same pattern for aircraft by code: existing entries win, and the list is re-sorted after
    ''' each add.
    ''' </summary>
    Private Sub add_addon_aircraft(ByRef addon As addon_schedule)
        Dim infoAircraft As aircraft_information
        For Each anAircraft In addon.aircraft
            infoAircraft = search.SearchRoutines.AircraftByCode(info.aircraft, anAircraft.code)
            If infoAircraft Is Nothing Then
                info.aircraft.Add(anAircraft)
                sort.ascending.SortRoutines.Aircraft_ByCode(0, info.aircraft.Count - 1, info.aircraft)
            End If
        Next anAircraft
    End Sub
    ''' <summary>
    ''' Returns Integer.MinValue when sched.flight is empty.
    ''' </summary>
    Private Function get_max_acftID() As Integer
        Dim maxID As Integer = Integer.MinValue
        For Each aSchedule As flight_schedule In sched.flight
            maxID = Math.Max(aSchedule.acftID, maxID)
        Next aSchedule
        Return maxID
    End Function
    ''' <summary>
    ''' Writes the report of legs with unknown codes, then beeps once for each distinct carrier code
    ''' with no airline record, and once more at the end.
    ''' </summary>
    Private Sub check_airline_codes()
        Dim infoAirline As airline_information
        update_blank_airlines()
        Dim schedList As List(Of String) = (From theSched As flight_schedule In sched.flight
                                            Select theSched.cCode).Distinct.ToList


        For Each sCode In schedList
            infoAirline = search.SearchRoutines.AirlineByCode(info.airlines, sCode)
            If infoAirline Is Nothing Then
                Beep()
            End If
        Next sCode
        Beep()
    End Sub
    ''' <summary>
    ''' Rewrites the report from scratch with one line per leg whose carrier or operator code is
    ''' "n/a", in the form cCode|oCode|eCode|dep|arr.
    ''' </summary>
    Private Sub update_blank_airlines()
        Dim fileName As String = productPath & "\missing_ailine_flights.txt"
        Dim flightList As List(Of flight_schedule) = (From theSched As flight_schedule In sched.flight
                                                     Where theSched.cCode = "n/a" Or
                                                         theSched.oCode = "n/a").ToList
        'Erase the old notes
        If File.Exists(fileName) Then
            File.Delete(fileName)
        End If

        Dim SW As New StreamWriter(fileName, False)
        For Each aFlight In flightList
            Dim sData As String = String.Concat(aFlight.cCode.Trim(), "|",
                                           aFlight.oCode.Trim(), "|",
                                           aFlight.eCode.Trim(), "|",
                                           aFlight.dep.Trim(), "|",
                                           aFlight.arr.Trim())

            SW.WriteLine(sData)
        Next aFlight
        SW.Close()
        SW.Dispose()

    End Sub
    ''' <summary>
    ''' 300 is passed as a count to the airport and fleet builders and writers. The airport counts
    ''' are written before create_equipment_counts reads the same list.
    ''' </summary>
    Private Sub create_tower_sim_data()

        Dim twrList As List(Of twr_airport_information) = create_twr_airport_information()
        Dim equipList As List(Of twr_equipment_information)
        Dim fleetList As List(Of twr_fleet_information) = create_twr_fleet_information(twrList, 300)
        equipList = create_twr_equipment_information(twrList, 300)
        write_twr_airport_information(twrList, 300)
        write_twr_fleet_information(fleetList)
        write_twr_equipment_information(equipList)
        Dim aptList As List(Of airport_counts) = create_airport_counts()
        Dim combList As List(Of equipment_combination)
        write_airport_counts(aptList)
        combList = create_equipment_counts(aptList)
        write_equipment_counts(combList)

    End Sub

    ''' <summary>
    ''' Writes entries 0 to 299 as rank|ICAO|IATA|name|location|total. aptList must hold at least
    ''' 300 entries, and each ICAO must resolve to an airport, because the lookup result is read
    ''' directly.
    ''' </summary>
    Private Sub write_airport_counts(ByRef aptList As List(Of airport_counts))
        Dim datum As System.Text.StringBuilder
        Dim apt As airport_information
        Dim fileName As String = productPath & "\towerCounts.txt"
        If File.Exists(fileName) Then
            File.Delete(fileName)
        End If

        Dim SW As New StreamWriter(fileName, False)
        For I As Integer = 0 To 299
            apt = search.SearchRoutines.AirportByICAO(info.airports, aptList(I).icao)
            datum = New System.Text.StringBuilder
            datum.Append((I + 1).ToString()).Append("|")
            datum.Append(apt.icao.Trim).Append("|").Append(apt.iata.Trim).Append("|").Append(apt.name.Trim).Append("|")
            datum.Append(apt.location_name.Trim).Append("|").Append(aptList(I).totalCount.ToString)
            SW.WriteLine(datum.ToString())
        Next I

        SW.Close()
        SW.Dispose()

    End Sub


    Private Sub write_equipment_counts(ByRef equipList As List(Of equipment_combination))
        Dim fileName As String = productPath & "\towerEquipment.txt"
        If File.Exists(fileName) Then
            File.Delete(fileName)
        End If
        Dim SW As New StreamWriter(fileName, False)

        '/-1 count the operations. ------------------
        For Each C In equipList
            ' operationsCount is the total across all five levels, and that total is what each
            ' output line reports.
            C.operationsCount = C.lvl100 + C.lvl150 + C.lvl200 + C.lvl250 + C.lvl300
        Next C

        '/-2 Do the 100 level ----------------------
        For Each L As equipment_combination In equipList
            ' Each combination is written once, in the block for the lowest level where it has
            ' operations, and the blocks are written in ascending level order. For example, lvl100
            ' = 0, lvl150 = 4, lvl200 = 2 is written only at 150, with a count of 6.
            If L.lvl100 > 0 Then SW.WriteLine(create_equipment_line(L, 100))
        Next L


        '/-2 Do the 150 level ----------------------
        For Each L As equipment_combination In equipList
            If L.lvl150 > 0 AndAlso L.lvl100 <= 0 Then SW.WriteLine(create_equipment_line(L, 150))
        Next L

        '/-2 Do the 200 level ----------------------
        For Each L As equipment_combination In equipList
            If L.lvl200 > 0 AndAlso L.lvl100 = 0 And L.lvl150 = 0 Then SW.WriteLine(create_equipment_line(L, 200))
        Next L

        '/-2 Do the 250 level ----------------------
        For Each L As equipment_combination In equipList
            If L.lvl250 > 0 AndAlso L.lvl100 = 0 And L.lvl150 = 0 And L.lvl200 = 0 Then SW.WriteLine(create_equipment_line(L, 250))
        Next L

        '/-2 Do the 300 level ----------------------
        For Each L As equipment_combination In equipList
            If L.lvl300 > 0 AndAlso L.lvl100 = 0 And L.lvl150 = 0 And L.lvl200 = 0 And L.lvl250 = 0 Then SW.WriteLine(create_equipment_line(L, 300))
        Next L

        SW.Close()
        SW.Dispose()


    End Sub
    ''' <summary>
    ''' Builds cCode|oCode|airline name|eCode|equipment name|operations|level, with text fields
    ''' trimmed.
    ''' </summary>
    Private Function create_equipment_line(e As equipment_combination, level As Integer) As String
        Dim dataLine As New System.Text.StringBuilder
        dataLine.Append(e.cCode.Trim).Append("|").Append(e.oCode.Trim).Append("|")
        dataLine.Append(e.airlineName.Trim).Append("|")
        dataLine.Append(e.eCode.Trim).Append("|").Append(e.equipmentName.Trim).Append("|")
        dataLine.Append(e.operationsCount.ToString).Append("|").Append(level.ToString)
        Return dataLine.ToString
    End Function

End Class
