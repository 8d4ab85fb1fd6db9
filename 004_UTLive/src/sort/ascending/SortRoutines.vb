' Sorts lists of airline statistics and collections of flight entries in place into ascending
' order, with one recursive quicksort routine per sort key. Each routine takes an inclusive index
' range inLow..inHi. It uses the element at the middle index as the pivot, partitions the range by
' scanning from both ends and swapping, and then calls itself on the two sides. Numeric or
' time-like keys are compared with the < and > operators. Text keys go through StrComp with binary
' comparison, so order follows character codes and upper case sorts before lower case.
Imports DataContainers
Namespace sort.ascending
Module SortRoutines

    ''' <summary>
    ''' Sorts sortData from inLow to inHi inclusive by cName, and by oName among equal cNames; both
    ''' bounds must be valid indexes of the list.
    ''' </summary>
    Public Sub AirlineSelectionName(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As List(Of fltinfo.stats_airline))

        ' An empty list returns at once, before the middle index is read.
        If sortData.Count <= 0 Then
            Return
        End If

        Dim i As Integer = inLow
        Dim j As Integer = inHi
        ' The pivot is captured before any swap, so it stays fixed when the middle slot changes;
        ' for inLow 0 and inHi 3 the middle index is 3 \ 2 = 1.
        Dim x As fltinfo.stats_airline = sortData((inLow + inHi) \ 2)

        Do While i <= j
            ' The two names are joined with ChrW(0) between them, which sorts below every other
            ' character, so a cName comes before any longer cName that it is a prefix of.
            Dim key As String = x.cName + ChrW(0) + x.oName
            ' low and high are rebuilt on each outer pass because the swap below moved i and j
            ' onto other items.
            Dim low As String = sortData(i).cName + ChrW(0) + sortData(i).oName
            Dim high As String = sortData(j).cName + ChrW(0) + sortData(j).oName
            ' StrComp returns 1 when key sorts after low, so i stops at the first item not below
            ' the pivot; i < inHi keeps it inside the range.
            Do While (StrComp(key, low, CompareMethod.Binary) = 1) And (i < inHi)
                ' Search from the left for element >= key
                i += 1
                low = sortData(i).cName + ChrW(0) + sortData(i).oName
            Loop

            Do While (StrComp(high, key, CompareMethod.Binary) = 1) And (j > 0)
                ' Search from the right for element <= key
                j -= 1
                high = sortData(j).cName + ChrW(0) + sortData(j).oName
            Loop

            ' When i and j meet on one item, it is swapped with itself, which is harmless and
            ' still moves both indexes past it.
            If i <= j Then
                ' Swap the elements
                Dim tmp As fltinfo.stats_airline = sortData(i)
                sortData(i) = sortData(j)
                sortData(j) = tmp
                ' Both indexes step after every swap, including swaps of items equal to the pivot;
                ' without this, two pivot-equal items would be swapped back and forth forever.
                i += 1 : j -= 1
            End If
        Loop

        ' Recurse
        If inLow < j Then
            AirlineSelectionName(inLow, j, sortData)
        End If
        If i < inHi Then
            AirlineSelectionName(i, inHi, sortData)
        End If
    End Sub


    ''' <summary>
    ''' Sorts flight schedules by dLocal, using its own &lt; and &gt; operators and the same
    ''' partition scheme as above.
    ''' </summary>
    Public Sub FlightByLocal(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As List(Of fltinfo.flight_schedule))
        If sortData.Count <= 0 Then
            Return
        End If

        Dim i As Integer = inLow
        Dim j As Integer = inHi
        Dim x As fltinfo.flight_schedule = sortData((inLow + inHi) \ 2)

        Do While i <= j
            ' Items equal to the pivot stop both scans, so duplicates get swapped and spread over
            ' both sides.
            Do While (sortData(i).dLocal < x.dLocal) And (i < inHi)
                ' Search from the left for element >= key
                i += 1
            Loop

            Do While (sortData(j).dLocal > x.dLocal) And (j > inLow)
                ' Search from the right for element <= key
                j -= 1
            Loop

            If i <= j Then
                ' Swap the elements
                Dim tmp As fltinfo.flight_schedule = sortData(i)
                sortData(i) = sortData(j)
                sortData(j) = tmp
                i += 1 : j -= 1
            End If
        Loop

        ' Recurse
        If inLow < j Then
            FlightByLocal(inLow, j, sortData)
        End If
        If i < inHi Then
            FlightByLocal(i, inHi, sortData)
        End If
    End Sub


    ''' <summary>
    ''' Sorts flight entries by fltNum. For values 5, 3, 8, 1 at indexes 0 to 3, the pivot is 3: 5
    ''' and 1 swap to give 1, 3, 8, 5; the 3 swaps with itself, leaving i at 2 and j at 0; only 2..3
    ''' is recursed into, where 8 and 5 swap, giving 1, 3, 5, 8. Each index assignment on an
    ''' ObservableCollection raises a change notification, so every swap is reported as two
    ''' replacements.
    ''' </summary>
    Public Sub FltNum(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As ObjectModel.ObservableCollection(Of simulation.sb_flight_info))
        If sortData.Count <= 0 Then
            Return
        End If

        Dim i As Integer = inLow
        Dim j As Integer = inHi
        Dim x As simulation.sb_flight_info = sortData((inLow + inHi) \ 2)

        Do While i <= j
            Do While (sortData(i).fltNum < x.fltNum) And (i < inHi)
                ' Search from the left for element >= key
                i += 1
            Loop

            Do While (sortData(j).fltNum > x.fltNum) And (j > inLow)
                ' Search from the right for element <= key
                j -= 1
            Loop

            If i <= j Then
                ' Swap the elements
                Dim tmp As simulation.sb_flight_info = sortData(i)
                sortData(i) = sortData(j)
                sortData(j) = tmp
                i += 1 : j -= 1
            End If
        Loop

        ' Recurse
        If inLow < j Then
            FltNum(inLow, j, sortData)
        End If
        If i < inHi Then
            FltNum(i, inHi, sortData)
        End If
    End Sub


    ''' <summary>
    ''' Sorts flight entries by carrier name, then by flight number among equal names, using the
    ''' same zero-character separator as AirlineSelectionName.
    ''' </summary>
    Public Sub AirlineName(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As ObjectModel.ObservableCollection(Of simulation.sb_flight_info))

        If sortData.Count <= 0 Then
            Return
        End If

        Dim i As Integer = inLow
        Dim j As Integer = inHi
        Dim x As simulation.sb_flight_info = sortData((inLow + inHi) \ 2)

        Do While i <= j
            ' The & operator turns fltNum into text, so within one carrier the numbers compare as
            ' strings: 100 sorts before 99 because 1 is below 9.
            Dim key As String = x.car.name & ChrW(0) & x.fltNum
            Dim low As String = sortData(i).car.name & ChrW(0) & sortData(i).fltNum
            Dim high As String = sortData(j).car.name & ChrW(0) & sortData(j).fltNum
            Do While (StrComp(key, low, CompareMethod.Binary) = 1) And (i < inHi)
                ' Search from the left for element >= key
                i += 1
                low = sortData(i).car.name & ChrW(0) & sortData(i).fltNum
            Loop

            Do While (StrComp(high, key, CompareMethod.Binary) = 1) And (j > 0)
                ' Search from the right for element <= key
                j -= 1
                high = sortData(j).car.name & ChrW(0) & sortData(j).fltNum
            Loop

            If i <= j Then
                ' Swap the elements
                Dim tmp As simulation.sb_flight_info = sortData(i)
                sortData(i) = sortData(j)
                sortData(j) = tmp
                i += 1 : j -= 1
            End If
        Loop

        ' Recurse
        If inLow < j Then
            AirlineName(inLow, j, sortData)
        End If
        If i < inHi Then
            AirlineName(i, inHi, sortData)
        End If
    End Sub


    ''' <summary>
    ''' Sorts flight entries by display_city; with binary comparison, a city starting with a
    ''' lower-case letter sorts after every city starting with an upper-case one.
    ''' </summary>
    Public Sub City(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As ObjectModel.ObservableCollection(Of simulation.sb_flight_info))
        If sortData.Count <= 0 Then
            Return
        End If

        Dim i As Integer = inLow
        Dim j As Integer = inHi
        Dim x As simulation.sb_flight_info = sortData((inLow + inHi) \ 2)

        Do While i <= j
            Dim key As String = x.display_city
            Dim low As String = sortData(i).display_city
            Dim high As String = sortData(j).display_city
            Do While (StrComp(key, low, CompareMethod.Binary) = 1) And (i < inHi)
                ' Search from the left for element >= key
                i += 1
                low = sortData(i).display_city
            Loop

            Do While (StrComp(high, key, CompareMethod.Binary) = 1) And (j > 0)
                ' Search from the right for element <= key
                j -= 1
                high = sortData(j).display_city
            Loop

            If i <= j Then
                ' Swap the elements
                Dim tmp As simulation.sb_flight_info = sortData(i)
                sortData(i) = sortData(j)
                sortData(j) = tmp
                i += 1 : j -= 1
            End If
        Loop

        ' Recurse
        If inLow < j Then
            City(inLow, j, sortData)
        End If
        If i < inHi Then
            City(i, inHi, sortData)
        End If

    End Sub


    ''' <summary>
    ''' Sorts flight entries by equip_code as text, character code by character code.
    ''' </summary>
    Public Sub Aircraft(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As ObjectModel.ObservableCollection(Of simulation.sb_flight_info))
        If sortData.Count <= 0 Then
            Return
        End If

        Dim i As Integer = inLow
        Dim j As Integer = inHi
        Dim x As simulation.sb_flight_info = sortData((inLow + inHi) \ 2)

        Do While i <= j
            Dim key As String = x.equip_code
            Dim low As String = sortData(i).equip_code
            Dim high As String = sortData(j).equip_code
            Do While (StrComp(key, low, CompareMethod.Binary) = 1) And (i < inHi)
                ' Search from the left for element >= key
                i += 1
                low = sortData(i).equip_code
            Loop

            Do While (StrComp(high, key, CompareMethod.Binary) = 1) And (j > 0)
                ' Search from the right for element <= key
                j -= 1
                high = sortData(j).equip_code
            Loop

            If i <= j Then
                ' Swap the elements
                Dim tmp As simulation.sb_flight_info = sortData(i)
                sortData(i) = sortData(j)
                sortData(j) = tmp
                i += 1 : j -= 1
            End If
        Loop

        ' Recurse
        If inLow < j Then
            Aircraft(inLow, j, sortData)
        End If
        If i < inHi Then
            Aircraft(i, inHi, sortData)
        End If
    End Sub


    ''' <summary>
    ''' Sorts flight entries by display_time, using its &lt; and &gt; operators.
    ''' </summary>
    Public Sub Time(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As ObjectModel.ObservableCollection(Of simulation.sb_flight_info))
        If sortData.Count <= 0 Then
            Return
        End If

        Dim i As Integer = inLow
        Dim j As Integer = inHi
        Dim x As simulation.sb_flight_info = sortData((inLow + inHi) \ 2)

        Do While i <= j
            Do While (sortData(i).display_time < x.display_time) And (i < inHi)
                ' Search from the left for element >= key
                i += 1
            Loop

            Do While (sortData(j).display_time > x.display_time) And (j > inLow)
                ' Search from the right for element <= key
                j -= 1
            Loop

            If i <= j Then
                ' Swap the elements
                Dim tmp As simulation.sb_flight_info = sortData(i)
                sortData(i) = sortData(j)
                sortData(j) = tmp
                i += 1 : j -= 1
            End If
        Loop

        ' Recurse
        If inLow < j Then
            Time(inLow, j, sortData)
        End If
        If i < inHi Then
            Time(i, inHi, sortData)
        End If
    End Sub


End Module
End Namespace
