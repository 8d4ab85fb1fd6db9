' Sorts the program's lists and observable collections into ascending order in place. Each routine
' is a recursive quicksort over an inclusive index range, keyed on one field or on two fields
' joined together. Every routine takes the element at the middle index as pivot, scans inward from
' both ends, and swaps pairs that sit on the wrong side. It then recurses on the left part [inLow,
' high] and the right part [low, inHi]. Callers sort a whole collection by passing 0 and Count -
' 1. String keys are ordered by StrComp or by the string ">" operator, both binary under Option
' Compare Binary, which is the same order the StrComp-based binary searches in SearchRoutines
' expect.
Option Compare Binary
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel

Namespace sort.ascending
''' <summary>
''' Routines with the same name differ only in collection type, List or ObservableCollection, and
''' share identical partition logic, so a change to one ordering rule should be made in each
''' overload.
''' </summary>
Public Module SortRoutines

    ''' <summary>
    ''' Orders tail number entries by acftID. For example, keys 5,2,8,2,9 over 0..4 take pivot 8 at
    ''' index 2; low stops at 2 and high stops at 3, they swap to give 5,2,2,8,9, and the calls then
    ''' recurse on 0..2 and 3..4.
    ''' </summary>
    Public Sub TailNumbersByAircraftID(ByVal inLow As Integer, _
                                       ByVal inHi As Integer, _
                                       ByRef sortData As List(Of DataContainers.fltinfo.tail_number_values))
        ' Without this guard an empty list would pass inHi = -1, and the pivot read would fetch
        ' index (0 + -1) \ 2 = 0 from an empty list.
        If sortData.Count <= 0 Then Exit Sub

        Dim pivot As DataContainers.fltinfo.tail_number_values
        Dim low As Integer
        Dim high As Integer

        low = inLow
        high = inHi

        ' The pivot is taken once, before any swap. Its key stays fixed for the whole partition
        ' even as the element it came from moves.
        pivot = sortData((inLow + inHi) \ 2)

        ' Throughout this loop, every element left of low has a key no greater than the pivot, and
        ' every element right of high has a key no smaller.
        While (low <= high)

            ' The scan stops on the first key not below the pivot, the pivot itself included. The
            ' low < inHi test keeps low from passing the end of the range.
            While ((pivot.acftID > sortData(low).acftID) And low < inHi)
                low += 1
            End While

            ' This scan mirrors the left one, stopping on the first key not above the pivot. The
            ' high > inLow test keeps it inside the range.
            While ((sortData(high).acftID > pivot.acftID) And high > inLow)
                high -= 1
            End While

            ' Equal keys are swapped too. This spreads runs of duplicates across both sides
            ' instead of piling them onto one. Stepping past the swapped pair guarantees the loop
            ' ends.
            If (low <= high) Then
                Dim tmp As DataContainers.fltinfo.tail_number_values
                tmp = sortData(low)
                sortData(low) = sortData(high)
                sortData(high) = tmp
                low += 1
                high -= 1
            End If
        End While

        ' On exit high < low, so the two recursive ranges never overlap. A part with one element
        ' or none is not recursed into.
        If (inLow < high) Then
            TailNumbersByAircraftID(inLow, high, sortData)
        End If

        If (low < inHi) Then
            TailNumbersByAircraftID(low, inHi, sortData)
        End If
    End Sub

