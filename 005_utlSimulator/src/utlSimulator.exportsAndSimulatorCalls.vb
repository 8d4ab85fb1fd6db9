' Builds destination lists for airports and writes the export files that an external flight
' simulator reads, and it also carries that simulator's calls back into this class. The export
' routines read the schedule in sched.flight, look up codes in info and tails, and use
' retrieve_repaint to choose which carrier/operator/equipment combinations are written: the
' repaints list keeps those with no repaint, while the aircraft and schedule files keep those with
' one. The clock handler and the fs_ entry points share zDay, zHr, zMin, zSec and zulu. Each of
' them recomputes zulu as minute of the week and loads active flights only when the second is
' zero. The link and unlink methods change flags on entries in flights, found by ID or by tail
' number plus airports.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports DataContainers
Imports DataContainers.FltSim
Imports utlSimulator.search

Partial Public Class utlSimulator
    Inherits PropertyChange

    ''' <summary>
    ''' Raised on every clock tick after the simulated flights are updated and before
    ''' clock_secondElapsed.
    ''' </summary>
    Public Event fv_intervalElapsed As fv_intervalElapsedEventHandler


    ''' <summary>
    ''' For each airport, appends ICAO codes of other airports that have the same ramp size, within
    ''' distance bands in whatever unit DistanceBetweenPoints returns: small ramps over 50 and under
    ''' 120, medium over 175 and under 225, large over 200 and under 500. Then it overwrites
    ''' information.xml. Codes are appended to any value already in the fields.
    ''' </summary>
    Private Sub add_ga_destinations()
        ' Candidate lists are filtered once, so each inner loop only visits airports that can park
        ' that size.
        Dim smlDests As List(Of fltinfo.airport_information) = info.airports.Where(Function(a) a.parking.sml_ramp > 0).ToList
        Dim medDests As List(Of fltinfo.airport_information) = info.airports.Where(Function(a) a.parking.med_ramp > 0).ToList
        Dim lrgDests As List(Of fltinfo.airport_information) = info.airports.Where(Function(a) a.parking.lrg_ramp > 0).ToList

        For Each org In info.airports

            If org.parking.sml_ramp > 0 Then
                For Each dest In smlDests
                    ' An airport is never listed as its own destination.
                    If org.icao <> dest.icao Then
                        Dim dist As Double = AviationMath.AviationMath.DistanceBetweenPoints(org.loc, dest.loc)
                        If dist > 50 AndAlso dist < 120 Then
                            ' The first code is written without a separator and later ones are
                            ' prefixed with "|", giving for example "A|B|C".
                            If org.smlDestinations = String.Empty Then
                                org.smlDestinations = dest.icao
                            Else
                                org.smlDestinations &= "|" & dest.icao
                            End If
                        End If
                    End If
                Next
            End If

            If org.parking.med_ramp > 0 Then
                For Each dest In medDests
                    If org.icao <> dest.icao Then
                        Dim dist As Double = AviationMath.AviationMath.DistanceBetweenPoints(org.loc, dest.loc)
                        If dist > 175 AndAlso dist < 225 Then
                            If org.medDestinations = String.Empty Then
                                org.medDestinations = dest.icao
                            Else
                                org.medDestinations &= "|" & dest.icao
                            End If
                        End If
                    End If
                Next
            End If

            If org.parking.lrg_ramp > 0 Then
                For Each dest In lrgDests
                    If org.icao <> dest.icao Then
                        Dim dist As Double = AviationMath.AviationMath.DistanceBetweenPoints(org.loc, dest.loc)
                        If dist > 200 AndAlso dist < 500 Then
                            If org.lrgDestinations = String.Empty Then
                                org.lrgDestinations = dest.icao
                            Else
                                org.lrgDestinations &= "|" & dest.icao
                            End If
                        End If
                    End If
                Next
            End If

        Next

        ' Serializes the whole info object, including the new destination fields, to
        ' Data\information.xml under the application base directory, replacing its contents.
        Dim textWriter As New StreamWriter(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data\information.xml"))
        Dim x As New XmlSerializer(info.GetType)
        x.Serialize(textWriter, info)
        textWriter.Close()
    End Sub

    ''' <summary>
    ''' Groups the schedule into aircraft: sorts sched.flight in place by acftID, collects runs of
    ''' equal IDs into one unique_aircraft, and sorts each run by departure. Flights with a negative
    ''' acftID are skipped, and Nothing is returned if anything throws.
    ''' </summary>
    Private Function load_flights_as_aircraft() As List(Of unique_aircraft)
        Try

            Dim all_acft As New List(Of unique_aircraft)
            Dim last_acft_id As Integer

            sort.ascending.SortRoutines.ScheduleByAcftID(0, sched.flight.Count - 1, sched.flight)

            ' -999 can never equal a valid non-negative ID, so the first usable flight always
            ' starts a group.
            last_acft_id = -999
            Dim temp_flights As New List(Of fltinfo.flight_schedule)
            Dim temp_acft As New unique_aircraft

            For Each fl In sched.flight


                If fl.acftID >= 0 Then
                    If fl.acftID <> last_acft_id Then
                        last_acft_id = fl.acftID
                        ' An ID change closes the previous group. The Count check skips the empty
                        ' starting instance. For IDs 3,3,5, the group for 3 with two flights is
                        ' stored when 5 is reached.
                        If temp_acft.flights.Count > 0 Then
                            sort.ascending.SortRoutines.ScheduleByDepartureZulu(0, temp_acft.flights.Count - 1, temp_acft.flights)
                            all_acft.Add(temp_acft.Clone)
                        End If

                        temp_acft = New unique_aircraft
                        temp_acft.flights.Add(fl.Clone)
                    Else
                        temp_acft.flights.Add(fl.Clone)
                    End If
                End If
            Next
            ' The last aircraft meets no change of ID inside the loop, so it is added here.
            If temp_acft.flights.Count > 0 Then
                sort.ascending.SortRoutines.ScheduleByDepartureZulu(0, temp_acft.flights.Count - 1, temp_acft.flights)
                all_acft.Add(temp_acft.Clone)
            End If
            ' Audible signal that grouping finished.
            Beep()
            Return all_acft
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes one pipe-separated line for each distinct carrier/operator/equipment combination for
    ''' which retrieve_repaint returns blank. Each line holds the codes, the airline name (with "
    ''' operated by " and the operator name when the codes differ), the aircraft name, the flight
    ''' count, and the blank folder.
    ''' </summary>
    Private Sub export_needed_repaints()
        Dim utlFile As String
        Dim folder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive"

        utlFile = String.Concat(folder, "\utl.Repaints.txt")
        If File.Exists(utlFile) Then
            File.Delete(utlFile)
        End If

        Using stw As New StreamWriter(utlFile, False)
            Dim lastAcft As String
            Dim lastAln As String
            Dim lastOper As String
            Dim lastEquip As String

            Dim acft As fltinfo.aircraft_information
            Dim airline As fltinfo.airline_information
            Dim operatedBy As fltinfo.airline_information
            ' Distinct over the Key fields compares all three codes. The ordering by equipment,
            ' then operator, then carrier lets consecutive lines reuse the cached lookups held in
            ' the last* variables.
            Dim LineList = sched.flight.Select(Function(a) New With {Key a.cCode, Key a.oCode, Key a.eCode}).OrderBy(Function(a) a.eCode).ThenBy(Function(b) b.oCode).ThenBy(Function(c) c.cCode).Distinct.ToList
            lastAcft = String.Empty
            lastAln = String.Empty
            lastOper = String.Empty
            lastEquip = String.Empty
            For Each il In LineList
                Dim cc As String = il.cCode
                Dim oc As String = il.oCode
                Dim ec As String = il.eCode

                ' The aircraft search runs only when the equipment code changes.
                If ec <> lastEquip Then
                    lastEquip = ec
                    acft = SearchRoutines.AircraftByCode(info.aircraft, ec)
                End If

                If cc <> lastAln Then
                    lastAln = cc
                    airline = SearchRoutines.AirlineByCode(info.airlines, cc)
                    ' When operator and carrier codes match, the operator is taken from the
                    ' airline already found. Setting lastOper stops the next block from searching
                    ' again.
                    If airline IsNot Nothing AndAlso oc.Trim = cc.Trim Then
                        operatedBy = airline.Clone
                        lastOper = oc
                    End If
                End If
                ' In every other case the operator is looked up whenever its code differs from the
                ' previous one.
                If oc <> lastOper Then
                    lastOper = oc
                    operatedBy = SearchRoutines.AirlineByCode(info.airlines, oc)
                End If

                ' A combination with any unresolved code produces no line.
                If acft IsNot Nothing AndAlso airline IsNot Nothing AndAlso operatedBy IsNot Nothing Then
                    ' Counts schedule flights, not aircraft, for the combination. At this point
                    ' the last* values equal the current codes.
                    Dim buildAcft As Integer = sched.flight.Where(Function(a) a.cCode = lastAln AndAlso a.oCode = lastOper AndAlso a.eCode = lastEquip).Select(Function(a) a).Count

                    Dim eLine As String = cc.Trim & "." & oc.Trim & "." & ec.Trim
                    Dim repaintFolder = retrieve_repaint(cc, oc, ec)

                    ' Only combinations without a repaint are written, so the trailing folder
                    ' field is always blank.
                    If repaintFolder.Trim = String.Empty Then
                        Dim sb As New StringBuilder
                        sb.Append(cc).Append("|").Append(oc).Append("|").Append(ec).Append("|")
                        If cc.Trim = oc.Trim Then
                            sb.Append(airline.name.Trim).Append("|")
                        Else
                            sb.Append(airline.name.Trim).Append(" operated by ").Append(operatedBy.name.Trim).Append("|")
                        End If
                        sb.Append(acft.name.Trim).Append("|").Append(buildAcft.ToString).Append("|")
                        sb.Append(repaintFolder.Trim)
                        Dim outPut As String = sb.ToString
                        stw.WriteLine(outPut)
                    End If
                End If

            Next
        End Using
    End Sub

    ''' <summary>
    ''' Writes the aircraft-types CSV in two parts. First comes one line per distinct
    ''' carrier/operator/equipment/acftID that has a repaint and a known aircraft. Then come
    ''' fixed-profile lines for every repaint entry whose carrier and operator are both "XXX".
    ''' </summary>
    Private Sub export_aircraft_file()
        Dim utlFile As String
        Dim folder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive"

        utlFile = folder & "\Schedules\utl.AircraftTypes.csv"
        If File.Exists(utlFile) Then
            File.Delete(utlFile)
        End If

        Dim stw As New StreamWriter(utlFile, False)
        Dim lastAcft As String
        Dim acft As fltinfo.aircraft_information

        ' This list is not ordered, so the lastAcft cache only saves searches when neighbouring
        ' entries share equipment.
        Dim LineList = sched.flight.Select(Function(a) New With {Key a.cCode, Key a.oCode, Key a.eCode, Key a.acftID}).Distinct.ToList
        lastAcft = String.Empty

        For Each il In LineList
            If il.acftID >= 0 Then
                Dim ec As String = il.eCode
                If ec <> lastAcft Then acft = SearchRoutines.AircraftByCode(info.aircraft, ec)

                If acft IsNot Nothing Then
                    Dim tn As String = SearchRoutines.TailNumberByID(tails, il.acftID).tailNumber
                    Dim eLine As String = il.cCode.Trim & "." & il.oCode.Trim & "." & il.eCode.Trim
                    Dim repaintFolder = retrieve_repaint(il.cCode, il.oCode, il.eCode)
                    ' Carrier "ABC", operator "ABC" and acftID 42 give "ABCABC00042". The schedule
                    ' file builds IDs the same way, so lines in the two files match.
                    Dim ID As String = il.cCode.Trim & il.oCode.Trim & il.acftID.ToString("00000")
                    If repaintFolder <> String.Empty Then
                        Dim sb As New StringBuilder
                        sb.Append(ID).Append(",").Append(repaintFolder.Trim).Append(",")
                        sb.Append(acft.crzSpd.ToString).Append(",")
                        Dim ssrc As Integer = 10
                        ' Cruise altitude in hundreds of feet, so 35000 gives 350. The Double
                        ' quotient is rounded into the Integer.
                        Dim cruiseAlt As Integer = acft.crzAlt / 100
                        ' Range is widened by 100 each way, so a range of 1500 writes 1400 and
                        ' 1600.
                        Dim minaltrange As Integer = acft.range - 100
                        Dim maxaltrange As Integer = acft.range + 100
                        sb.Append(ssrc.ToString).Append(",").Append(cruiseAlt.ToString).Append(",")
                        sb.Append(minaltrange.ToString).Append(",").Append(maxaltrange.ToString).Append(",")
                        sb.Append(acft.minRunway.ToString).Append(",").Append(acft.rwyType.Trim).Append(",")
                        sb.Append(acft.radius.ToString).Append(",").Append("GATE|RAMP|CARGO|MIL_CARGO|MIL_COMBAT").Append(",")
                        sb.Append("100,no,no")

                        Dim output As String = sb.ToString
                        stw.WriteLine(output)

                    End If
                End If
                lastAcft = ec
            End If
        Next

        ' A single counter runs across all "XXX" entries, so generated IDs stay unique even
        ' between equipment codes, for example "XXXXXXBL000000" and then "XXXXXXBL000001".
        Dim count = 0
        'unrecognized aircraft
        For Each rf In repaintsInfo.repaints
            If rf.car = "XXX" AndAlso rf.oper = "XXX" Then
                For Each pl In rf.vis
                    Dim ID As String = "XXXXXX" & rf.equip.Trim & count.ToString("00000")

                    Dim sb As New StringBuilder
                    sb.Append(ID).Append(",").Append(pl.title.Trim).Append(",")

                    ' Each listed equipment code gets its own fixed field set, and any other code
                    ' gets the Case Else set.
                    Select Case rf.equip.Trim
                        Case "BL0"
                            sb.Append("450,180,390,500,1574,4000,HARD,9,RAMP,100,yes,no")
                        Case "BM0"
                            sb.Append("465,180,410,800,2000,4900,HARD,9,RAMP,100,yes,no")
                        Case "BH0"
                            sb.Append("480,180,430,1000,3250,6000,HARD,9,RAMP,100,yes,no")
                        Case "GL0"
                            sb.Append("124,20,100,15,497,2500,HARD|SOFT,5,RAMP,10,yes,yes")
                        Case "GM0"
                            sb.Append("235,50,150,50,800,2500,HARD,6,RAMP,50,yes,no")
                        Case Else
                            sb.Append("315,150,250,100,1298,4000,HARD,9,RAMP,50,yes,no")
                    End Select

                    Dim output As String = sb.ToString
                    stw.WriteLine(output)
                    count += 1
                Next
            End If
        Next

        stw.Close()
    End Sub

    ''' <summary>
    ''' Writes the schedule file. Flights passing acftFilter are ordered by acftID and then
    ''' departure. Each aircraft with a repaint gets a header line (ID, tail, percentage, ONE_WEEK,
    ''' IFR), then "{", one line per leg, "}" and a blank line.
    ''' </summary>
    Private Sub export_schedule_file()

        Dim utlFile As String
        Dim folder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive"

        utlFile = folder & "\Schedules\utl.Schedule.dat"
        If File.Exists(utlFile) Then
            File.Delete(utlFile)
        End If

        Dim stw As New StreamWriter(utlFile, False)
        Dim acftMatrix As List(Of DataContainers.fltinfo.flight_schedule) = sched.flight.Where(AddressOf acftFilter).OrderBy(Function(a) a.acftID).ThenBy(Function(b) b.dZulu).ToList
        ' -99 differs from any real ID, so the first flight always opens a block.
        Dim lastID As Integer = -99
        Dim lineStarted As Boolean = False
        For Each fl In acftMatrix
            ' A new ID first closes the previous block, if one is open, before writing its header.
            If fl.acftID <> lastID Then
                If lineStarted = True Then
                    stw.WriteLine("}")
                    stw.WriteLine
                    lineStarted = False
                End If

                Dim eCode = fl.cCode.Trim & "." & fl.oCode.Trim & "." & fl.eCode.Trim
                Dim repaintFolder = retrieve_repaint(fl.cCode, fl.oCode, fl.eCode)
                Dim tn As String = SearchRoutines.TailNumberByID(tails, fl.acftID).tailNumber
                Dim ID As String = fl.cCode.Trim & fl.oCode.Trim & fl.acftID.ToString("00000")

                ' An aircraft without a repaint leaves lineStarted False, so its remaining legs
                ' are skipped in the Else branch below.
                If repaintFolder.Trim = String.Empty Then
                Else

                    Dim sb As New StringBuilder
                    ' A negative percentage is clamped to 0 on the flight object itself. "#00"
                    ' pads values, so 5 is written as "05".
                    If fl.pct < 0 Then fl.pct = 0
                    sb.Append(ID.Trim).Append(",").Append(tn.Trim).Append(",").Append(fl.pct.ToString("#00")).Append(",ONE_WEEK,IFR")
                    Dim output As String = sb.ToString
                    stw.WriteLine(output)
                    stw.WriteLine("{")

                    Dim eloop As New StringBuilder
                    ' Leg line: departure time in day/hour/minute form, arrival code, the fixed
                    ' value 240, and the flight number.
                    eloop.Append(bglTimeFormat(fl.dZulu)).Append(",").Append(fl.arr.Trim).Append(",").Append("240").Append(",").Append(fl.fltnum.ToString)
                    Dim loopEntry As String = eloop.ToString
                    stw.WriteLine(loopEntry)
                    lineStarted = True
                End If

            Else

                If lineStarted = True Then
                    Dim eloop As New StringBuilder
                    eloop.Append(bglTimeFormat(fl.dZulu)).Append(",").Append(fl.arr.Trim).Append(",").Append("240").Append(",").Append(fl.fltnum.ToString)
                    Dim loopEntry As String = eloop.ToString
                    stw.WriteLine(loopEntry)
                End If

            End If

            lastID = fl.acftID

        Next

        ' The last open block never meets an ID change, so it is closed here.
        If lineStarted = True Then
            stw.WriteLine("}")
            stw.WriteLine
        End If
        stw.Close()
    End Sub

    ''' <summary>
    ''' Converts a minute of the week into day digit + HH + MM. For example, 3000 falls in
    ''' 2880–4319, giving day 2 and 120 minutes, so the result is "20200". Any value outside 0–8639
    ''' lands in Case Else as day 6 minus 8640 minutes.
    ''' </summary>
    Private Function bglTimeFormat(ByVal inTime As Integer) As String
        Dim Dy As String = String.Empty
        Dim Hr, Min As Integer
        Dim curZMin As Integer = 0

        Select Case inTime
            Case 0 To 1439
                Dy = 0
                curZMin = inTime
            Case 1440 To 2879
                Dy = 1
                curZMin = inTime - 1440
            Case 2880 To 4319
                Dy = 2
                curZMin = inTime - 2880
            Case 4320 To 5759
                Dy = 3
                curZMin = inTime - 4320
            Case 5760 To 7199
                Dy = 4
                curZMin = inTime - 5760
            Case 7200 To 8639
                Dy = 5
                curZMin = inTime - 7200
            Case Else
                Dy = 6
                curZMin = inTime - (1440 * 6)
        End Select

        ' Fix truncates, so 135 minutes gives 2 hours and 15 minutes.
        Hr = Fix(curZMin / 60)
        Min = curZMin - (Hr * 60)

        Return Dy & Hr.ToString("00") & Min.ToString("00")
    End Function
    ''' <summary>
    ''' On each clock tick the clock fields are copied and zulu is recomputed. Day 2, hour 3, minute
    ''' 15 gives 2*1440+180+15 = 3075. Active flights are reloaded once per simulated minute, at
    ''' second 0. Flights are updated on every tick, and then the events fire in a fixed order.
    ''' </summary>
    Private Sub _simClock_intervalElapsed() Handles _simClock.intervalElapsed
        zDay = simClock.days
        zHr = simClock.hours
        zMin = simClock.minutes
        zSec = simClock.seconds
        zulu = (zDay * 1440) + (zHr * 60) + zMin

        If zSec = 0 Then load_scheduled_flights(DataContainers.flight_category.active)
        update_simulated_flights()
        RaiseEvent fv_intervalElapsed()
        RaiseEvent clock_secondElapsed()
        If zSec = 0 Then RaiseEvent sb_boardUpdated()
    End Sub

    ''' <summary>
    ''' Sets the time reported by the external simulator and uses fs_update_simulated_flights. It
    ''' raises no events, and any exception is swallowed.
    ''' </summary>
    Public Sub fs_adjust_simClock(ByVal day As Integer, ByVal hr As Integer, ByVal min As Integer, ByVal sec As Integer)
        Try
            zDay = day
            zHr = hr
            zMin = min
            zSec = sec
            zulu = (zDay * 1440) + (zHr * 60) + zMin

            If zSec = 0 Then load_scheduled_flights(DataContainers.flight_category.active)
            fs_update_simulated_flights()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' fsRunning is cleared before the reset, and fs_start_simulator sets it True again.
    ''' </summary>
    Public Sub fs_reset_simulator(ByVal day As Integer, ByVal hr As Integer, ByVal min As Integer, ByVal sec As Integer)
        fsRunning = False
        reset_simulation()

        fs_start_simulator(day, hr, min, sec)
    End Sub

    Public Sub fs_start_simulator(ByVal day As Integer, ByVal hr As Integer, ByVal min As Integer, ByVal sec As Integer)
        Try

            _prevMinute = -1
            fsRunning = True
            zDay = day
            zHr = hr
            zMin = min
            zSec = sec
            zulu = (zDay * 1440) + (zHr * 60) + zMin
            fs_start_utl_simulation()

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Delegates directly to fs_update_active_flights.
    ''' </summary>
    Public Sub fs_update_enroute_simulator()
        fs_update_active_flights()
    End Sub

    ''' <summary>
    ''' Marks the first flight whose acID equals utlID as neither in the simulator nor controlled by
    ''' it. If no flight matches, nothing changes.
    ''' </summary>
    Public Sub fs_unlink_ai_aircraft(ByVal utlID As String)
        Try
            If flights.Count > 0 Then
                For Each fl In flights
                    If fl.acID = utlID Then
                        fl.inFS = False
                        fl.fsControlled = False
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception

        End Try
    End Sub

    Public Sub fs_link_ai_aircraft(ByVal tailNum As String, ByVal fsInfo As FltSim.aiAircaft_Information)
        Try
            If flights.Count > 0 Then
                ' Loops over a copy of the list, and only the first flight with a matching tail
                ' number and the airports the simulator reports is linked.
                For Each fl In flights.ToList
                    ' Null entries are skipped. Tail number, departure and arrival must all match
                    ' the simulator's report.
                    If fl IsNot Nothing AndAlso fl.tailNumber = tailNum AndAlso fl.dep.icao = fsInfo.dep AndAlso fl.arr.icao = fsInfo.arr Then
                        fl.neverMore = True
                        fl.inFS = True
                        ' A state of "sleep", after trimming and ignoring case, leaves the flight
                        ' uncontrolled. Any other state marks it controlled.
                        fl.fsControlled = IIf(fsInfo.state.Trim.ToLower = "sleep", False, True)
                        ' Frequency, state, gate, runway, altitude, speed and heading are copied
                        ' from the simulator's report.
                        fl.fsFreq = fsInfo.fsFreq
                        fl.fsState = fsInfo.state.Trim
                        fl.fsGate = fsInfo.park.Trim
                        fl.fsRunway = fsInfo.runway.Trim
                        fl.fsAlt = fsInfo.alt
                        fl.fsSpd = fsInfo.ias
                        fl.fsHdg = fsInfo.mag
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
