' Mirror images of the ascending quicksorts that put the largest keys first: the string tests look
' for StrComp returning -1 instead of 1, and the time sort uses < instead of >. Each routine sorts
' the inclusive range inLow..inHi in place around the middle record, and an empty collection
' returns at once.
Namespace sort.descending
Module SortRoutines

    ''' <summary>
    ''' The key is the trimmed operator code joined to the flight number text, so in this order
    ''' "AB20" comes before "AB100".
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

            ' For keys A, C, B the pivot is C: the low cursor stops at once on A, the high cursor
            ' moves from B to C, and the swap gives C, A, B. Recursing on 1..2 then swaps A and B,
            ' leaving C, B, A.
            While StrComp(curIndex, lowIndex) = -1 And sort_low < inHi
                sort_low += 1
                lowIndex = sortData(sort_low).oper.code.Trim & sortData(sort_low).fltNum.ToString
            End While

            ' As in the ascending module, this cursor is bounded by index 0 rather than inLow.
            While StrComp(highIndex, curIndex) = -1 And sort_hi > 0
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
        ' The cursors have crossed, so inLow..sort_hi holds keys not smaller than the pivot and
        ' sort_low..inHi holds keys not larger.
        If inLow < sort_hi Then
            sbFlightNumber(inLow, sort_hi, sortData)
        End If
        If sort_low < inHi Then
            sbFlightNumber(sort_low, inHi, sortData)
        End If
    End Sub

    ''' <summary>
    ''' Orders by display_city from the end of the alphabet back; a Nothing city compares as an
    ''' empty string and so ends up last.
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

            Do While StrComp(curIndex, lowIndex) = -1 And sort_low < inHi
                sort_low += 1
                lowIndex = sortData(sort_low).display_city
            Loop

            Do While StrComp(highIndex, curIndex) = -1 And sort_hi > 0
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

    ''' <summary>
    ''' Orders by equip_code text, largest first, using the same swap and recursion steps as the
    ''' other routines here.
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

            Do While StrComp(curIndex, lowIndex) = -1 And sort_low < inHi
                sort_low += 1
                lowIndex = sortData(sort_low).equip_code
            Loop

            Do While StrComp(highIndex, curIndex) = -1 And sort_hi > 0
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
    ''' Orders by sched_time, latest first: the low cursor passes records later than the pivot and
    ''' the high cursor passes earlier ones.
    ''' </summary>
    Sub sbTime(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As ObjectModel.ObservableCollection(Of DataContainers.simulation.sb_fs_flight))
        If sortData.Count <= 0 Then Exit Sub
        Dim sort_low As Integer = inLow
        Dim sort_hi As Integer = inHi
        Dim sort_compare As DataContainers.simulation.sb_fs_flight = sortData((inLow + inHi) \ 2)
        Do While sort_low <= sort_hi
            Do While (sort_compare.sched_time < sortData(sort_low).sched_time And sort_low < inHi)
                sort_low += 1
            Loop

            Do While (sortData(sort_hi).sched_time < sort_compare.sched_time And sort_hi > inLow)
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

End Module
End Namespace
