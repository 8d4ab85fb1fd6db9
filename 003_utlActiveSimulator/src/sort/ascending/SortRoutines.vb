Imports DataContainers

Namespace sort.ascending
Public Module SortRoutines

    Public Sub TailNumbersByAircraftID(inLow As Integer, inHi As Integer, ByRef sortData As List(Of fltinfo.tail_number_values))
        ' Only an empty list is caught here; inLow and inHi must already be indices inside the
        ' list, and their sum must fit in an Integer for the pivot index.
        If sortData.Count <= 0 Then Exit Sub

        Dim temp As fltinfo.tail_number_values
        Dim I As Integer = inLow
        Dim j As Integer = inHi
        ' The pivot is read once, before any swap. Swaps move elements but do not change their
        ' keys, so the pivot key stays the same for the whole pass even after the pivot element
        ' itself has moved.
        Dim pivot As fltinfo.tail_number_values = sortData((inLow + inHi) \ 2)
        Do While I <= j

            Do While pivot.acftID > sortData(I).acftID And I < inHi
                I += 1
            Loop

            ' j stops at the first element from the right whose key is not above the pivot; j >
            ' inLow bounds it the same way on the left.
            Do While sortData(j).acftID > pivot.acftID And j > inLow
                j -= 1
            Loop

            ' Keys equal to the pivot stop both scans and are swapped as well. This splits a run
            ' of duplicates between the two halves instead of piling it onto one side, at the cost
            ' of moving equal elements past each other.
            If I <= j Then
                temp = sortData(I)
                sortData(I) = sortData(j)
                sortData(j) = temp
                I += 1
                j -= 1
            End If
        Loop

        If inLow < j Then TailNumbersByAircraftID(inLow, j, sortData)
        If I < inHi Then TailNumbersByAircraftID(I, inHi, sortData)
    End Sub

    ''' <summary>
    ''' Orders by sortString, compared ordinally. StrComp returns 1 only when its first argument
    ''' sorts after the second, so each scan also stops on a key equal to the pivot.
    ''' </summary>
    Public Sub RepaintsInformation(inLow As Integer, inHi As Integer, ByRef sortData As List(Of FltSim.repaint_fleet))
        If sortData.Count <= 0 Then Exit Sub

        Dim temp As FltSim.repaint_fleet
        Dim I As Integer = inLow
        Dim j As Integer = inHi
        Dim pivot As FltSim.repaint_fleet = sortData((inLow + inHi) \ 2)
        Do While I <= j
            Dim piv As String = pivot.sortString
            Dim dh As String = sortData(I).sortString
            Dim dl As String = sortData(j).sortString
            Do While StrComp(piv, dh, CompareMethod.Binary) = 1 And I < inHi
                I += 1
                dh = sortData(I).sortString
            Loop

            Do While StrComp(dl, piv, CompareMethod.Binary) = 1 And j > 0
                j -= 1
                dl = sortData(j).sortString
            Loop

            If I <= j Then
                temp = sortData(I)
                sortData(I) = sortData(j)
                sortData(j) = temp
                I += 1
                j -= 1
            End If
        Loop

        If inLow < j Then RepaintsInformation(inLow, j, sortData)
        If I < inHi Then RepaintsInformation(I, inHi, sortData)
    End Sub

    ''' <summary>
    ''' The key is cName joined directly to oName, with no separator. So 'AB' + 'C' and 'A' + 'BC'
    ''' both give 'ABC' and compare as equal, and a shorter cName does not always sort ahead of a
    ''' longer one that starts with it.
    ''' </summary>
    Public Sub AirlineSelectionName(inLow As Integer, inHi As Integer, ByRef sortData As List(Of fltinfo.stats_airline))
        If sortData.Count <= 0 Then Exit Sub

        Dim temp As fltinfo.stats_airline
        Dim I As Integer = inLow
        Dim j As Integer = inHi
        Dim pivot As fltinfo.stats_airline = sortData((inLow + inHi) \ 2)
        Do While I <= j
            Dim piv As String = pivot.cName & pivot.oName
            Dim dh As String = sortData(I).cName & sortData(I).oName
            Dim dl As String = sortData(j).cName & sortData(j).oName
            Do While StrComp(piv, dh, CompareMethod.Binary) = 1 And I < inHi
                I += 1
                dh = sortData(I).cName & sortData(I).oName
            Loop

            Do While StrComp(dl, piv, CompareMethod.Binary) = 1 And j > 0
                j -= 1
                dl = sortData(j).cName & sortData(j).oName
            Loop

            If I <= j Then
                temp = sortData(I)
                sortData(I) = sortData(j)
                sortData(j) = temp
                I += 1
                j -= 1
            End If
        Loop

        ' The same j/I split as above: inLow..j holds keys at or below the pivot's concatenated
        ' key, and I..inHi holds keys at or above it.
        If inLow < j Then AirlineSelectionName(inLow, j, sortData)
        If I < inHi Then AirlineSelectionName(I, inHi, sortData)
    End Sub
    ''' <summary>
    ''' Orders schedule rows by dLocal with the key type's &gt; operator, using the same partition
    ''' and recursion as TailNumbersByAircraftID.
    ''' </summary>
    Public Sub FlightByLocal(inLow As Integer, inHi As Integer, ByRef sortData As List(Of fltinfo.flight_schedule))
        If sortData.Count <= 0 Then Exit Sub
        Dim temp As fltinfo.flight_schedule

        Dim I As Integer = inLow
        Dim j As Integer = inHi
        Dim pivot As fltinfo.flight_schedule = sortData((inLow + inHi) \ 2)
        Do While I <= j

            Do While pivot.dLocal > sortData(I).dLocal And I < inHi
                I += 1
            Loop

            Do While sortData(j).dLocal > pivot.dLocal And j > inLow
                j -= 1
            Loop

            If I <= j Then
                temp = sortData(I)
                sortData(I) = sortData(j)
                sortData(j) = temp

                I += 1
                j -= 1
            End If
        Loop

        If inLow < j Then FlightByLocal(inLow, j, sortData)
        If I < inHi Then FlightByLocal(I, inHi, sortData)
    End Sub
    ''' <summary>
    ''' Orders airports by icao, ordinally, so 'K' sorts before 'k' and upper-case codes group ahead
    ''' of lower-case ones.
    ''' </summary>
    Public Sub Airports_ByICAO(inLow As Integer, inHi As Integer, ByRef apt As List(Of fltinfo.airport_information))
        If apt.Count <= 0 Then Exit Sub
        Dim pivot As New fltinfo.airport_information
        Dim j As Long
        Dim I As Long
        Dim temp As New fltinfo.airport_information
        I = inLow
        j = inHi
        ' Integer division rounds down: for inLow 4 and inHi 9, the pivot is element (4 + 9) \ 2 =
        ' 6.
        pivot = apt(CInt(inLow + inHi) \ 2)
        Do While I <= j
            Do While StrComp(pivot.icao, apt(I).icao, CompareMethod.Binary) = 1 And I < inHi
                I += 1
            Loop
            Do While StrComp(apt(j).icao, pivot.icao, CompareMethod.Binary) = 1 And j > inLow
                j -= 1
            Loop
            If I <= j Then
                temp = apt(I)
                apt(I) = apt(j)
                apt(j) = temp
                I += 1
                j -= 1
            End If
        Loop
        If inLow < j Then Airports_ByICAO(inLow, j, apt)
        If I < inHi Then Airports_ByICAO(I, inHi, apt)
    End Sub
    ''' <summary>
    ''' This overload takes a List. The overload further down, with the same name and body, takes an
    ''' ObservableCollection, and the argument's type decides which one runs.
    ''' </summary>
    Public Sub Aircraft_ByCode(inLow As Integer, inHi As Integer, ByRef acft As List(Of fltinfo.aircraft_information))
        If acft.Count <= 0 Then Exit Sub
        Dim pivot As New fltinfo.aircraft_information
        Dim j As Long
        Dim I As Long
        Dim temp As New fltinfo.aircraft_information
        I = inLow
        j = inHi
        pivot = acft(CInt(inLow + inHi) \ 2)
        Do While I <= j
            Do While StrComp(pivot.code, acft(I).code, CompareMethod.Binary) = 1 And I < inHi
                I += 1
            Loop
            Do While StrComp(acft(j).code, pivot.code, CompareMethod.Binary) = 1 And j > inLow
                j -= 1
            Loop
            If I <= j Then
                temp = acft(I)
                acft(I) = acft(j)
                acft(j) = temp
                I += 1
                j -= 1
            End If
        Loop
        If inLow < j Then Aircraft_ByCode(inLow, j, acft)
        If I < inHi Then Aircraft_ByCode(I, inHi, acft)
    End Sub
    ''' <summary>
    ''' Orders airline records in a List by code, ordinally, with the same scans and swaps as
    ''' Airports_ByICAO.
    ''' </summary>
    Public Sub Airlines_ByCode(inLow As Integer, inHi As Integer, ByRef air As List(Of fltinfo.airline_information))
        If air.Count <= 0 Then Exit Sub
        Dim pivot As New fltinfo.airline_information
        Dim j As Long
        Dim I As Long
        Dim temp As New fltinfo.airline_information
        I = inLow
        j = inHi
        pivot = air(CInt(inLow + inHi) \ 2)
        Do While I <= j
            Do While StrComp(pivot.code, air(I).code, CompareMethod.Binary) = 1 And I < inHi
                I += 1
            Loop
            Do While StrComp(air(j).code, pivot.code, CompareMethod.Binary) = 1 And j > inLow
                j -= 1
            Loop
            If I <= j Then
                temp = air(I)
                air(I) = air(j)
                air(j) = temp
                I += 1
                j -= 1
            End If
        Loop
        If inLow < j Then Airlines_ByCode(inLow, j, air)
        If I < inHi Then Airlines_ByCode(I, inHi, air)
    End Sub

    ''' <summary>
    ''' On an ObservableCollection, each indexed assignment raises a CollectionChanged Replace
    ''' notice. Every swap therefore sends two notices to any bound view while the sort is still
    ''' running.
    ''' </summary>
    Public Sub Aircraft_ByCode(inLow As Integer, inHi As Integer, ByRef acft As ObjectModel.ObservableCollection(Of fltinfo.aircraft_information))
        If acft.Count <= 0 Then Exit Sub
        Dim pivot As New fltinfo.aircraft_information
        Dim j As Long
        Dim I As Long
        Dim temp As New fltinfo.aircraft_information
        I = inLow
        j = inHi
        pivot = acft(CInt(inLow + inHi) \ 2)
        Do While I <= j
            Do While StrComp(pivot.code, acft(I).code, CompareMethod.Binary) = 1 And I < inHi
                I += 1
            Loop
            Do While StrComp(acft(j).code, pivot.code, CompareMethod.Binary) = 1 And j > inLow
                j -= 1
            Loop
            If I <= j Then
                temp = acft(I)
                acft(I) = acft(j)
                acft(j) = temp
                I += 1
                j -= 1
            End If
        Loop
        If inLow < j Then Aircraft_ByCode(inLow, j, acft)
        If I < inHi Then Aircraft_ByCode(I, inHi, acft)
    End Sub

    ''' <summary>
    ''' The ObservableCollection form of Airlines_ByCode; each swap raises notices just as in
    ''' Aircraft_ByCode above.
    ''' </summary>
    Public Sub Airlines_ByCode(inLow As Integer, inHi As Integer, ByRef air As ObjectModel.ObservableCollection(Of fltinfo.airline_information))
        If air.Count <= 0 Then Exit Sub
        Dim pivot As New fltinfo.airline_information
        Dim j As Long
        Dim I As Long
        Dim temp As New fltinfo.airline_information
        I = inLow
        j = inHi
        pivot = air(CInt(inLow + inHi) \ 2)
        Do While I <= j
            Do While StrComp(pivot.code, air(I).code, CompareMethod.Binary) = 1 And I < inHi
                I += 1
            Loop
            Do While StrComp(air(j).code, pivot.code, CompareMethod.Binary) = 1 And j > inLow
                j -= 1
            Loop
            If I <= j Then
                temp = air(I)
                air(I) = air(j)
                air(j) = temp
                I += 1
                j -= 1
            End If
        Loop
        If inLow < j Then Airlines_ByCode(inLow, j, air)
        If I < inHi Then Airlines_ByCode(I, inHi, air)
    End Sub
    ''' <summary>
    ''' Orders by name, ordinally. Upper-case letters have lower character codes than lower-case
    ''' ones, so 'Zephyr' sorts before 'alpha'.
    ''' </summary>
    Public Sub Aircraft_ByName(inLow As Integer, inHi As Integer, ByRef acft As ObjectModel.ObservableCollection(Of fltinfo.aircraft_information))
        If acft.Count <= 0 Then Exit Sub
        Dim pivot As New fltinfo.aircraft_information
        Dim j As Long
        Dim I As Long
        Dim temp As New fltinfo.aircraft_information
        I = inLow
        j = inHi
        ' A negative inHi returns here, before the pivot index is computed and read.
        If j < 0 Then Exit Sub
        pivot = acft(CInt(inLow + inHi) \ 2)
        Do While I <= j
            Do While StrComp(pivot.name, acft(I).name, CompareMethod.Binary) = 1 And I < inHi
                I += 1
            Loop
            Do While StrComp(acft(j).name, pivot.name, CompareMethod.Binary) = 1 And j > inLow
                j -= 1
            Loop
            If I <= j Then
                temp = acft(I)
                acft(I) = acft(j)
                acft(j) = temp
                I += 1
                j -= 1
            End If
        Loop
        If inLow < j Then Aircraft_ByName(inLow, j, acft)
        If I < inHi Then Aircraft_ByName(I, inHi, acft)
    End Sub

    ''' <summary>
    ''' Orders airline records in an ObservableCollection by name, with the same ordinal comparison
    ''' and the same negative-inHi guard as Aircraft_ByName.
    ''' </summary>
    Public Sub Airlines_ByName(inLow As Integer, inHi As Integer, ByRef air As ObjectModel.ObservableCollection(Of fltinfo.airline_information))
        If air.Count <= 0 Then Exit Sub
        Dim pivot As New fltinfo.airline_information
        Dim j As Long
        Dim I As Long
        Dim temp As New fltinfo.airline_information
        I = inLow
        j = inHi
        If j < 0 Then Exit Sub
        pivot = air(CInt(inLow + inHi) \ 2)
        Do While I <= j
            Do While StrComp(pivot.name, air(I).name, CompareMethod.Binary) = 1 And I < inHi
                I += 1
            Loop
            Do While StrComp(air(j).name, pivot.name, CompareMethod.Binary) = 1 And j > inLow
                j -= 1
            Loop
            If I <= j Then
                temp = air(I)
                air(I) = air(j)
                air(j) = temp
                I += 1
                j -= 1
            End If
        Loop
        If inLow < j Then Airlines_ByName(inLow, j, air)
        If I < inHi Then Airlines_ByName(I, inHi, air)
    End Sub
    ''' <summary>
    ''' After sorting, rows that share an acftID sit next to each other, but their order within that
    ''' group is not kept from the input.
    ''' </summary>
    Public Sub ScheduleByAcftID(inLow As Integer, inHi As Integer, ByRef sortData As List(Of fltinfo.flight_schedule))
        If sortData.Count <= 0 Then Exit Sub
        Dim temp As fltinfo.flight_schedule

        Dim I As Integer = inLow
        Dim j As Integer = inHi
        Dim pivot As fltinfo.flight_schedule = sortData((inLow + inHi) \ 2)
        Do While I <= j

            Do While pivot.acftID > sortData(I).acftID And I < inHi
                I += 1
            Loop

            Do While sortData(j).acftID > pivot.acftID And j > inLow
                j -= 1
            Loop

            If I <= j Then
                temp = sortData(I)
                sortData(I) = sortData(j)
                sortData(j) = temp

                I += 1
                j -= 1
            End If
        Loop

        If inLow < j Then ScheduleByAcftID(inLow, j, sortData)
        If I < inHi Then ScheduleByAcftID(I, inHi, sortData)
    End Sub
    ''' <summary>
    ''' Orders by dZulu. SchedulebyDepartureTime further down uses the same key and comparisons, so
    ''' the two give the same ordering for the same input.
    ''' </summary>
    Public Sub ScheduleByDepartureZulu(inLow As Integer, inHi As Integer, ByRef sortData As List(Of fltinfo.flight_schedule))
        If sortData.Count <= 0 Then Exit Sub
        Dim temp As fltinfo.flight_schedule

        Dim I As Integer = inLow
        Dim j As Integer = inHi
        Dim pivot As fltinfo.flight_schedule = sortData((inLow + inHi) \ 2)
        Do While I <= j

            Do While pivot.dZulu > sortData(I).dZulu And I < inHi
                I += 1
            Loop

            Do While sortData(j).dZulu > pivot.dZulu And j > inLow
                j -= 1
            Loop

            If I <= j Then
                temp = sortData(I)
                sortData(I) = sortData(j)
                sortData(j) = temp

                I += 1
                j -= 1
            End If
        Loop

        If inLow < j Then ScheduleByDepartureZulu(inLow, j, sortData)
        If I < inHi Then ScheduleByDepartureZulu(I, inHi, sortData)
    End Sub

    ''' <summary>
    ''' Orders country records by iso with the key type's &gt; operator; only an empty list is
    ''' rejected, as in the other routines.
    ''' </summary>
    Public Sub CountryByISO(inLow As Integer, inHi As Integer, ByRef sortData As List(Of utlGlobal.country_information))
        If sortData.Count <= 0 Then Exit Sub

        Dim temp As utlGlobal.country_information
        Dim I As Integer = inLow
        Dim j As Integer = inHi
        Dim pivot As utlGlobal.country_information = sortData((inLow + inHi) \ 2)
        Do While I <= j

            Do While pivot.iso > sortData(I).iso And I < inHi
                I += 1
            Loop

            Do While sortData(j).iso > pivot.iso And j > inLow
                j -= 1
            Loop

            If I <= j Then
                temp = sortData(I)
                sortData(I) = sortData(j)
                sortData(j) = temp

                I += 1
                j -= 1
            End If
        Loop

        If inLow < j Then CountryByISO(inLow, j, sortData)
        If I < inHi Then CountryByISO(I, inHi, sortData)
    End Sub
    ''' <summary>
    ''' Orders simAircraft objects by acftID. The list's elements are rearranged in place, and the
    ''' caller's list holds the sorted order afterwards.
    ''' </summary>
    Public Sub SimAircraftByAcftID(inLow As Integer, inHi As Integer, ByRef sortData As List(Of simAircraft))
        If sortData.Count <= 0 Then Exit Sub
        Dim temp As simAircraft

        Dim I As Integer = inLow
        Dim j As Integer = inHi
        Dim pivot As simAircraft = sortData((inLow + inHi) \ 2)
        Do While I <= j

            Do While pivot.acftID > sortData(I).acftID And I < inHi
                I += 1
            Loop

            Do While sortData(j).acftID > pivot.acftID And j > inLow
                j -= 1
            Loop

            If I <= j Then
                temp = sortData(I)
                sortData(I) = sortData(j)
                sortData(j) = temp

                I += 1
                j -= 1
            End If
        Loop

        If inLow < j Then SimAircraftByAcftID(inLow, j, sortData)
        If I < inHi Then SimAircraftByAcftID(I, inHi, sortData)
    End Sub

    ''' <summary>
    ''' Orders generic repaints by oCode with the key type's &gt; operator, so repaints with the
    ''' same oCode end up adjacent.
    ''' </summary>
    Public Sub RepaintInfoByOperator(inLow As Integer, inHi As Integer, ByRef sortData As List(Of FltSim.generic_repaint))
        If sortData.Count <= 0 Then Exit Sub
        Dim temp As FltSim.generic_repaint

        Dim I As Integer = inLow
        Dim j As Integer = inHi
        Dim pivot As FltSim.generic_repaint = sortData((inLow + inHi) \ 2)
        Do While I <= j

            Do While pivot.oCode > sortData(I).oCode And I < inHi
                I += 1
            Loop

            Do While sortData(j).oCode > pivot.oCode And j > inLow
                j -= 1
            Loop

            If I <= j Then
                temp = sortData(I)
                sortData(I) = sortData(j)
                sortData(j) = temp

                I += 1
                j -= 1
            End If
        Loop

        If inLow < j Then RepaintInfoByOperator(inLow, j, sortData)
        If I < inHi Then RepaintInfoByOperator(I, inHi, sortData)
    End Sub
    ''' <summary>
    ''' Orders fallback records by code, ordinally. Like the other StrComp routines, it stops the
    ''' scans on equal codes, so duplicates are split across both halves.
    ''' </summary>
    Public Sub Fallbacks_ByCode(inLow As Integer, inHi As Integer, ByRef sortData As List(Of utlGlobal.fallback_information))
        If sortData.Count <= 0 Then Exit Sub
        Dim pivot As New utlGlobal.fallback_information
        Dim j As Long
        Dim I As Long
        Dim temp As New utlGlobal.fallback_information
        I = inLow
        j = inHi
        pivot = sortData(CInt(inLow + inHi) \ 2)
        Do While I <= j
            Do While StrComp(pivot.code, sortData(I).code, CompareMethod.Binary) = 1 And I < inHi
                I += 1
            Loop
            Do While StrComp(sortData(j).code, pivot.code, CompareMethod.Binary) = 1 And j > inLow
                j -= 1
            Loop
            If I <= j Then
                temp = sortData(I)
                sortData(I) = sortData(j)
                sortData(j) = temp
                I += 1
                j -= 1
            End If
        Loop
        If inLow < j Then Fallbacks_ByCode(inLow, j, sortData)
        If I < inHi Then Fallbacks_ByCode(I, inHi, sortData)
    End Sub
    ''' <summary>
    ''' Orders by dZulu with the same scans, swaps and recursion as ScheduleByDepartureZulu.
    ''' </summary>
    Public Sub SchedulebyDepartureTime(inLow As Integer, inHi As Integer, ByRef sortData As List(Of fltinfo.flight_schedule))
        If sortData.Count <= 0 Then Exit Sub
        Dim temp As fltinfo.flight_schedule

        Dim I As Integer = inLow
        Dim j As Integer = inHi
        Dim pivot As fltinfo.flight_schedule = sortData((inLow + inHi) \ 2)
        Do While I <= j

            Do While pivot.dZulu > sortData(I).dZulu And I < inHi
                I += 1
            Loop

            Do While sortData(j).dZulu > pivot.dZulu And j > inLow
                j -= 1
            Loop

            If I <= j Then
                temp = sortData(I)
                sortData(I) = sortData(j)
                sortData(j) = temp

                I += 1
                j -= 1
            End If
        Loop

        If inLow < j Then SchedulebyDepartureTime(inLow, j, sortData)
        If I < inHi Then SchedulebyDepartureTime(I, inHi, sortData)
    End Sub
    ''' <summary>
    ''' Orders by aZulu. The result depends only on aZulu, so rows whose aZulu values are equal may
    ''' come out in either order.
    ''' </summary>
    Public Sub SchedulebyArrivalTime(inLow As Integer, inHi As Integer, ByRef sortData As List(Of fltinfo.flight_schedule))
        If sortData.Count <= 0 Then Exit Sub
        Dim temp As fltinfo.flight_schedule

        Dim I As Integer = inLow
        Dim j As Integer = inHi
        Dim pivot As fltinfo.flight_schedule = sortData((inLow + inHi) \ 2)
        Do While I <= j

            ' Scans stop on keys equal to the pivot, as in the routines above; the I < inHi and j
            ' > inLow bounds keep both indices inside the range being sorted.
            Do While pivot.aZulu > sortData(I).aZulu And I < inHi
                I += 1
            Loop

            Do While sortData(j).aZulu > pivot.aZulu And j > inLow
                j -= 1
            Loop

            If I <= j Then
                temp = sortData(I)
                sortData(I) = sortData(j)
                sortData(j) = temp

                I += 1
                j -= 1
            End If
        Loop

        ' The recursion follows the same split as in the other routines: inLow..j first, then
        ' I..inHi.
        If inLow < j Then SchedulebyArrivalTime(inLow, j, sortData)
        If I < inHi Then SchedulebyArrivalTime(I, inHi, sortData)
    End Sub

End Module
End Namespace
