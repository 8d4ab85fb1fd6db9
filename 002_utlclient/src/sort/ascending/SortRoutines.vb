' Recursive in-place quicksorts order flight and airline records ascending, each by one key:
' airline names, local departure, aircraft code, scheduled time, operator plus flight number, and
' display city. Each routine takes an inclusive index range, reads the middle record as pivot,
' moves two cursors inward swapping out-of-place pairs, and then recurses on both sides. To sort a
' whole collection pass 0 and Count - 1; an empty collection returns at once.
Namespace sort.ascending
Module SortRoutines

    ''' <summary>
    ''' The key is cName joined to oName, so "AB" with "C" and "A" with "BC" both give "ABC" and
    ''' count as equal.
    ''' </summary>
    Sub AirlineSelectionName(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As List(Of DataContainers.fltinfo.stats_airline))
        If sortData.Count <= 0 Then Exit Sub
        Dim sort_low As Integer = inLow
        Dim sort_hi As Integer = inHi
        ' The pivot record is read once before partitioning, so its key stays the same even after
        ' swaps move that record.
        Dim sort_compare As DataContainers.fltinfo.stats_airline = sortData((inLow + inHi) \ 2)
        Dim curIndex As String, lowIndex As String, highIndex As String
        ' For keys B, C, A over 0..2 the pivot is C: the low cursor stops on C, the high cursor
        ' stays on A, the swap gives B, A, C, and recursing on 0..1 yields A, B, C.
        Do While sort_low <= sort_hi
            curIndex = sort_compare.cName & sort_compare.oName
            lowIndex = sortData(sort_low).cName & sortData(sort_low).oName
            highIndex = sortData(sort_hi).cName & sortData(sort_hi).oName

            ' StrComp returns 1 when the pivot sorts after the record, so the low cursor passes
            ' smaller keys; sort_low < inHi stops it at the range end.
            Do While StrComp(curIndex, lowIndex) = 1 And sort_low < inHi
                sort_low += 1
                lowIndex = sortData(sort_low).cName & sortData(sort_low).oName
            Loop

            ' The high cursor passes keys larger than the pivot; its guard is sort_hi > 0, not
            ' inLow, so only index 0 bounds it.
            Do While StrComp(highIndex, curIndex) = 1 And sort_hi > 0
                sort_hi -= 1
                highIndex = sortData(sort_hi).cName & sortData(sort_hi).oName
            Loop
            ' Keys equal to the pivot are swapped as well, and both cursors still advance, so runs
            ' of equal keys do not stall the loop.
            If sort_low <= sort_hi Then
                Dim value_string As DataContainers.fltinfo.stats_airline = sortData(sort_low)
                sortData(sort_low) = sortData(sort_hi)
                sortData(sort_hi) = value_string
                sort_low += 1
                sort_hi -= 1
            End If
        Loop
        ' Once the cursors cross, inLow..sort_hi holds keys no greater than the pivot and
        ' sort_low..inHi keys no smaller, and each side is sorted by its own call.
        If inLow < sort_hi Then
            AirlineSelectionName(inLow, sort_hi, sortData)
        End If
        If sort_low < inHi Then
            AirlineSelectionName(sort_low, inHi, sortData)
        End If
    End Sub

    ''' <summary>
    ''' Compares dLocal directly with &gt;, so no string key is built, and here the high cursor is
    ''' bounded by inLow.
    ''' </summary>
    Sub FlightByLocal(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As List(Of DataContainers.fltinfo.flight_schedule))
        If sortData.Count <= 0 Then Exit Sub
        Dim sort_low As Integer = inLow
        Dim sort_hi As Integer = inHi
        Dim sort_compare As DataContainers.fltinfo.flight_schedule = sortData((inLow + inHi) \ 2)
        Do While sort_low <= sort_hi
            Do While (sort_compare.dLocal > sortData(sort_low).dLocal And sort_low < inHi)
                sort_low += 1
            Loop

            Do While (sortData(sort_hi).dLocal > sort_compare.dLocal And sort_hi > inLow)
                sort_hi -= 1
            Loop
            If sort_low <= sort_hi Then
                Dim value_string As DataContainers.fltinfo.flight_schedule = sortData(sort_low)
                sortData(sort_low) = sortData(sort_hi)
                sortData(sort_hi) = value_string
                sort_low += 1
                sort_hi -= 1
            End If
        Loop
        If inLow < sort_hi Then
            FlightByLocal(inLow, sort_hi, sortData)
        End If
        If sort_low < inHi Then
            FlightByLocal(sort_low, inHi, sortData)
        End If
    End Sub
    ''' <summary>
    ''' Sorts an ObservableCollection by equip_code; each swap assigns through its indexer and
    ''' raises a replace notification while the sort runs.
    ''' </summary>
    Sub sbAircraft(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As ObjectModel.ObservableCollection(Of DataContainers.simulation.sb_fs_flight))
        If sortData.Count <= 0 Then Exit Sub
        Dim sort_low As Integer = inLow
        Dim sort_hi As Integer = inHi
        Dim sort_compare As DataContainers.simulation.sb_fs_flight = sortData((inLow + inHi) \ 2)
        Dim curIndex As String, lowIndex As String, highIndex As String
        Do While sort_low <= sort_hi
            curIndex = sort_compare.equip_code
            lowIndex = sortData(sort_low).equip_code
            highIndex = sortData(sort_hi).equip_code

            Do While StrComp(curIndex, lowIndex) = 1 And sort_low < inHi
                sort_low += 1
                lowIndex = sortData(sort_low).equip_code
            Loop

            Do While StrComp(highIndex, curIndex) = 1 And sort_hi > 0
                sort_hi -= 1
                highIndex = sortData(sort_hi).equip_code
            Loop
            If sort_low <= sort_hi Then
                Dim value_string As DataContainers.simulation.sb_fs_flight = sortData(sort_low)
                sortData(sort_low) = sortData(sort_hi)
                sortData(sort_hi) = value_string
                sort_low += 1
                sort_hi -= 1
            End If
        Loop
        If inLow < sort_hi Then
            sbAircraft(inLow, sort_hi, sortData)
        End If
        If sort_low < inHi Then
            sbAircraft(sort_low, inHi, sortData)
        End If
    End Sub

    ''' <summary>
    ''' Orders by sched_time using &gt;; records timed equal to the pivot stop both cursors and are
    ''' swapped, so equal times may change their relative order.
    ''' </summary>
    Sub sbTime(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As ObjectModel.ObservableCollection(Of DataContainers.simulation.sb_fs_flight))
        If sortData.Count <= 0 Then Exit Sub
        Dim sort_low As Integer = inLow
        Dim sort_hi As Integer = inHi
        Dim sort_compare As DataContainers.simulation.sb_fs_flight = sortData((inLow + inHi) \ 2)
        Do While sort_low <= sort_hi
            Do While (sort_compare.sched_time > sortData(sort_low).sched_time And sort_low < inHi)
                sort_low += 1
            Loop

            Do While (sortData(sort_hi).sched_time > sort_compare.sched_time And sort_hi > inLow)
                sort_hi -= 1
            Loop
            If sort_low <= sort_hi Then
                Dim value_string As DataContainers.simulation.sb_fs_flight = sortData(sort_low)
                sortData(sort_low) = sortData(sort_hi)
                sortData(sort_hi) = value_string
                sort_low += 1
                sort_hi -= 1
            End If
        Loop
        If inLow < sort_hi Then
            sbTime(inLow, sort_hi, sortData)
        End If
        If sort_low < inHi Then
            sbTime(sort_low, inHi, sortData)
        End If
    End Sub

    ''' <summary>
    ''' The key is the trimmed operator code followed by the flight number as text, so within one
    ''' operator "AB100" sorts before "AB20".
    ''' </summary>
    Sub sbFlightNumber(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As ObjectModel.ObservableCollection(Of DataContainers.simulation.sb_fs_flight))
        If sortData.Count <= 0 Then Exit Sub
        Dim sort_low As Integer = inLow
        Dim sort_hi As Integer = inHi
        Dim sort_compare As DataContainers.simulation.sb_fs_flight = sortData((inLow + inHi) \ 2)
        Dim curIndex As String, lowIndex As String, highIndex As String
        Do While sort_low <= sort_hi
            curIndex = sort_compare.oper.code.Trim & sort_compare.fltNum.ToString
            lowIndex = sortData(sort_low).oper.code.Trim & sortData(sort_low).fltNum.ToString
            highIndex = sortData(sort_hi).oper.code.Trim & sortData(sort_hi).fltNum.ToString

            While StrComp(curIndex, lowIndex) = 1 And sort_low < inHi
                sort_low += 1
                lowIndex = sortData(sort_low).oper.code.Trim & sortData(sort_low).fltNum.ToString
            End While

            While StrComp(highIndex, curIndex) = 1 And sort_hi > 0
                sort_hi -= 1
                highIndex = sortData(sort_hi).oper.code.Trim & sortData(sort_hi).fltNum.ToString
            End While
            If sort_low <= sort_hi Then
                Dim value_string As DataContainers.simulation.sb_fs_flight = sortData(sort_low)
                sortData(sort_low) = sortData(sort_hi)
                sortData(sort_hi) = value_string
                sort_low += 1
                sort_hi -= 1
            End If
        Loop
        If inLow < sort_hi Then
            sbFlightNumber(inLow, sort_hi, sortData)
        End If
        If sort_low < inHi Then
            sbFlightNumber(sort_low, inHi, sortData)
        End If
    End Sub

    ''' <summary>
    ''' StrComp treats a Nothing display_city as an empty string, so records without a city sort
    ''' first.
    ''' </summary>
    Sub sbCity(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As ObjectModel.ObservableCollection(Of DataContainers.simulation.sb_fs_flight))
        If sortData.Count <= 0 Then Exit Sub
        Dim sort_low As Integer = inLow
        Dim sort_hi As Integer = inHi
        Dim sort_compare As DataContainers.simulation.sb_fs_flight = sortData((inLow + inHi) \ 2)
        Dim curIndex As String, lowIndex As String, highIndex As String
        Do While sort_low <= sort_hi
            curIndex = sort_compare.display_city
            lowIndex = sortData(sort_low).display_city
            highIndex = sortData(sort_hi).display_city

            Do While StrComp(curIndex, lowIndex) = 1 And sort_low < inHi
                sort_low += 1
                lowIndex = sortData(sort_low).display_city
            Loop

            Do While StrComp(highIndex, curIndex) = 1 And sort_hi > 0
                sort_hi -= 1
                highIndex = sortData(sort_hi).display_city
            Loop
            If sort_low <= sort_hi Then
                Dim value_string As DataContainers.simulation.sb_fs_flight = sortData(sort_low)
                sortData(sort_low) = sortData(sort_hi)
                sortData(sort_hi) = value_string
                sort_low += 1
                sort_hi -= 1
            End If
        Loop
        If inLow < sort_hi Then
            sbCity(inLow, sort_hi, sortData)
        End If
        If sort_low < inHi Then
            sbCity(sort_low, inHi, sortData)
        End If
    End Sub

End Module
End Namespace
