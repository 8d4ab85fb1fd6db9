' Sorts collections of flight entries in place into descending order, with recursive quicksort
' routines, one per sort key. They mirror the ascending routines with every comparison reversed.
' The left index skips items above the pivot and the right index skips items below it, so larger
' values end up at the low indexes. Text keys use StrComp with binary comparison, where -1 means
' the first string sorts before the second.
Imports DataContainers
Namespace sort.descending
Module SortRoutines

    ''' <summary>
    ''' Sorts the inclusive range inLow..inHi by fltNum, largest first. For values 1, 4, 2 at
    ''' indexes 0 to 2, the pivot is 4: the 1 and 4 swap to give 4, 1, 2, with i at 1 and j at 0;
    ''' only 1..2 is recursed into, where 1 and 2 swap, giving 4, 2, 1.
    ''' </summary>
    Public Sub FltNum(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As ObjectModel.ObservableCollection(Of simulation.sb_flight_info))
        If sortData.Count <= 0 Then
            Return
        End If

        Dim i As Integer = inLow
        Dim j As Integer = inHi
        ' The pivot value is read before swapping starts, so it stays the same while items around
        ' the middle index move.
        Dim x As simulation.sb_flight_info = sortData((inLow + inHi) \ 2)

        Do While i <= j
            Do While (sortData(i).fltNum > x.fltNum) And (i < inHi)
                ' Search from the left for element <= key
                i += 1
            Loop

            Do While (sortData(j).fltNum < x.fltNum) And (j > inLow)
                ' Search from the right for element >= key
                j -= 1
            Loop

            If i <= j Then
                ' Swap the elements
                Dim tmp As simulation.sb_flight_info = sortData(i)
                sortData(i) = sortData(j)
                sortData(j) = tmp
                ' Moving both indexes after every swap keeps the loop advancing even when both
                ' items equal the pivot.
                i += 1 : j -= 1
            End If
        Loop

        ' Recurse
        If inLow < j Then
            ' Items from inLow to j are now no smaller than the pivot and items from i to inHi are
            ' no larger; a side is recursed into only while it holds two or more items.
            FltNum(inLow, j, sortData)
        End If
        If i < inHi Then
            FltNum(i, inHi, sortData)
        End If
    End Sub


    ''' <summary>
    ''' Sorts by carrier name, then by flight number as text, both descending; the zero-character
    ''' separator now puts a name after every longer name it is a prefix of, the reverse of the
    ''' ascending order.
    ''' </summary>
    Public Sub AirlineName(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As ObjectModel.ObservableCollection(Of simulation.sb_flight_info))

        If sortData.Count <= 0 Then
            Return
        End If

        Dim i As Integer = inLow
        Dim j As Integer = inHi
        Dim x As simulation.sb_flight_info = sortData((inLow + inHi) \ 2)

        Do While i <= j
            Dim key As String = x.car.name & ChrW(0) & x.fltNum
            Dim low As String = sortData(i).car.name & ChrW(0) & sortData(i).fltNum
            Dim high As String = sortData(j).car.name & ChrW(0) & sortData(j).fltNum
            ' StrComp returns -1 when key sorts before low, so i moves past items that belong
            ' ahead of the pivot.
            Do While (StrComp(key, low, CompareMethod.Binary) = -1) And (i < inHi)
                ' Search from the left for element <= key
                i += 1
                low = sortData(i).car.name & ChrW(0) & sortData(i).fltNum
            Loop

            Do While (StrComp(high, key, CompareMethod.Binary) = -1) And (j > 0)
                ' Search from the right for element >= key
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
    ''' Sorts by display_city with higher character codes first, so lower-case initials come before
    ''' upper-case ones.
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
            Do While (StrComp(key, low, CompareMethod.Binary) = -1) And (i < inHi)
                ' Search from the left for element <= key
                i += 1
                low = sortData(i).display_city
            Loop

            Do While (StrComp(high, key, CompareMethod.Binary) = -1) And (j > 0)
                ' Search from the right for element >= key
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
    ''' Sorts by equip_code as text, descending.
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
            Do While (StrComp(key, low, CompareMethod.Binary) = -1) And (i < inHi)
                ' Search from the left for element <= key
                i += 1
                low = sortData(i).equip_code
            Loop

            Do While (StrComp(high, key, CompareMethod.Binary) = -1) And (j > 0)
                ' Search from the right for element >= key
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
    ''' Sorts by display_time, largest first, using its &gt; and &lt; operators.
    ''' </summary>
    Public Sub Time(ByVal inLow As Integer, ByVal inHi As Integer, ByRef sortData As ObjectModel.ObservableCollection(Of simulation.sb_flight_info))
        If sortData.Count <= 0 Then
            Return
        End If

        Dim i As Integer = inLow
        Dim j As Integer = inHi
        Dim x As simulation.sb_flight_info = sortData((inLow + inHi) \ 2)

        Do While i <= j
            ' Items greater than the pivot already belong on the left, so this scan passes over
            ' them, the reverse of the ascending Time routine.
            Do While (sortData(i).display_time > x.display_time) And (i < inHi)
                ' Search from the left for element <= key
                i += 1
            Loop

            Do While (sortData(j).display_time < x.display_time) And (j > inLow)
                ' Search from the right for element >= key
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