#Region "FltSim"

    ''' <summary>
    ''' Orders repaint entries by sortString, using StrComp, which returns 1 when its first argument
    ''' sorts after its second. This matches the ordering RepaintInformation uses to binary-search
    ''' the same field.
    ''' </summary>
    Public Sub RepaintsInformation(ByVal inLow As Integer, _
                                       ByVal inHi As Integer, _
                                       ByRef sortData As List(Of DataContainers.FltSim.repaint_fleet))
        If sortData.Count <= 0 Then Exit Sub

        Dim pivot As DataContainers.FltSim.repaint_fleet
        Dim low As Integer
        Dim high As Integer

        low = inLow
        high = inHi

        pivot = sortData((inLow + inHi) \ 2)

        While (low <= high)

            Dim pivotString As String
            Dim lowString As String
            Dim highString As String

            ' Keys are cached in locals and refreshed each time low or high moves, so each
            ' element's sortString is read once per step.
            pivotString = pivot.sortString
            lowString = sortData(low).sortString
            highString = sortData(high).sortString

            ' The scan continues while the pivot sorts after the element at low, that is, while
            ' StrComp(pivot, element) = 1.
            While ((StrComp(pivotString, lowString) = 1) And low < inHi)
                low += 1
                lowString = sortData(low).sortString
            End While

            While ((StrComp(highString, pivotString) = 1) And high > 0)
                high -= 1
                highString = sortData(high).sortString
            End While

            ' After the swap, the cached strings go stale, but they are reloaded at the top of the
            ' next pass before any comparison.
            If (low <= high) Then
                Dim tmp As DataContainers.FltSim.repaint_fleet
                tmp = sortData(low)
                sortData(low) = sortData(high)
                sortData(high) = tmp
                low += 1
                high -= 1
            End If
        End While

        If (inLow < high) Then
            RepaintsInformation(inLow, high, sortData)
        End If

        If (low < inHi) Then
            RepaintsInformation(low, inHi, sortData)
        End If
    End Sub

#End Region

#Region "fltinfo"

    ''' <summary>
    ''' Orders airline statistics by cName followed directly by oName. There is no separator, so
    ''' cName "AB" with oName "C" and cName "A" with oName "BC" both form "ABC" and compare as
    ''' equal.
    ''' </summary>
    Public Sub AirlineSelectionName(ByVal inLow As Integer, _
                                    ByVal inHi As Integer, _
                                    ByRef sortData As List(Of DataContainers.fltinfo.stats_airline))
        If sortData.Count <= 0 Then Exit Sub

        Dim pivot As DataContainers.fltinfo.stats_airline
        Dim low As Integer
        Dim high As Integer

        low = inLow
        high = inHi

        pivot = sortData((inLow + inHi) \ 2)

        While (low <= high)

            Dim pivotString As String
            Dim lowString As String
            Dim highString As String

            ' The combined key is rebuilt from the two fields whenever low or high moves, since no
            ' stored field holds it.
            pivotString = pivot.cName & pivot.oName
            lowString = sortData(low).cName & sortData(low).oName
            highString = sortData(high).cName & sortData(high).oName

            ' The left scan uses the same StrComp = 1 test as the single-field routines, applied
            ' to the combined strings.
            While ((StrComp(pivotString, lowString) = 1) And low < inHi)
                low += 1
                lowString = sortData(low).cName & sortData(low).oName
            End While

            While ((StrComp(highString, pivotString) = 1) And high > 0)
                high -= 1
                highString = sortData(high).cName & sortData(high).oName
            End While

            If (low <= high) Then
                Dim tmp As DataContainers.fltinfo.stats_airline
                tmp = sortData(low)
                sortData(low) = sortData(high)
                sortData(high) = tmp
                low += 1
                high -= 1
            End If
        End While

        ' The recursion mirrors the other routines, with each call splitting its own range again
        ' by the same combined key.
        If (inLow < high) Then
            AirlineSelectionName(inLow, high, sortData)
        End If

        If (low < inHi) Then
            AirlineSelectionName(low, inHi, sortData)
        End If

    End Sub

    ''' <summary>
    ''' Orders flight schedule entries by dLocal, using the "&gt;" operator of that field's type.
    ''' </summary>
    Public Sub FlightByLocal(ByVal inLow As Integer, _
                             ByVal inHi As Integer, _
                             ByRef sortData As List(Of DataContainers.fltinfo.flight_schedule))
        If sortData.Count <= 0 Then Exit Sub

        Dim pivot As DataContainers.fltinfo.flight_schedule
        Dim low As Integer
        Dim high As Integer

        low = inLow
        high = inHi

        pivot = sortData((inLow + inHi) \ 2)

        While (low <= high)

            While ((pivot.dLocal > sortData(low).dLocal) And low < inHi)
                low += 1
            End While

            While ((sortData(high).dLocal > pivot.dLocal) And high > inLow)
                high -= 1
            End While

            If (low <= high) Then
                Dim tmp As DataContainers.fltinfo.flight_schedule
                tmp = sortData(low)
                sortData(low) = sortData(high)
                sortData(high) = tmp
                low += 1
                high -= 1
            End If
        End While

        ' The left part holds keys no greater than the pivot's dLocal, and the right part holds
        ' keys no smaller.
        If (inLow < high) Then
            FlightByLocal(inLow, high, sortData)
        End If

        If (low < inHi) Then
            FlightByLocal(low, inHi, sortData)
        End If
    End Sub

    ''' <summary>
    ''' Orders airports by icao, the field AirportByICAO searches. That binary search relies on this
    ''' exact StrComp order.
    ''' </summary>
    Public Sub Airports_ByICAO(ByVal inLow As Integer, _
                               ByVal inHi As Integer, _
                               ByRef apt As List(Of DataContainers.fltinfo.airport_information))
        If apt.Count <= 0 Then Exit Sub

        Dim pivot As New DataContainers.fltinfo.airport_information
        ' Indices are held as Long here, but they start from Integer arguments and stay inside
        ' inLow..inHi, so the CInt conversions at each list access cannot overflow.
        Dim low As Long
        Dim high As Long
        Dim tmp As New DataContainers.fltinfo.airport_information

        low = inLow
        high = inHi

        ' The midpoint is computed in Integer arithmetic from the original bounds, before low and
        ' high change.
        pivot = apt((inLow + inHi) \ 2)

        While (low <= high)

            ' The comparison argument order is pivot first, so a result of 1 means the element at
            ' low still sorts before the pivot.
            While ((StrComp(pivot.icao, apt(CInt(low)).icao) = 1) And low < inHi)
                low += 1
            End While

            While ((StrComp(apt(CInt(high)).icao, pivot.icao) = 1) And high > inLow)
                high -= 1
            End While

            If (low <= high) Then
                tmp = apt(CInt(low))
                apt(CInt(low)) = apt(CInt(high))
                apt(CInt(high)) = tmp
                low += 1
                high -= 1
            End If
        End While

        ' The CInt conversion turns the Long index back into the Integer the recursive call
        ' expects.
        If (inLow < high) Then
            Airports_ByICAO(inLow, CInt(high), apt)
        End If

        If (low < inHi) Then
            Airports_ByICAO(CInt(low), inHi, apt)
        End If
    End Sub

    ''' <summary>
    ''' Orders aircraft in a List by code. This is the order AircraftByCode needs for its binary
    ''' search.
    ''' </summary>
    Public Sub Aircraft_ByCode(ByVal inLow As Integer, _
                               ByVal inHi As Integer, _
                               ByRef acft As List(Of DataContainers.fltinfo.aircraft_information))
        If acft.Count <= 0 Then Exit Sub

        Dim pivot As New DataContainers.fltinfo.aircraft_information
        Dim low As Long
        Dim high As Long
        Dim tmp As New DataContainers.fltinfo.aircraft_information

        low = inLow
        high = inHi

        pivot = acft((inLow + inHi) \ 2)

        While (low <= high)

            ' Scanning stops at the first code that is not below the pivot's code.
            While ((StrComp(pivot.code, acft(CInt(low)).code) = 1) And low < inHi)
                low += 1
            End While

            While ((StrComp(acft(CInt(high)).code, pivot.code) = 1) And high > inLow)
                high -= 1
            End While

            If (low <= high) Then
                tmp = acft(CInt(low))
                acft(CInt(low)) = acft(CInt(high))
                acft(CInt(high)) = tmp
                low += 1
                high -= 1
            End If
        End While

        If (inLow < high) Then
            Aircraft_ByCode(inLow, CInt(high), acft)
        End If

        If (low < inHi) Then
            Aircraft_ByCode(CInt(low), inHi, acft)
        End If
    End Sub

    ''' <summary>
    ''' Orders airlines in a List by code. This is the order AirlineByCode needs for its binary
    ''' search.
    ''' </summary>
    Public Sub Airlines_ByCode(ByVal inLow As Integer, _
                               ByVal inHi As Integer, _
                               ByRef air As List(Of DataContainers.fltinfo.airline_information))
        If air.Count <= 0 Then Exit Sub

        Dim pivot As New DataContainers.fltinfo.airline_information
        Dim low As Long
        Dim high As Long
        Dim tmp As New DataContainers.fltinfo.airline_information

        low = inLow
        high = inHi

        pivot = air((inLow + inHi) \ 2)

        While (low <= high)

            ' Scanning stops at the first code that is not below the pivot's code, exactly as in
            ' the aircraft routine.
            While ((StrComp(pivot.code, air(CInt(low)).code) = 1) And low < inHi)
                low += 1
            End While

            While ((StrComp(air(CInt(high)).code, pivot.code) = 1) And high > inLow)
                high -= 1
            End While

            If (low <= high) Then
                tmp = air(CInt(low))
                air(CInt(low)) = air(CInt(high))
                air(CInt(high)) = tmp
                low += 1
                high -= 1
            End If
        End While

        If (inLow < high) Then
            Airlines_ByCode(inLow, CInt(high), air)
        End If

        If (low < inHi) Then
            Airlines_ByCode(CInt(low), inHi, air)
        End If
    End Sub

    ''' <summary>
    ''' This is the ObservableCollection version of the aircraft code sort. Each indexer assignment
    ''' raises a Replace change notification, so every swap raises two, and bound views see the
    ''' reordering step by step.
    ''' </summary>
    Public Sub Aircraft_ByCode(ByVal inLow As Integer, _
                               ByVal inHi As Integer, _
                               ByRef acft As ObservableCollection(Of DataContainers.fltinfo.aircraft_information))
        If acft.Count <= 0 Then Exit Sub

        Dim pivot As New DataContainers.fltinfo.aircraft_information
        Dim low As Long
        Dim high As Long
        Dim tmp As New DataContainers.fltinfo.aircraft_information

        low = inLow
        high = inHi

        pivot = acft((inLow + inHi) \ 2)

        While (low <= high)

            ' The loop uses the same bounded left scan as the List version, reading through the
            ' collection's indexer.
            While ((StrComp(pivot.code, acft(CInt(low)).code) = 1) And low < inHi)
                low += 1
            End While

            While ((StrComp(acft(CInt(high)).code, pivot.code) = 1) And high > inLow)
                high -= 1
            End While

            If (low <= high) Then
                tmp = acft(CInt(low))
                acft(CInt(low)) = acft(CInt(high))
                acft(CInt(high)) = tmp
                low += 1
                high -= 1
            End If
        End While

        If (inLow < high) Then
            Aircraft_ByCode(inLow, CInt(high), acft)
        End If

        If (low < inHi) Then
            Aircraft_ByCode(CInt(low), inHi, acft)
        End If
    End Sub

    ''' <summary>
    ''' This is the ObservableCollection version of the airline code sort. As with the aircraft
    ''' overload, each swap raises two Replace notifications.
    ''' </summary>
    Public Sub Airlines_ByCode(ByVal inLow As Integer, _
                               ByVal inHi As Integer, _
                               ByRef air As ObservableCollection(Of DataContainers.fltinfo.airline_information))
        If air.Count <= 0 Then Exit Sub

        Dim pivot As New DataContainers.fltinfo.airline_information
        Dim low As Long
        Dim high As Long
        Dim tmp As New DataContainers.fltinfo.airline_information

        low = inLow
        high = inHi

        pivot = air((inLow + inHi) \ 2)

        While (low <= high)

            ' The loop uses the same bounded left scan as the List version, reading through the
            ' collection's indexer.
            While ((StrComp(pivot.code, air(CInt(low)).code) = 1) And low < inHi)
                low += 1
            End While

            While ((StrComp(air(CInt(high)).code, pivot.code) = 1) And high > inLow)
                high -= 1
            End While

            If (low <= high) Then
                tmp = air(CInt(low))
                air(CInt(low)) = air(CInt(high))
                air(CInt(high)) = tmp
                low += 1
                high -= 1
            End If
        End While

        If (inLow < high) Then
            Airlines_ByCode(inLow, CInt(high), air)
        End If

        If (low < inHi) Then
            Airlines_ByCode(CInt(low), inHi, air)
        End If
    End Sub

    ''' <summary>
    ''' Orders aircraft in an ObservableCollection by name rather than code, using the same StrComp
    ''' ordering.
    ''' </summary>
    Public Sub Aircraft_ByName(ByVal inLow As Integer, _
                               ByVal inHi As Integer, _
                               ByRef acft As ObservableCollection(Of DataContainers.fltinfo.aircraft_information))
        If acft.Count <= 0 Then Exit Sub

        Dim pivot As New DataContainers.fltinfo.aircraft_information
        Dim low As Long
        Dim high As Long
        Dim tmp As New DataContainers.fltinfo.aircraft_information

        low = inLow
        high = inHi

        ' This extra guard returns at once when the requested range ends below index 0, even if
        ' the collection holds items, so no pivot is read.
        If inHi < 0 Then Exit Sub

        pivot = acft((inLow + inHi) \ 2)

        While (low <= high)

            ' Names are compared with StrComp under binary ordering, so case and character codes
            ' decide the order.
            While ((StrComp(pivot.name, acft(CInt(low)).name) = 1) And low < inHi)
                low += 1
            End While

            While ((StrComp(acft(CInt(high)).name, pivot.name) = 1) And high > inLow)
                high -= 1
            End While

            If (low <= high) Then
                tmp = acft(CInt(low))
                acft(CInt(low)) = acft(CInt(high))
                acft(CInt(high)) = tmp
                low += 1
                high -= 1
            End If
        End While

        If (inLow < high) Then
            Aircraft_ByName(inLow, CInt(high), acft)
        End If

        If (low < inHi) Then
            Aircraft_ByName(CInt(low), inHi, acft)
        End If
    End Sub

    ''' <summary>
    ''' Orders airlines in an ObservableCollection by name, using the same steps as Aircraft_ByName.
    ''' </summary>
    Public Sub Airlines_ByName(ByVal inLow As Integer, _
                               ByVal inHi As Integer, _
                               ByRef air As ObservableCollection(Of DataContainers.fltinfo.airline_information))
        If air.Count <= 0 Then Exit Sub

        Dim pivot As New DataContainers.fltinfo.airline_information
        Dim low As Long
        Dim high As Long
        Dim tmp As New DataContainers.fltinfo.airline_information

        low = inLow
        high = inHi

        ' As in Aircraft_ByName, a range ending below 0 returns before the pivot is read.
        If inHi < 0 Then Exit Sub

        pivot = air((inLow + inHi) \ 2)

        While (low <= high)

            ' The scan stops at the first name that is not below the pivot's name.
            While ((StrComp(pivot.name, air(CInt(low)).name) = 1) And low < inHi)
                low += 1
            End While

            While ((StrComp(air(CInt(high)).name, pivot.name) = 1) And high > inLow)
                high -= 1
            End While

            If (low <= high) Then
                tmp = air(CInt(low))
                air(CInt(low)) = air(CInt(high))
                air(CInt(high)) = tmp
                low += 1
                high -= 1
            End If
        End While

        If (inLow < high) Then
            Airlines_ByName(inLow, CInt(high), air)
        End If

        If (low < inHi) Then
            Airlines_ByName(CInt(low), inHi, air)
        End If
    End Sub

    ''' <summary>
    ''' Orders flight schedule entries by acftID, grouping every leg of the same aircraft into one
    ''' contiguous run.
    ''' </summary>
    Public Sub ScheduleByAcftID(ByVal inLow As Integer, _
                                ByVal inHi As Integer, _
                                ByRef sortData As List(Of DataContainers.fltinfo.flight_schedule))
        If sortData.Count <= 0 Then Exit Sub

        Dim pivot As DataContainers.fltinfo.flight_schedule
        Dim low As Integer
        Dim high As Integer

        low = inLow
        high = inHi

        pivot = sortData((inLow + inHi) \ 2)

        While (low <= high)

            ' The scan stops at the first acftID not below the pivot's, so equal IDs are swapped
            ' across both sides.
            While ((pivot.acftID > sortData(low).acftID) And low < inHi)
                low += 1
            End While

            While ((sortData(high).acftID > pivot.acftID) And high > inLow)
                high -= 1
            End While

            If (low <= high) Then
                Dim tmp As DataContainers.fltinfo.flight_schedule
                tmp = sortData(low)
                sortData(low) = sortData(high)
                sortData(high) = tmp
                low += 1
                high -= 1
            End If
        End While

        If (inLow < high) Then
            ScheduleByAcftID(inLow, high, sortData)
        End If

        If (low < inHi) Then
            ScheduleByAcftID(low, inHi, sortData)
        End If
    End Sub

    ''' <summary>
    ''' Orders flight schedule entries by dZulu, using the "&gt;" operator of that field's type.
    ''' </summary>
    Public Sub ScheduleByDepartureZulu(ByVal inLow As Integer, _
                                       ByVal inHi As Integer, _
                                       ByRef sortData As List(Of DataContainers.fltinfo.flight_schedule))
        If sortData.Count <= 0 Then Exit Sub

        Dim pivot As DataContainers.fltinfo.flight_schedule
        Dim low As Integer
        Dim high As Integer

        low = inLow
        high = inHi

        pivot = sortData((inLow + inHi) \ 2)

        While (low <= high)

            ' This uses the same bounded scan as FlightByLocal, keyed on dZulu instead of dLocal.
            While ((pivot.dZulu > sortData(low).dZulu) And low < inHi)
                low += 1
            End While

            While ((sortData(high).dZulu > pivot.dZulu) And high > inLow)
                high -= 1
            End While

            If (low <= high) Then
                Dim tmp As DataContainers.fltinfo.flight_schedule
                tmp = sortData(low)
                sortData(low) = sortData(high)
                sortData(high) = tmp
                low += 1
                high -= 1
            End If
        End While

        If (inLow < high) Then
            ScheduleByDepartureZulu(inLow, high, sortData)
        End If

        If (low < inHi) Then
            ScheduleByDepartureZulu(low, inHi, sortData)
        End If
    End Sub

