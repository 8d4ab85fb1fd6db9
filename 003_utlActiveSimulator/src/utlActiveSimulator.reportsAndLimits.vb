' Writes pipe-delimited text reports into productPath about scheduled flights at an airport,
' aircraft on the ground or en route, and generic repaint usage. It also filters aircraft and
' schedule lists against the user's include and exclude limits. Times are whole minutes.
' time_to_readable renders them as HH:MM, and isTimeBetween handles windows that wrap past the end
' of the week. A shared report is opened with create_report_writer or generate_flight_report,
' filled by write_aircraft_report or generate_ground_report, and closed with close_report_writer.
' generate_limits must run before limit_query_with_lists, which reads the lists it builds.
Imports DataContainers
Imports DataContainers.fltinfo
Imports DataContainers.FltSim
Imports AviationMath

Partial Public Class utlActiveSimulator
    Inherits PropertyChange

#Region "Miscellaneous Methods"
    ''' <summary>
    ''' Writes up to 49 departures and 49 arrivals for one airport over the next day of schedule,
    ''' overwriting any earlier report for the same code.
    ''' </summary>
    Private Sub generate_aircraft_report(ByVal icao As String)
        Dim outString As String = productPath & "\aircraft_report_" & icao.Trim & ".txt"
        Dim mysw As New IO.StreamWriter(outString, False)

        Dim tempString As String = time_to_readable(zulu)
        mysw.WriteLine(tempString)
        Dim startTime As Integer = zulu
        ' The window runs from now to one day ahead, and is wrapped back into the week so
        ' isTimeBetween can treat it as a wrapped range.
        Dim endTime As Integer = zulu + utMinutesInDay
        If endTime >= utMinutesInWeek Then endTime -= utMinutesInWeek

        ' Airport codes are compared trimmed and case-insensitively here, but the filters two
        ' lines below compare the other end exactly, untrimmed and case-sensitive.
        Dim arrList As List(Of flight_schedule) = (From s In sched.flight
                                                   Where s.arr.Trim.ToLower = icao.Trim.ToLower AndAlso
                                                       isTimeBetween(startTime, endTime, s.aZulu)).ToList

        Dim depList As List(Of flight_schedule) = (From s In sched.flight
                                                   Where s.dep.Trim.ToLower = icao.Trim.ToLower AndAlso
                                                       isTimeBetween(startTime, endTime, s.dZulu)).ToList


        ' Drops flights that depart and arrive at the same airport, so each such flight is not
        ' listed under both sections.
        arrList = (From a In arrList Where a.dep <> icao).ToList
        depList = (From d In depList Where d.arr <> icao).ToList

        sort.ascending.SortRoutines.SchedulebyArrivalTime(0, arrList.Count - 1, arrList)
        sort.ascending.SortRoutines.SchedulebyDepartureTime(0, depList.Count - 1, depList)

        Dim aptDepCount As Integer = 0
        Dim aptArrCount As Integer = 0

        For Each sched_entry In depList.ToList
            aptDepCount = aptDepCount + 1
            ' The counter rises before the check, so the loop stops on the 50th entry. Entries
            ' whose aircraft is not found still use up a slot.
            If aptDepCount > 49 Then Exit For

            Dim curSim As simAircraft = SimAircraftByID(sched_entry.acftID)
            If Not curSim Is Nothing Then
                Dim sb As New System.Text.StringBuilder
                ' Line layout: dep|tail|carrier|operator|flight|from|to|dep minutes|arr
                ' minutes|dep HH:MM|arr HH:MM.
                sb.Append("dep").Append("|").Append(curSim.tailNumber.Trim).Append("|").Append(curSim.car.code).Append("|").Append(curSim.oper.code).Append("|")
                sb.Append(sched_entry.fltnum.ToString.Trim).Append("|")
                sb.Append(sched_entry.dep.Trim).Append("|").Append(sched_entry.arr.Trim).Append("|")
                sb.Append(sched_entry.dZulu.ToString("#0000")).Append("|").Append(sched_entry.aZulu.ToString("#0000")).Append("|")
                sb.Append(time_to_readable(sched_entry.dZulu)).Append("|").Append(time_to_readable(sched_entry.aZulu))
                mysw.WriteLine(sb.ToString)
            Else
                ' A schedule entry whose aircraft ID matches no simulated aircraft is skipped with
                ' only an audible beep, and nothing is written for it.
                Beep()
            End If
        Next

        For Each sched_entry In arrList.ToList
            aptArrCount = aptArrCount + 1
            If aptArrCount > 49 Then Exit For

            Dim curSim As simAircraft = SimAircraftByID(sched_entry.acftID)
            If Not curSim Is Nothing Then
                Dim sb As New System.Text.StringBuilder
                ' Same layout as the departure lines, tagged "arr".
                sb.Append("arr").Append("|").Append(curSim.tailNumber.Trim).Append("|").Append(curSim.car.code).Append("|").Append(curSim.oper.code).Append("|")
                sb.Append(sched_entry.fltnum.ToString.Trim).Append("|")
                sb.Append(sched_entry.dep.Trim).Append("|").Append(sched_entry.arr.Trim).Append("|")
                sb.Append(sched_entry.dZulu.ToString("#0000")).Append("|").Append(sched_entry.aZulu.ToString("#0000")).Append("|")
                sb.Append(time_to_readable(sched_entry.dZulu)).Append("|").Append(time_to_readable(sched_entry.aZulu))
                mysw.WriteLine(sb.ToString)
            Else
                Beep()
            End If
        Next

        mysw.Close()
    End Sub

    ''' <summary>
    ''' The second StreamWriter argument means append, so passing doOverwrite False adds to the
    ''' existing shared report. Any failure, such as a locked file, is swallowed and Nothing is
    ''' returned.
    ''' </summary>
    Private Function create_report_writer(ByVal doOverwrite As Boolean) As IO.StreamWriter
        Try
            Const fName As String = "\aircraft_report.txt"
            Dim reportName As String = productPath & fName

            Dim mywrtr As New IO.StreamWriter(reportName, Not doOverwrite)
            ' AutoFlush pushes each line to disk as it is written, so the report is readable even
            ' before close_report_writer runs.
            mywrtr.AutoFlush = True

            Dim tempString As String = ""
            tempString = time_to_readable(zulu)
            mywrtr.WriteLine(tempString)

            Return mywrtr
        Catch ex As Exception
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Appends one line for an aircraft to an open report. A Nothing writer is ignored, and any
    ''' exception, such as an out-of-range curFlight_idx, drops the line silently.
    ''' </summary>
    Private Sub write_aircraft_report(ByRef wrtr As IO.StreamWriter, ByVal sa As simAircraft, ByVal reportType As String)
        Try
            If Not wrtr Is Nothing Then
                Dim sb As New System.Text.StringBuilder

                ' An unrecognised reportType adds no tag, so the line then begins with the current
                ' time.
                Select Case reportType.Trim.ToLower
                    Case "ground"
                        sb.Append("ground").Append("|")
                    Case "enroute"
                        sb.Append("enrte").Append("|")
                    Case "flightplan"
                        sb.Append("fplan").Append("|")
                    Case "helpinfo"
                        sb.Append("helpi").Append("|")
                End Select
                sb.Append(zulu.ToString("#0000")).Append("|")
                sb.Append(sa.tailNumber.Trim).Append("|").Append(sa.equip.code.Trim).Append("|")
                sb.Append(sa.oper.code.Trim).Append("|").Append(sa.fltNum.ToString.Trim).Append("|")
                sb.Append(sa.dep.icao).Append("|").Append(sa.arr.icao).Append("|")
                ' Takeoff and landing times come from the aircraft's current leg, written both as
                ' four-digit minutes and as HH:MM.
                Dim tOut As String = sa.times(sa.curFlight_idx).zulu.takeoff.ToString("#0000")
                Dim tIn As String = sa.times(sa.curFlight_idx).zulu.land.ToString("#0000")
                Dim tOutL As String = time_to_readable(sa.times(sa.curFlight_idx).zulu.takeoff)
                Dim tInL As String = time_to_readable(sa.times(sa.curFlight_idx).zulu.land)
                sb.Append(tOut.Trim).Append("|").Append(tIn.Trim).Append("|")
                sb.Append(tOutL.Trim).Append("|").Append(tInL.Trim)


                wrtr.WriteLine(sb.ToString)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites test_report.txt, writes the current time as its first line, and returns the open
    ''' writer. The caller must close it, for example through close_report_writer.
    ''' </summary>
    Private Function generate_flight_report(ByVal numReport As Integer) As IO.StreamWriter
        Const outString As String = "\test_report.txt"
        Dim reportName As String = productPath & outString
        Dim mySReader As New IO.StreamWriter(reportName, False)

        Dim tempString As String = time_to_readable(zulu)
        mySReader.WriteLine(tempString)

        Return mySReader

    End Function

    ''' <summary>
    ''' wrtr must not be Nothing, because Close is called on it directly.
    ''' </summary>
    Private Sub close_report_writer(ByRef wrtr As IO.StreamWriter)
        wrtr.Close()
    End Sub

    ''' <summary>
    ''' For each aircraft, reports the ground interval between the end of its previous leg and the
    ''' boarding time of its current leg, as HH:MM and as raw minutes. sa.times must not be empty.
    ''' </summary>
    Private Sub generate_ground_report(ByRef wtr As IO.StreamWriter, ByRef theList As List(Of simAircraft))

        For Each sa In theList
            Dim sb As New System.Text.StringBuilder
            sb.Append(sa.tailNumber).Append("|").Append(sa.car.code).Append("|").Append(sa.oper.code).Append("|").Append(sa.fltNum).Append("|")
            sb.Append(sa.equip.code).Append("|")
            sb.Append(sa.dep.icao).Append("|").Append(sa.arr.icao).Append("|")
            Dim depString As String
            Dim depTime As Integer
            Dim arrString As String
            Dim arrTime As Integer
            ' On the first leg there is no earlier leg, so the last leg in times is taken as the
            ' previous one, treating the rotation as cyclic.
            If sa.curFlight_idx = 0 Then
                depString = time_to_readable(sa.times.Last.zulu.complete)
                depTime = sa.times.Last.zulu.complete
                arrString = time_to_readable(sa.times(sa.curFlight_idx).zulu.board)
                arrTime = sa.times(sa.curFlight_idx).zulu.board
            Else
                depString = time_to_readable(sa.times(sa.curFlight_idx - 1).zulu.complete)
                depTime = sa.times(sa.curFlight_idx - 1).zulu.complete
                arrString = time_to_readable(sa.times(sa.curFlight_idx).zulu.board)
                arrTime = sa.times(sa.curFlight_idx).zulu.board
            End If
            sb.Append(depString).Append("|").Append(arrString).Append("|")
            sb.Append(depTime.ToString).Append("|").Append(arrTime.ToString)
            wtr.WriteLine(sb.ToString)
        Next

    End Sub

    ''' <summary>
    ''' Reduces the input below a day by repeated subtraction, then splits it into hours and
    ''' minutes. For example, 130 gives hour Fix(130/60)=2 and minute 130-120=10, so "02:10".
    ''' Because the loop tests with &gt;, a value exactly equal to utMinutesInDay is not reduced.
    ''' </summary>
    Private Function time_to_readable(ByVal inTime As Integer) As String
        Dim myHr As Integer
        Dim myMin As Integer

        Dim tempTime As Integer = inTime

        Do While tempTime > utMinutesInDay
            tempTime -= utMinutesInDay
        Loop

        myHr = CInt(Fix(tempTime / 60))
        myMin = tempTime - (myHr * 60)

        Return myHr.ToString("00") & ":" & myMin.ToString("00")
    End Function

    ''' <summary>
    ''' Counts flights by aircraft with a "daedalus" repaint that touch any listed airport. It
    ''' merges the counts per carrier/operator/equipment, totals them per operator, and writes the
    ''' result.
    ''' </summary>
    Private Sub find_report_generic_repaints()
        Dim repList As New List(Of String)
        repList.Add("EGLL")
        repList.Add("LFPG")
        repList.Add("EHAM")
        repList.Add("EDDF")
        repList.Add("LTBA")
        repList.Add("LEMD")
        repList.Add("LEBL")
        repList.Add("EGKK")
        repList.Add("EDDM")
        repList.Add("LIRF")
        repList.Add("EKCH")
        repList.Add("EBBR")
        repList.Add("LGAV")
        repList.Add("EGPF")
        repList.Add("ZBAA")
        repList.Add("OMDB")
        repList.Add("RJTT")
        repList.Add("VHHH")
        repList.Add("ZSPD")
        repList.Add("WSSS")
        repList.Add("VTBS")
        repList.Add("VIDP")
        repList.Add("KATL")
        repList.Add("KORD")
        repList.Add("KLAX")
        repList.Add("KDFW")
        repList.Add("KJFK")
        repList.Add("KDEN")
        repList.Add("KSFO")
        repList.Add("KCLT")
        repList.Add("KLAS")
        repList.Add("KPHX")
        repList.Add("KMIA")
        repList.Add("KIAH")
        repList.Add("KSEA")
        repList.Add("KMCO")
        repList.Add("KEWR")

        For Each s In aircraft
            ' InStr with CompareMethod.Text matches regardless of case.
            If InStr(s.repaint.Trim.ToLower, "daedalus", CompareMethod.Text) > 0 Then
                Dim aircraftCount As Integer = 0
                For Each f In s.flights
                    ' The ElseIf means a flight with both ends listed is counted once. Codes are
                    ' compared exactly, without trimming.
                    If repList.Contains(f.dep) Then
                        aircraftCount = aircraftCount + 1
                    ElseIf repList.Contains(f.arr) Then
                        aircraftCount = aircraftCount + 1
                    End If
                Next

                If aircraftCount > 0 Then
                    add_generic_repaint(s, aircraftCount)
                End If
            End If
        Next

        ' _genericRepaints is not cleared here, so entries from earlier calls remain and keep
        ' being added to. Sorting by operator groups each operator's rows together for the running
        ' total below.
        sort.ascending.SortRoutines.RepaintInfoByOperator(0, _genericRepaints.Count - 1, _genericRepaints)

        Dim runCode As String = If(_genericRepaints.Count > 0, _genericRepaints.First.oCode, String.Empty)

        Dim runTotal As Integer = 0
        Dim firstCt As Integer = 0

        ' Single pass over the sorted rows. When the operator code changes, the finished group's
        ' total is written into fCount on each of its rows. For example, rows A(3), A(2), B(4)
        ' give runTotal 5 at index 1. At index 2, fCount=5 is set on rows 0 and 1, then a new
        ' group starts at 4.
        For i As Integer = 0 To _genericRepaints.Count - 1
            If _genericRepaints(i).oCode = runCode Then
                runTotal += _genericRepaints(i).aCount
            Else
                For j As Integer = firstCt To i - 1
                    _genericRepaints(j).fCount = runTotal
                Next
                firstCt = i
                runTotal = _genericRepaints(i).aCount
                runCode = _genericRepaints(i).oCode
            End If
        Next
        ' The last group has no following change of code to trigger its write-back, so it is
        ' filled here. With an empty list this loop does nothing.
        For i As Integer = firstCt To _genericRepaints.Count - 1
            _genericRepaints(i).fCount = runTotal
        Next

        write_generic_repaints()
    End Sub

    ''' <summary>
    ''' Adds initCount to the existing entry with the same carrier, operator and equipment codes, or
    ''' appends a new entry. The fields are updated through the loop variable, so the existing entry
    ''' changes in place.
    ''' </summary>
    Private Sub add_generic_repaint(ByVal sa As simAircraft, ByVal initCount As Integer)
        Dim cont_loop As Boolean = False
        For Each g In _genericRepaints
            If g.cCode = sa.car.code AndAlso g.oCode = sa.oper.code AndAlso g.eCode = sa.equip.code Then
                g.aCount = g.aCount + initCount
                cont_loop = True
                Exit For
            End If
        Next
        If cont_loop = False Then
            _genericRepaints.Add(New generic_repaint With {.cCode = sa.car.code, .oCode = sa.oper.code, .eCode = sa.equip.code, .aCount = initCount})
        End If
    End Sub

    ''' <summary>
    ''' Overwrites generic_repaints.txt with one line per entry: the three codes, their looked-up
    ''' names, the per-row aircraft count, and the per-operator total.
    ''' </summary>
    Private Sub write_generic_repaints()
        Dim fName As String = productPath & "\generic_repaints.txt"
        Dim mysw As New IO.StreamWriter(fName, False)
        For Each g In _genericRepaints
            Dim sb As New System.Text.StringBuilder
            Dim cName As String = search.SearchRoutines.AirlineByCode(info.airlines, g.cCode.Trim).name
            Dim oName As String = search.SearchRoutines.AirlineByCode(info.airlines, g.oCode.Trim).name
            Dim eName As String = search.SearchRoutines.AircraftByCode(info.aircraft, g.eCode.Trim).name
            sb.Append(g.cCode.Trim).Append("|").Append(g.oCode.Trim).Append("|").Append(g.eCode.Trim).Append("|")
            sb.Append(cName.Trim).Append("|").Append(oName.Trim).Append("|").Append(eName.Trim).Append("|")
            sb.Append(g.aCount.ToString).Append("|").Append(g.fCount.ToString)
            mysw.WriteLine(sb.ToString)
        Next
        mysw.Close()
    End Sub

    ''' <summary>
    ''' Inclusive range test. When highVal is not above lowVal, the range wraps through the end of
    ''' the week. For example, low 9000 and high 100 accept 50 through the second branch.
    ''' </summary>
    Private Function isTimeBetween(lowVal As Integer, highVal As Integer, curTime As Integer) As Boolean
        If highVal > lowVal Then
            If curTime >= lowVal AndAlso curTime <= highVal Then Return True
        Else
            If (curTime >= lowVal AndAlso curTime <= utMinutesInWeek) Or (curTime >= 0 AndAlso curTime <= highVal) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Like isTimeBetween but exclusive of lowVal, with wrapping at 60. For example, low 55 and
    ''' high 5 accept 58 and 3, but reject 55.
    ''' </summary>
    Private Function updateInRange(lowVal As Integer, highVal As Integer, testVal As Integer) As Boolean
        If highVal > lowVal Then
            If testVal > lowVal AndAlso testVal <= highVal Then Return True
        Else
            If (testVal > lowVal AndAlso testVal <= 60) Or (testVal >= 0 AndAlso testVal <= highVal) Then
                Return True
            End If
        End If
        Return False
    End Function
#End Region

#Region "Limiting Methods"
    ''' <summary>
    ''' An empty setting yields Nothing, which limit_query_with_lists reads as "no filter" for that
    ''' category.
    ''' </summary>
    Private Sub generate_limits()
        limits.eqpList = create_limit_list(settings.onlyEquipment)
        limits.airList = create_limit_list(settings.onlyAirline)
        limits.aptList = create_limit_list(settings.onlyAirport)
        limits.not_eqpList = create_limit_list(settings.notEquipment)
        limits.not_airList = create_limit_list(settings.notAirline)
        limits.not_aptList = create_limit_list(settings.notAirport)
    End Sub

    Private Function create_limit_list(ByVal inString As String) As List(Of String)
        If inString = String.Empty Then Return Nothing
        ' Entries are not trimmed, so a space after a comma becomes part of the code and will not
        ' match the exact Contains checks.
        Dim tempList As List(Of String) = inString.Split(CChar(",")).ToList
        Return tempList
    End Function

    ''' <summary>
    ''' With limits on, All keeps only aircraft matching each non-Nothing include list, and Except
    ''' drops any aircraft matching an exclude list. An airline matches on carrier or operator, an
    ''' airport on departure or arrival.
    ''' </summary>
    Private Function limit_query_with_lists(ByRef theQueryResult As List(Of simAircraft)) As List(Of simAircraft)
        If settings.limitInSim = True Then
            Select Case settings.limitType
                Case simLimitType.All
                    ' Turning off domestic keeps only carriers not marked domestic, and turning
                    ' off international keeps only domestic ones. Turning off both leaves the list
                    ' empty.
                    If settings.showDomestic = False Then theQueryResult = (From t In theQueryResult Where t.car.isDomestic = settings.showDomestic).ToList
                    If settings.showInternational = False Then theQueryResult = (From t In theQueryResult Where t.car.isDomestic = Not settings.showInternational).ToList
                    If limits.eqpList IsNot Nothing Then theQueryResult = (From t In theQueryResult Where limits.eqpList.Contains(t.equip.code) = True).ToList
                    If limits.airList IsNot Nothing Then theQueryResult = (From t In theQueryResult Where limits.airList.Contains(t.car.code) OrElse limits.airList.Contains(t.oper.code)).ToList
                    If limits.aptList IsNot Nothing Then theQueryResult = (From t In theQueryResult Where limits.aptList.Contains(t.dep.icao) OrElse limits.aptList.Contains(t.arr.icao)).ToList
                Case simLimitType.Except
                    If settings.showDomestic = False Then theQueryResult = (From t In theQueryResult Where t.car.isDomestic = settings.showDomestic).ToList
                    If settings.showInternational = False Then theQueryResult = (From t In theQueryResult Where t.car.isDomestic = Not settings.showInternational).ToList
                    If limits.not_eqpList IsNot Nothing Then theQueryResult = (From t In theQueryResult Where limits.not_eqpList.Contains(t.equip.code) = False).ToList
                    If limits.not_airList IsNot Nothing Then theQueryResult = (From t In theQueryResult Where limits.not_airList.Contains(t.car.code) = False AndAlso limits.not_airList.Contains(t.oper.code) = False).ToList
                    If limits.not_aptList IsNot Nothing Then theQueryResult = (From t In theQueryResult Where limits.not_aptList.Contains(t.dep.icao) = False AndAlso limits.not_aptList.Contains(t.arr.icao) = False).ToList
            End Select
        End If
        ' Runs whether or not limits apply and changes the list in place, so aircraft without a
        ' location are dropped even from the caller's original list when no filter replaced it.
        theQueryResult.RemoveAll(Function(t) t.location Is Nothing)
        Return theQueryResult
    End Function

    ''' <summary>
    ''' Same rules as the aircraft overload, applied to the schedule's own code fields. Entries
    ''' without a location are not removed here.
    ''' </summary>
    Private Function limit_query_with_lists(ByRef theQueryResult As List(Of flight_schedule)) As List(Of flight_schedule)
        If settings.limitInSim = True Then
            Select Case settings.limitType
                Case simLimitType.All
                    If settings.showDomestic = False Then theQueryResult = (From t In theQueryResult Where t.carIsDomestic = settings.showDomestic).ToList
                    If settings.showInternational = False Then theQueryResult = (From t In theQueryResult Where t.carIsDomestic = Not settings.showInternational).ToList
                    If limits.eqpList IsNot Nothing Then theQueryResult = (From t In theQueryResult Where limits.eqpList.Contains(t.eCode) = True).ToList
                    If limits.airList IsNot Nothing Then theQueryResult = (From t In theQueryResult Where limits.airList.Contains(t.cCode) = True OrElse limits.airList.Contains(t.oCode)).ToList
                    If limits.aptList IsNot Nothing Then theQueryResult = (From t In theQueryResult Where limits.aptList.Contains(t.dep) = True OrElse limits.aptList.Contains(t.arr) = True).ToList
                Case simLimitType.Except
                    If settings.showDomestic = False Then theQueryResult = (From t In theQueryResult Where t.carIsDomestic = settings.showDomestic).ToList
                    If settings.showInternational = False Then theQueryResult = (From t In theQueryResult Where t.carIsDomestic = Not settings.showInternational).ToList
                    If limits.not_eqpList IsNot Nothing Then theQueryResult = (From t In theQueryResult Where limits.not_eqpList.Contains(t.eCode) = False).ToList
                    If limits.not_airList IsNot Nothing Then theQueryResult = (From t In theQueryResult Where limits.not_airList.Contains(t.cCode) = False AndAlso limits.not_airList.Contains(t.oCode) = False).ToList
                    If limits.not_aptList IsNot Nothing Then theQueryResult = (From t In theQueryResult Where limits.not_aptList.Contains(t.dep) = False AndAlso limits.not_aptList.Contains(t.arr) = False).ToList
            End Select
        End If
        Return theQueryResult
    End Function
#End Region

#Region "Miscellaneous Methods"
    ''' <summary>
    ''' Recomputes each airport's distance from userLocation, so it should run again whenever the
    ''' user's position changes.
    ''' </summary>
    Private Sub update_distance_to_airports()
        For Each a In info.airports
            a.dist = AviationMath.AviationMath.DistanceBetweenPoints(userLocation, a.loc)
        Next
    End Sub

    ''' <summary>
    ''' True when at least one scheduled flight departs from or arrives at the airport. The ICAO
    ''' codes are compared exactly, without trimming or case folding.
    ''' </summary>
    Private Function airport_has_commercial(ByVal aptInfo As airport_information) As Boolean
        Dim rList As List(Of flight_schedule) = (From s In sched.flight Where s.dep = aptInfo.icao OrElse s.arr = aptInfo.icao).ToList
        If rList.Count > 0 Then Return True Else Return False
    End Function
#End Region

End Class
