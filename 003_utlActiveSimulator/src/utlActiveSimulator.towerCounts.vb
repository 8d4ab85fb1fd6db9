' Builds traffic statistics from the loaded schedule in sched.flight and writes them out as
' pipe-delimited text. One path counts, for each airport, its departures, its arrivals and its
' carrier/operator/equipment combinations. It ranks the airports by total traffic, names each
' combination from info.airlines and info.aircraft, and then folds the combinations of the 300
' top-ranked airports into rank-band counters. A second path counts operations per departure
' airport and ranks those airports. It keeps only flights between the top maxCount airports and
' derives fleet and equipment totals, which the write routines store under productPath. The
' quicksort helpers reorder lists in place: airports largest count first, combinations by airline
' name ascending.
Imports utlActiveSimulator.search.SearchRoutines
Imports DataContainers.fltinfo
Imports System.Text
Imports NodaTime
Imports AviationMath
Imports System.Math
Imports System.IO

Partial Public Class utlActiveSimulator
    Inherits PropertyChange

#Region "Program Working Routines"

    ''' <summary>
    ''' Returns one airport_counts per distinct airport code seen, matched trimmed and
    ''' case-insensitive, sorted busiest first, with each airport's combinations named and ordered
    ''' by airline name.
    ''' </summary>
    Private Function create_airport_counts() As List(Of airport_counts)
        Dim apt_list As New List(Of airport_counts)

        'First, find all of the airports in the flight list
        For Each cFlt In sched.flight
            ' Flights lacking a carrier or operator code are left out of every count, and so are
            ' their airports.
            If cFlt.cCode <> String.Empty AndAlso cFlt.oCode <> String.Empty Then
                add_flight_information(apt_list, cFlt)
            End If
        Next

        'Set total counts
        For Each apt In apt_list
            ' totalCount is what SortCountsByTotal ranks on, so it must be filled before the sort.
            apt.totalCount = apt.depCount + apt.arrCount
        Next

        'order the list of airports by total count
        SortCountsByTotal(0, apt_list.Count - 1, apt_list)

        For Each apt In apt_list
            For Each equp In apt.equip
                ' The airline list is read into a local, passed to the lookup and stored back to
                ' info.airlines; the operator lookup and info.aircraft below follow the same round
                ' trip.
                Dim acInfo = info.airlines
                Dim aLn = AirlineByCode(acInfo, equp.cCode)
                info.airlines = acInfo
                Dim oLn = info.airlines
                Dim aLn2 = AirlineByCode(oLn, equp.oCode)
                info.airlines = oLn

                Dim acft = info.aircraft
                Dim eq = AircraftByCode(acft, equp.eCode)
                info.aircraft = acft

                ' Names are set only when the carrier, the operator and the aircraft type all
                ' resolve; otherwise the combination keeps whatever airlineName and equipmentName
                ' it already had.
                If aLn IsNot Nothing AndAlso aLn2 IsNot Nothing AndAlso eq IsNot Nothing Then
                    ' Equal carrier and operator codes give just the carrier name; differing codes
                    ' give "<carrier name> operated by <operator name>".
                    If equp.cCode = equp.oCode Then
                        equp.airlineName = aLn.name.Trim
                    Else
                        equp.airlineName = aLn.name.Trim & " operated by " & aLn2.name.Trim
                    End If
                    equp.equipmentName = eq.name.Trim
                End If
            Next
            ' Sorted per airport only after naming, since the sort compares airlineName.
            SortAirlinesByName(0, apt.equip.Count - 1, apt.equip)
        Next

        Return apt_list
    End Function

    ''' <summary>
    ''' Counts one flight at both of its airports: the departure airport's depCount and the arrival
    ''' airport's arrCount each rise by one, and the flight's carrier/operator/equipment triple is
    ''' counted at both. Codes compare trimmed and case-insensitive; airports and triples not yet
    ''' listed are appended.
    ''' </summary>
    Private Sub add_flight_information(ByRef apt As List(Of airport_counts), fs As flight_schedule)

        Dim found_dep_apt As Boolean = False
        Dim found_arr_apt As Boolean = False

        ' An empty list has nothing to search, so the departure and arrival entries are added
        ' directly.
        If apt.Count = 0 Then
            Dim tDep As airport_counts = New airport_counts With {.icao = fs.dep, .depCount = 1, .arrCount = 0}
            tDep.equip.Add(New equipment_combination With {.cCode = fs.cCode,
                           .oCode = fs.oCode,
                           .eCode = fs.eCode})
            apt.Add(tDep)
            Dim tArr As airport_counts = New airport_counts With {.icao = fs.arr, .depCount = 0, .arrCount = 1}
            tArr.equip.Add(New equipment_combination With {.cCode = fs.cCode,
                           .oCode = fs.oCode,
                           .eCode = fs.eCode})
            apt.Add(tArr)
        Else
            'first check departing aircraft
            For Each lst In apt
                ' Only the first matching airport entry is updated; the Exit For below stops the
                ' scan.
                If lst.icao.Trim.ToLower = fs.dep.Trim.ToLower Then

                    found_dep_apt = True
                    lst.depCount += 1

                    Dim found_it As Boolean = False
                    'find this equipment combination
                    For Each eq In lst.equip
                        If eq.cCode.Trim.ToLower = fs.cCode.Trim.ToLower AndAlso
                            eq.oCode.Trim.ToLower = fs.oCode.Trim.ToLower AndAlso
                            eq.eCode.Trim.ToLower = fs.eCode.Trim.ToLower Then
                            ' An existing triple only has its operationsCount raised; a new triple
                            ' below is added without setting operationsCount.
                            eq.operationsCount += 1
                            found_it = True
                            Exit For
                        End If
                    Next

                    'If the combo isn't in the counts,
                    'add it.
                    If Not found_it Then
                        lst.equip.Add(New equipment_combination With {.cCode = fs.cCode,
                                                                      .oCode = fs.oCode,
                                                                      .eCode = fs.eCode})
                    End If

                    Exit For
                End If
            Next

            ' The departure airport is appended before the arrival search runs, so a flight whose
            ' arrival code equals its departure code finds that new entry and adds an arrival to
            ' it.
            If Not found_dep_apt Then
                'increment the counters and add this information
                Dim tmp As airport_counts = New airport_counts With {.icao = fs.dep, .depCount = 1, .arrCount = 0}

                tmp.equip.Add(New equipment_combination With {.cCode = fs.cCode,
                              .oCode = fs.oCode,
                              .eCode = fs.eCode})
                apt.Add(tmp)
            End If

            'Then check the arriving aircraft
            For Each lst In apt
                ' Mirrors the departure pass, keyed on fs.arr and arrCount.
                If lst.icao.Trim.ToLower = fs.arr.Trim.ToLower Then

                    found_arr_apt = True
                    lst.arrCount += 1

                    Dim found_it As Boolean = False
                    'find this equipment combination
                    For Each eq In lst.equip
                        If eq.cCode.Trim.ToLower = fs.cCode.Trim.ToLower AndAlso
                            eq.oCode.Trim.ToLower = fs.oCode.Trim.ToLower AndAlso
                            eq.eCode.Trim.ToLower = fs.eCode.Trim.ToLower Then
                            eq.operationsCount += 1
                            found_it = True
                            Exit For
                        End If
                    Next

                    'If the combo isn't in the counts,
                    'add it.
                    If Not found_it Then
                        lst.equip.Add(New equipment_combination With {.cCode = fs.cCode,
                                                                      .oCode = fs.oCode,
                                                                      .eCode = fs.eCode})
                    End If

                    Exit For
                End If
            Next

            ' An arrival airport not yet listed gets a new entry that starts at one arrival and
            ' holds the flight's triple.
            If Not found_arr_apt Then
                'increment the counters and add this information
                Dim tmp As airport_counts = New airport_counts With {.icao = fs.arr, .depCount = 0, .arrCount = 1}

                tmp.equip.Add(New equipment_combination With {.cCode = fs.cCode,
                              .oCode = fs.oCode,
                              .eCode = fs.eCode})
                apt.Add(tmp)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Expects apt sorted busiest first, as create_airport_counts returns it, because a list
    ''' position becomes the rank band; only the first 300 airports contribute, or fewer if the list
    ''' is shorter.
    ''' </summary>
    Private Function create_equipment_counts(ByRef apt As List(Of airport_counts)) As List(Of equipment_combination)
        Dim acft As List(Of equipment_combination) = New List(Of equipment_combination)

        ' Math.Min caps the upper index at 299; an empty list gives an upper bound of -1, and the
        ' loop does not run.
        For i = 0 To Math.Min(299, apt.Count - 1)
            For Each ac In apt(i).equip
                Dim level As Integer = 0
                ' Bands by zero-based rank are 0-99 level 1, 100-149 level 2, 150-199 level 3,
                ' 200-249 level 4 and 250-299 level 5. For example, a combination that serves the
                ' 5th and 120th busiest airports is passed once with level 1 and once with level
                ' 2.
                Select Case i
                    Case 0 To 99
                        level = 1
                    Case 100 To 149
                        level = 2
                    Case 150 To 199
                        level = 3
                    Case 200 To 249
                        level = 4
                    Case Else
                        level = 5
                End Select
                add_equipment_list_item(acft, ac, level)
            Next
        Next

        ' The merged list is ordered by the airlineName that create_airport_counts set.
        SortAirlinesByName(0, acft.Count - 1, acft)

        Return acft
    End Function

    ''' <summary>
    ''' Merges one airport's combination into the running list and raises the counter for its level
    ''' by one, from lvl100 for level 1 through lvl300 for level 5. A match means the same carrier,
    ''' operator and equipment codes, trimmed and case-insensitive. Without a match, e itself is
    ''' appended with its counter raised, so later matches raise counters on that same instance.
    ''' </summary>
    Private Sub add_equipment_list_item(ByRef equip As List(Of equipment_combination), e As equipment_combination, level As Integer)

        Dim found_eq As Boolean = False

        ' With an empty list nothing can match, so e is counted and added at once.
        If equip.Count = 0 Then

            ' A level outside 1 to 5 raises no counter; create_equipment_counts passes only 1 to
            ' 5.
            Select Case level
                Case 1
                    e.lvl100 += 1
                Case 2
                    e.lvl150 += 1
                Case 3
                    e.lvl200 += 1
                Case 4
                    e.lvl250 += 1
                Case 5
                    e.lvl300 += 1
            End Select
            equip.Add(e)
        Else
            For Each eq In equip
                If eq.cCode.Trim.ToLower = e.cCode.Trim.ToLower AndAlso
                    eq.oCode.Trim.ToLower = e.oCode.Trim.ToLower AndAlso
                    eq.eCode.Trim.ToLower = e.eCode.Trim.ToLower Then
                    Select Case level
                        Case 1
                            eq.lvl100 += 1
                        Case 2
                            eq.lvl150 += 1
                        Case 3
                            eq.lvl200 += 1
                        Case 4
                            eq.lvl250 += 1
                        Case 5
                            eq.lvl300 += 1
                    End Select
                    found_eq = True
                    Exit For
                End If
            Next

            If Not found_eq Then
                Select Case level
                    Case 1
                        e.lvl100 += 1
                    Case 2
                        e.lvl150 += 1
                    Case 3
                        e.lvl200 += 1
                    Case 4
                        e.lvl250 += 1
                    Case 5
                        e.lvl300 += 1
                End Select
                equip.Add(e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one entry per distinct departure code that resolves in info.airports; operations is
    ''' that code's departures plus arrivals in the schedule, and the list is sorted busiest first.
    ''' </summary>
    Private Function create_twr_airport_information() As List(Of twr_airport_information)
        Dim apt As List(Of twr_airport_information) = New List(Of twr_airport_information)

        ' Only departure codes are collected, so an airport that appears only as an arrival gets
        ' no entry. Codes here compare exactly, without the trimming and case folding used in
        ' add_flight_information.
        Dim apl = (From q In sched.flight Select q.dep).Distinct.ToList

        For Each onelist In apl
            Dim oneItem = AirportByICAO(info.airports, onelist)
            If oneItem IsNot Nothing Then
                Dim newApt As New twr_airport_information
                With newApt
                    .icao = oneItem.icao
                    .iata = oneItem.iata
                    .name = oneItem.name
                    .loc_name = oneItem.location_name
                    .operations = 0
                End With

                ' Each airport scans the whole schedule twice, so the cost grows with airports
                ' times flights.
                Dim depCount As Integer = (From q In sched.flight Where q.dep = onelist).Count
                Dim arrCount As Integer = (From q In sched.flight Where q.arr = onelist).Count

                ' For example, 40 departures and 38 arrivals give operations 78.
                newApt.operations = depCount + arrCount

                apt.Add(newApt)
            End If
        Next

        SortTwrAirportsByOperations(0, apt.Count - 1, apt)

        Return apt
    End Function

    ''' <summary>
    ''' Needs apt sorted busiest first and maxCount no larger than apt.Count, since indices 0
    ''' through maxCount-1 are read directly.
    ''' </summary>
    Private Function create_twr_fleet_information(ByRef apt As List(Of twr_airport_information), maxCount As Integer) As List(Of twr_fleet_information)
        Dim fleet As List(Of twr_fleet_information) = New List(Of twr_fleet_information)

        Dim tAirports As List(Of String) = New List(Of String)

        For i = 0 To maxCount - 1
            tAirports.Add(apt(i).icao)
        Next

        ' The two passes keep only flights whose departure and arrival are both among the selected
        ' airports.
        Dim tFlts = (From q In sched.flight Where tAirports.Contains(q.dep)).ToList
        tFlts = (From q In tFlts Where tAirports.Contains(q.arr)).ToList

        ' The Key fields of the anonymous type make Distinct compare carrier and operator code
        ' values, which gives one entry per pair.
        Dim tItems = (From q In tFlts Select New With {Key q.cCode, Key q.oCode}).Distinct.ToList

        For Each onelist In tItems
            Dim newItem = New twr_fleet_information
            newItem.cCode = onelist.cCode
            newItem.oCode = onelist.oCode

            Dim acInfo = info.airlines
            Dim aLn = AirlineByCode(acInfo, newItem.cCode)
            info.airlines = acInfo
            Dim oLn = info.airlines
            Dim aLn2 = AirlineByCode(oLn, newItem.oCode)
            info.airlines = oLn

            ' Pairs whose carrier or operator code does not resolve are dropped from the result.
            If aLn IsNot Nothing AndAlso aLn2 IsNot Nothing Then
                ' IIf builds both strings before choosing one: equal codes give the carrier name
                ' alone, and differing codes give "<carrier> operated by <operator>".
                Dim eName As String = IIf(onelist.cCode = onelist.oCode, aLn.name.Trim, aLn.name.Trim & " operated by " & aLn2.name.Trim)

                newItem.cName = aLn.name.Trim
                newItem.oName = aLn2.name.Trim
                newItem.name = eName

                ' Operations are counted only over flights between the selected airports, not over
                ' the whole schedule; the fleet list is returned in Distinct's order, unsorted.
                newItem.operations = (From q In tFlts Where q.cCode = onelist.cCode AndAlso q.oCode = onelist.oCode).Count
                fleet.Add(newItem)
            End If
        Next


        Return fleet
    End Function

    ''' <summary>
    ''' Uses the same airport selection and flight filter as create_twr_fleet_information but groups
    ''' by equipment code; types that do not resolve in info.aircraft are skipped, and the result is
    ''' not sorted.
    ''' </summary>
    Private Function create_twr_equipment_information(ByRef apt As List(Of twr_airport_information), maxCount As Integer) As List(Of twr_equipment_information)
        Dim equip As List(Of twr_equipment_information) = New List(Of twr_equipment_information)

        Dim tAirports As List(Of String) = New List(Of String)

        For i = 0 To maxCount - 1
            tAirports.Add(apt(i).icao)
        Next

        Dim tFlts = (From q In sched.flight Where tAirports.Contains(q.dep)).ToList
        tFlts = (From q In tFlts Where tAirports.Contains(q.arr)).ToList


        Dim tItems = (From q In tFlts Select q.eCode).Distinct.ToList
        For Each onelist In tItems
            Dim newItem As New twr_equipment_information
            With newItem
                .code = onelist

                Dim acItem = AircraftByCode(info.aircraft, onelist)
                If acItem IsNot Nothing Then
                    .name = acItem.name.Trim
                    ' The count comes only from flights between the selected airports.
                    .operations = (From q In tFlts Where q.eCode = onelist).Count
                    equip.Add(newItem)
                End If
            End With
        Next

        Return equip
    End Function

    ''' <summary>
    ''' Writes the first maxCount airports as lines of the form
    ''' "rank|icao|iata|name|location|operations", with a 1-based rank; maxCount must not exceed
    ''' apt.Count.
    ''' </summary>
    Private Sub write_twr_airport_information(ByRef apt As List(Of twr_airport_information), maxCount As Integer)
        Dim fName As String = productPath & "\twr_Airport.txt"
        ' Any existing file is removed first, and the writer also opens with append False, so the
        ' file holds only this run's lines.
        If File.Exists(fName) Then File.Delete(fName)
        Dim tWriter As New StreamWriter(fName, False)

        For i = 0 To maxCount - 1
            Dim oneApt = apt(i)
            Dim tLine As New StringBuilder
            ' For example, index 0 is written with rank 1.
            Dim tNo As Integer = i + 1
            With tLine
                .Append(tNo.ToString).Append("|")
                .Append(oneApt.icao.Trim).Append("|").Append(oneApt.iata.Trim).Append("|").Append(oneApt.name.Trim).Append("|")
                .Append(oneApt.loc_name.Trim).Append("|").Append(oneApt.operations.ToString)
                tWriter.WriteLine(.ToString)
            End With
        Next
        ' Closing flushes the buffered lines to disk; the file may be incomplete until this runs.
        tWriter.Close()
        tWriter.Dispose()
    End Sub
    ''' <summary>
    ''' Writes one "carrier|operator|name|operations" line per fleet entry, in list order.
    ''' </summary>
    Private Sub write_twr_fleet_information(ByRef fleet As List(Of twr_fleet_information))
        Dim fName As String = productPath & "\twr_Fleet.txt"
        If File.Exists(fName) Then File.Delete(fName)
        Dim tWriter As New StreamWriter(fName, False)

        For Each fItem In fleet
            Dim tLine As New StringBuilder
            With tLine
                .Append(fItem.cCode.Trim).Append("|").Append(fItem.oCode.Trim).Append("|")
                .Append(fItem.name.Trim).Append("|").Append(fItem.operations.ToString)
                tWriter.WriteLine(.ToString)
            End With
        Next
        tWriter.Close()
        tWriter.Dispose()
    End Sub
    ''' <summary>
    ''' Writes one "code|name|operations" line per equipment type, in list order.
    ''' </summary>
    Private Sub write_twr_equipment_information(ByRef equip As List(Of twr_equipment_information))
        Dim fName As String = productPath & "\twr_Equipment.txt"
        If File.Exists(fName) Then File.Delete(fName)
        Dim tWriter As New StreamWriter(fName, False)

        For Each eq In equip
            Dim tLine As New StringBuilder
            With tLine
                .Append(eq.code.Trim).Append("|").Append(eq.name.Trim).Append("|").Append(eq.operations.ToString)
                tWriter.WriteLine(.ToString)
            End With
        Next
        tWriter.Close()
        tWriter.Dispose()
    End Sub

    'SORT ROUTINES--------------------
    Private Sub SortTwrAirportsByOperations(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As List(Of twr_airport_information))

        ' Sorts the inclusive range inLow..inHi in place by quicksort, largest operations first.
        ' Callers pass 0 and Count-1, and the guard returns on an empty list, where inHi would be
        ' -1.
        If sortData.Count <= 0 Then Exit Sub

        Dim loLo As Integer = inLow
        Dim hiHi As Integer = inHi
        Dim ttmp As twr_airport_information

        ' The pivot is the middle entry, captured before any swap, so comparisons keep its value
        ' even as swaps move entries around.
        Dim tMid As twr_airport_information = sortData((inLow + inHi) \ 2)

        ' For example, operations 5, 9, 7 take pivot 9 and swap to 9, 5, 7. The right part then
        ' takes pivot 5 and swaps to 9, 7, 5.
        Do While (loLo <= hiHi)

            ' Skips left-side entries that are above the pivot; loLo < inHi keeps the scan inside
            ' the range.
            Do While (tMid.operations < sortData(loLo).operations And loLo < inHi)
                loLo += 1
            Loop

            Do While (sortData(hiHi).operations < tMid.operations And hiHi > inLow)
                hiHi -= 1
            Loop


            ' Entries equal to the pivot are swapped too, so both indices always move and the
            ' outer loop ends.
            If (loLo <= hiHi) Then
                ttmp = sortData(loLo)
                sortData(loLo) = sortData(hiHi)
                sortData(hiHi) = ttmp
                loLo += 1
                hiHi -= 1
            End If
        Loop

        ' Recursion continues on each side that still spans more than one entry.
        If (inLow < hiHi) Then SortTwrAirportsByOperations(inLow, hiHi, sortData)
        If (loLo < inHi) Then SortTwrAirportsByOperations(loLo, inHi, sortData)

    End Sub

    Private Sub SortCountsByTotal(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As List(Of airport_counts))

        ' Uses the same scheme as SortTwrAirportsByOperations, keyed on totalCount, largest first.
        If sortData.Count <= 0 Then Exit Sub

        Dim loLo As Integer = inLow
        Dim hiHi As Integer = inHi
        Dim ttmp As airport_counts

        Dim tMid As airport_counts = sortData((inLow + inHi) \ 2)

        Do While (loLo <= hiHi)

            Do While (tMid.totalCount < sortData(loLo).totalCount And loLo < inHi)
                loLo += 1
            Loop

            Do While (sortData(hiHi).totalCount < tMid.totalCount And hiHi > inLow)
                hiHi -= 1
            Loop


            If (loLo <= hiHi) Then
                ttmp = sortData(loLo)
                sortData(loLo) = sortData(hiHi)
                sortData(hiHi) = ttmp
                loLo += 1
                hiHi -= 1
            End If
        Loop

        If (inLow < hiHi) Then SortCountsByTotal(inLow, hiHi, sortData)
        If (loLo < inHi) Then SortCountsByTotal(loLo, inHi, sortData)

    End Sub

    Private Sub SortAirlinesByName(ByVal inLow As Integer, ByVal inHi As Integer, ByRef acft As List(Of equipment_combination))

        ' Sorts ascending by airlineName with the same partitioning scheme; StrComp returns 1 when
        ' its first argument sorts after its second.
        If acft.Count <= 0 Then Exit Sub

        Dim ltMid As New equipment_combination
        Dim loLo As Long = inLow
        Dim hiHi As Long = inHi
        Dim ttmp As New equipment_combination


        ltMid = acft((inLow + inHi) \ 2)

        Do While (loLo <= hiHi)

            ' Moves past entries whose names sort before the pivot's name.
            Do While (StrComp(ltMid.airlineName, acft(loLo).airlineName) = 1 And loLo < inHi)
                loLo = loLo + 1
            Loop

            Do While (StrComp(acft(hiHi).airlineName, ltMid.airlineName) = 1 And hiHi > inLow)
                hiHi = hiHi - 1
            Loop


            If (loLo <= hiHi) Then
                ttmp = acft(loLo)
                acft(loLo) = acft(hiHi)
                acft(hiHi) = ttmp
                loLo = loLo + 1
                hiHi = hiHi - 1
            End If
        Loop

        If (inLow < hiHi) Then SortAirlinesByName(inLow, hiHi, acft)
        If (loLo < inHi) Then SortAirlinesByName(loLo, inHi, acft)

    End Sub

#End Region

End Class