#End Region

#Region "utlGlobal"

    ''' <summary>
    ''' Orders countries by iso, the field CountryByISO in SearchRoutines binary-searches with
    ''' StrComp.
    ''' </summary>
    Public Sub CountryByISO(ByVal inLow As Integer, _
                            ByVal inHi As Integer, _
                            ByRef sortData As List(Of DataContainers.utlGlobal.country_information))
        If sortData.Count <= 0 Then Exit Sub

        Dim pivot As DataContainers.utlGlobal.country_information
        Dim low As Integer
        Dim high As Integer

        low = inLow
        high = inHi

        pivot = sortData((inLow + inHi) \ 2)

        While (low <= high)

            ' Strings are compared with ">", which under Option Compare Binary orders them the
            ' same way as StrComp's default binary comparison.
            While ((pivot.iso > sortData(low).iso) And low < inHi)
                low += 1
            End While

            While ((sortData(high).iso > pivot.iso) And high > inLow)
                high -= 1
            End While

            If (low <= high) Then
                Dim tmp As DataContainers.utlGlobal.country_information
                tmp = sortData(low)
                sortData(low) = sortData(high)
                sortData(high) = tmp
                low += 1
                high -= 1
            End If
        End While

        ' The recursion splits each part again, so the final list is ascending by iso across the
        ' whole range passed in.
        If (inLow < high) Then
            CountryByISO(inLow, high, sortData)
        End If

        If (low < inHi) Then
            CountryByISO(low, inHi, sortData)
        End If
    End Sub

    ''' <summary>
    ''' Orders fallback entries by code, using StrComp like the other code sorts.
    ''' </summary>
    Public Sub Fallbacks_ByCode(ByVal inLow As Integer, _
                                ByVal inHi As Integer, _
                                ByRef sortData As List(Of DataContainers.utlGlobal.fallback_information))
        If sortData.Count <= 0 Then Exit Sub

        Dim pivot As New DataContainers.utlGlobal.fallback_information
        Dim low As Long
        Dim high As Long
        Dim tmp As New DataContainers.utlGlobal.fallback_information

        low = inLow
        high = inHi

        pivot = sortData((inLow + inHi) \ 2)

        While (low <= high)

            ' The scan stops at the first code that is not below the pivot's code.
            While ((StrComp(pivot.code, sortData(CInt(low)).code) = 1) And low < inHi)
                low += 1
            End While

            While ((StrComp(sortData(CInt(high)).code, pivot.code) = 1) And high > inLow)
                high -= 1
            End While

            If (low <= high) Then
                tmp = sortData(CInt(low))
                sortData(CInt(low)) = sortData(CInt(high))
                sortData(CInt(high)) = tmp
                low += 1
                high -= 1
            End If
        End While

        ' Each recursive call works on a strictly smaller part of the range, so the calls always
        ' come to an end.
        If (inLow < high) Then
            Fallbacks_ByCode(inLow, CInt(high), sortData)
        End If

        If (low < inHi) Then
            Fallbacks_ByCode(CInt(low), inHi, sortData)
        End If
    End Sub

#End Region

End Module
End Namespace
