' Builds the simulation's fleet from the schedule and gives each aircraft a tail number.
' generate_tail_numbers groups the schedule's aircraft IDs by operator code and then by departure
' country, builds shuffled candidate tails from each group's rule strings, and records one claimed
' tail per aircraft in tails. It also removes from the schedule the flights of any operator or
' country whose rules cannot cover its aircraft. create_simAircraft then splits the schedule into
' per-aircraft flight groups, builds a simAircraft for each, and drops any that are invalid or
' lack a tail number or repaint. Each aircraft's tail is looked up by ID in tails, so with an
' empty tails list every aircraft is dropped.
Imports DataContainers
Imports DataContainers.fltinfo
Imports utlActiveSimulator.search

Partial Public Class utlActiveSimulator
    Inherits PropertyChange

#Region "BuildAircraftRoutines"


    '''<summary>Create the collection of simAircraft that will be used in the simulation.</summary>
    Private Sub create_simAircraft()
        ' Grouping below relies on the flights of one aircraft ID sitting next to each other in
        ' sched.flight. A new group starts whenever the ID differs from the previous valid
        ' flight's, so an ID that reappears later yields a second group.
        aircraft.Clear()

        Dim repaint As String
        Dim last_id As Integer
        Dim thisTail As String
        Dim tailID As Integer = 30
        Dim repaintID As Integer
        Dim maint_id As Integer
        Dim totalMaint As Integer
        Dim maint_pct As List(Of Integer)

        last_id = Integer.MinValue
        maint_pct = create_percentage_list()
        repaintID = 19
        Dim uniqueAircraft As New unique_aircraft
        maint_id = 0
        totalMaint = 0

        For Each item In sched.flight
            If item.acftID >= 0 Then
                If item.acftID <> last_id Then
                    ' The counters step on each change of ID: tailID runs 0 to 30 and wraps,
                    ' repaintID runs 0 to 19 (the 20 indexes of maint_pct), and totalMaint runs 1
                    ' to 99 then 0. They step before the finished group is built below, so that
                    ' group receives this step's values. The first change gives 0, 0 and 1, and
                    ' the group closed at the second change gets 1, 1 and 2.
                    tailID = IIf(tailID >= 30, 0, tailID + 1)
                    repaintID = IIf(repaintID >= 19, 0, repaintID + 1)
                    totalMaint = IIf(totalMaint >= 99, 0, totalMaint + 1)
                    maint_id = maintenanceList(totalMaint)
                    last_id = item.acftID

                    ' The previous group is finished here. The first pass sees the empty starting
                    ' group and adds nothing; the last group is finished after the loop.
                    If uniqueAircraft.flights.Count > 0 Then
                        ' The group is ordered with ScheduleByDepartureZulu over its whole index
                        ' range before the aircraft is built, so the First flight used for the
                        ' repaint lookup below is taken from the sorted order.
                        sort.ascending.SortRoutines.ScheduleByDepartureZulu(0, uniqueAircraft.flights.Count - 1, uniqueAircraft.flights)
                        aircraft.Add(New simAircraft(uniqueAircraft, info, tailID, maint_pct(repaintID), maint_id, maintenanceMax, simRandom))
                    End If
                    ' The new group takes the ID that triggered the change together with that
                    ' flight as its first entry.
                    uniqueAircraft = New unique_aircraft With {.acftID = last_id}
                    uniqueAircraft.flights.Add(item.Clone)
                Else
                    uniqueAircraft.flights.Add(item.Clone)
                End If
            End If
        Next
        ' The last group is built with the counter values left from the final change, the same
        ' ones the group before it received.
        If uniqueAircraft.flights.Count > 0 Then
            sort.ascending.SortRoutines.ScheduleByDepartureZulu(0, uniqueAircraft.flights.Count - 1, uniqueAircraft.flights)
            aircraft.Add(New simAircraft(uniqueAircraft, info, tailID, maint_pct(repaintID), maint_id, maintenanceMax, simRandom))
        End If

        ' An aircraft whose data are incomplete (INVALID) has no usable times and is dropped.
        aircraft.RemoveAll(Function(x) x.acftID < 0 OrElse x.status = flight_phase.INVALID)


        ' Aircraft without a tail are only marked destroyed here and removed after the loop, since
        ' removing from a List inside For Each over it would throw.
        For Each item In aircraft
            thisTail = SearchRoutines.TailNumberByID(tails, item.acftID)
            If thisTail <> String.Empty Then
                item.tailNumber = thisTail
            Else
                item.status = flight_phase.destroyed
            End If
        Next
        aircraft.RemoveAll(Function(x) x.status = flight_phase.destroyed)

        For Each line In aircraft
            ' The repaint is chosen from the first flight's cCode, oCode and eCode; with no match,
            ' the aircraft is marked and removed in the same way.
            repaint = retrieve_repaint(line.flights.First.cCode, line.flights.First.oCode, line.flights.First.eCode)
            If repaint <> String.Empty Then
                line.repaint = repaint
            Else
                line.status = flight_phase.destroyed
            End If
        Next
        aircraft.RemoveAll(Function(x) x.status = flight_phase.destroyed)

    End Sub
    ''' <summary>
    ''' Returns the 20 values 5, 10, ... 100 after passing them through RandomizePercentage.
    ''' create_simAircraft indexes this list with repaintID, whose range 0 to 19 matches these 20
    ''' entries.
    ''' </summary>
    Private Function create_percentage_list() As List(Of Integer)
        Dim lst As New List(Of Integer)
        Dim baseValue As Integer = 5

        ' The test sits at the end of the loop, so 5 is added before the first check and 100 is
        ' the last value added.
        Do
            lst.Add(baseValue)
            baseValue += 5
        Loop While baseValue <= 100
        RandomizePercentage(lst)

        Return lst
    End Function

#End Region

#Region "BuildTailNumbers"
    ''' <summary>
    ''' Fills tails with aircraft ID and tail number pairs in two passes, first by operator code and
    ''' then by departure country. Both passes share usedTails, so no tail string is handed out
    ''' twice, though an aircraft can get entries from both passes. Codes or countries whose rules
    ''' cannot cover their aircraft are collected, and all their flights are removed from the
    ''' schedule at the end.
    ''' </summary>
    Private Sub generate_tail_numbers()
        Dim missing_tails As New List(Of String)
        Dim missing_countries As New List(Of String)
        Dim missingAirline As New List(Of String)
        Dim usedTails As New Dictionary(Of String, String)
        Dim currentTail As String
        Dim currentISO As String
        Dim tailID As Integer
        Dim tailIdx As Integer
        Dim startPoint, endPoint As Integer
        Dim countryTails, airlineTails As List(Of String)
        Dim airline As airline_information
        Dim country As utlGlobal.country_information
        Dim tailsReq As Integer

        If sched.flight.Count > 0 Then
            currentTail = String.Empty
            startPoint = -1
            endPoint = -1
            tails.Clear()
            ' Each aircraft ID and operator code pair is ordered by code, so the aircraft of one
            ' operator form a consecutive run. The loop below finds where each run ends by
            ' watching for a change of code.
            Dim rslt = (From item In sched.flight
                        Where item.acftID >= 0
                        Select item.acftID, item.oCode).OrderBy(Function(x) x.oCode).Distinct.ToList

            If Not IsNothing(rslt) Then
                For i As Integer = 0 To rslt.Count - 1
                    ' A run is closed only when the next code appears; the first row just opens a
                    ' run. The final run has no following code and is handled after the loop.
                    If rslt(i).oCode <> currentTail Then
                        If startPoint = -1 Then
                            startPoint = i
                            currentTail = rslt(i).oCode
                        Else
                            endPoint = i - 1
                            ' tailsReq is the run length; for example, rows 4 to 6 give 3
                            ' aircraft.
                            tailsReq = endPoint - startPoint + 1
                            airline = SearchRoutines.AirlineByCode(info.airlines, currentTail)
                            airlineTails = create_tail_bucket(airline, tailsReq)
                            ' The bucket is built for twice the request, so being shorter than the
                            ' request itself means the rules yield fewer combinations than the
                            ' operator has aircraft. The code is then recorded and no tails are
                            ' assigned for that run.
                            If tailsReq > airlineTails.Count Then
                                missing_tails.Add(currentTail)
                                missingAirline.Add(airline.name)
                                currentTail = rslt(i).oCode
                                startPoint = i
                                endPoint = -1
                            Else
                                tailID = 0
                                For idx As Integer = startPoint To endPoint
                                    ' tailID is only a search start. retrieve_available_tail skips
                                    ' tails already claimed by any operator or country, and each
                                    ' success moves the start on by one.
                                    tailIdx = retrieve_available_tail(airlineTails, tailID, usedTails)
                                    If tailIdx >= 0 Then
                                        tailID += 1
                                        tails.Add(New tail_number_values With {.acftID = rslt(idx).acftID, .tailNumber = airlineTails(tailIdx)})
                                    ElseIf airlineTails.Count >= tailsReq * 2 Then
                                        ' A bucket shorter than it asked for already holds every
                                        ' tail the rules allow, so then the aircraft gets none.
                                        tailsReq = tailsReq * 2
                                        ' The rebuilt bucket is reshuffled and may contain tails
                                        ' already claimed, which the search skips. Lowering idx
                                        ' makes Next revisit the same aircraft: idx 5 becomes 4,
                                        ' and Next brings it back to 5.
                                        airlineTails = create_tail_bucket(airline, tailsReq)
                                        tailID = 0
                                        idx -= 1
                                    End If
                                Next idx
                                currentTail = rslt(i).oCode
                                startPoint = i
                                endPoint = -1
                            End If

                        End If
                    End If
                Next
                ' startPoint stays -1 only when no flight has a valid aircraft ID.
                If startPoint >= 0 Then
                    ' The final run spans from its start to the end of the list; for example, a
                    ' start of 7 in 10 rows gives 3 aircraft.
                    tailsReq = rslt.Count - startPoint
                    airline = SearchRoutines.AirlineByCode(info.airlines, currentTail)
                    airlineTails = create_tail_bucket(airline, tailsReq)
                    ' The last run follows the same rule as the others: rules that cannot cover the
                    ' fleet record the code for removal.
                    If tailsReq > airlineTails.Count Then
                        missing_tails.Add(currentTail)
                        missingAirline.Add(airline.name)
                    Else
                        tailID = 0
                        For idx As Integer = startPoint To rslt.Count - 1
                            tailIdx = retrieve_available_tail(airlineTails, tailID, usedTails)
                            If tailIdx >= 0 Then
                                tailID += 1
                                tails.Add(New tail_number_values With {.acftID = rslt(idx).acftID, .tailNumber = airlineTails(tailIdx)})
                            ElseIf airlineTails.Count >= tailsReq * 2 Then
                                tailsReq = tailsReq * 2
                                airlineTails = create_tail_bucket(airline, tailsReq)
                                tailID = 0
                                idx -= 1
                            End If
                        Next
                    End If
                End If

            End If
            ' The second pass repeats the grouping by departure country code, so an aircraft that
            ' departs from several countries appears in several runs.
            Dim rslt2 = (From item In sched.flight
                         Where item.acftID >= 0
                         Select item.acftID, item.dep_iso).OrderBy(Function(x) x.dep_iso).Distinct.ToList


            If Not IsNothing(rslt2) Then
                currentISO = String.Empty
                startPoint = -1
                endPoint = -1


                For i As Integer = 0 To rslt2.Count - 1
                    If rslt2(i).dep_iso <> currentISO Then
                        If startPoint = -1 Then
                            startPoint = i
                            currentISO = rslt2(i).dep_iso
                        Else
                            endPoint = i - 1
                            tailsReq = endPoint - startPoint + 1
                            country = SearchRoutines.CountryByISO(info.country_rules, currentISO)

                            countryTails = create_tail_bucket(country, tailsReq)
                            tailID = 0
                            For idx As Integer = startPoint To endPoint
                                tailIdx = retrieve_available_tail(countryTails, tailID, usedTails)
                                If tailIdx >= 0 Then
                                    tailID += 1
                                    tails.Add(New tail_number_values With {.acftID = rslt2(idx).acftID, .tailNumber = countryTails(tailIdx)})
                                Else
                                    ' On failure, the start index moves up one and the same
                                    ' aircraft is retried; once the start reaches the last index,
                                    ' the request is doubled instead. With an empty bucket, 0 < -1
                                    ' fails at once, the rebuilt bucket is still empty, and the
                                    ' country is recorded.
                                    If tailID < countryTails.Count - 1 Then
                                        tailID += 1
                                        idx -= 1
                                    Else
                                        Dim temp_tails As Integer = countryTails.Count
                                        tailsReq = tailsReq * 2
                                        countryTails = create_tail_bucket(country, tailsReq)
                                        ' An unchanged size after doubling means the rules give no
                                        ' further combinations, so the country is recorded and the
                                        ' rest of its run is skipped. Tails already added for this
                                        ' run stay in the list, and the reset startPoint is
                                        ' overwritten just after the loop exits.
                                        If countryTails.Count = temp_tails Then
                                            missing_countries.Add(currentISO)
                                            startPoint = -1
                                            endPoint = -1
                                            Exit For
                                        Else
                                            tailID = 0
                                            idx -= 1
                                        End If

                                    End If
                                End If
                            Next idx

                            currentISO = rslt2(i).dep_iso
                            startPoint = i
                            endPoint = -1
                        End If
                    End If
                Next
                ' currentISO stays empty only when no run was opened. The final country run uses
                ' the operator-style retry, so an aircraft the bucket cannot serve simply gets no
                ' entry.
                If currentISO <> String.Empty Then
                    tailsReq = rslt2.Count - startPoint
                    country = SearchRoutines.CountryByISO(info.country_rules, currentISO)
                    countryTails = create_tail_bucket(country, tailsReq)
                    tailID = 0
                    For idx As Integer = startPoint To rslt2.Count - 1
                        tailIdx = retrieve_available_tail(countryTails, tailID, usedTails)
                        If tailIdx >= 0 Then
                            tailID += 1
                            tails.Add(New tail_number_values With {.acftID = rslt2(idx).acftID, .tailNumber = countryTails(tailIdx)})
                        ElseIf countryTails.Count >= tailsReq * 2 Then
                            tailsReq = tailsReq * 2
                            countryTails = create_tail_bucket(country, tailsReq)
                            tailID = 0
                            idx -= 1
                        End If
                    Next
                End If
            End If
        End If
        ' Entries from both passes are merged into aircraft ID order.
        If tails.Count > 0 Then sort.ascending.SortRoutines.TailNumbersByAircraftID(0, tails.Count - 1, tails)

        ' Removal happens after all tails are built, so entries in tails can refer to aircraft
        ' whose flights are removed here.
        If missing_tails.Count > 0 Then
            For Each ln In missing_tails
                Dim tmpLine = ln
                ' Every flight of a recorded operator code is removed from the schedule.
                sched.flight.RemoveAll(Function(x) x.oCode = tmpLine)
            Next
        End If
        If missing_countries.Count > 0 Then
            For Each ln In missing_countries
                Dim tmpLine = ln
                sched.flight.RemoveAll(Function(x) x.dep_iso = tmpLine)
            Next
        End If

    End Sub


    '''<summary>Generates an unused tail based on the starting point.</summary> 
    '''<param name="tailBucket">List of tail numbers available to use.</param>
    '''<param name="idx">Starting point.</param> 
    '''<returns>Index to the tailbucket of the returned value or a -1 if no tail available.</returns>
    Private Function retrieve_available_tail(ByRef tailBucket As List(Of String), ByVal idx As Integer, _
                                             ByRef usedTails As Dictionary(Of String, String)) As Integer
        Dim testTail As String
        ' A start at or past the end returns -1 at once. Otherwise the first unused tail from the
        ' start onward is added to usedTails before its index is returned, so every returned tail
        ' is already claimed. For example, with bucket {A,B,C}, A used and start 0, B is claimed
        ' and 1 is returned.
        If idx < tailBucket.Count Then
            For i As Integer = idx To tailBucket.Count - 1
                Dim bucketline As String = tailBucket(i)
                testTail = String.Empty
                If usedTails.TryGetValue(bucketline, testTail) = False Then
                    usedTails.Add(bucketline, bucketline)
                    Return i
                End If
            Next
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Asks the ordered builder for twice the request, then shuffles in a Fisher–Yates pass. Each
    ''' position i swaps with a random position from i to the end; Next's upper bound is exclusive,
    ''' hence maxIDX + 1. An empty bucket leaves the loop unrun.
    ''' </summary>
    Private Function create_tail_bucket(ByVal ai As airline_information, ByVal req As Integer) As List(Of String)
        Dim newBucket As List(Of String) = create_tail_bucket_ordered(ai, req * 2)
        Dim rnd As New Random
        Dim tmpString As String
        Dim maxIDX As Integer = newBucket.Count - 1
        Dim rndidx As Integer

        For i As Integer = 0 To maxIDX
            rndidx = rnd.Next(i, maxIDX + 1)
            tmpString = newBucket(rndidx)
            newBucket(rndidx) = newBucket(i)
            newBucket(i) = tmpString
        Next

        Return newBucket
    End Function

    ''' <summary>
    ''' Uses the same doubling and shuffle as the airline overload, built from the country's rules.
    ''' </summary>
    Private Function create_tail_bucket(ByVal ci As utlGlobal.country_information, ByVal req As Integer) As List(Of String)
        Dim newBucket As List(Of String) = create_tail_bucket_ordered(ci, req * 2)
        Dim rnd As New Random
        Dim tmpString As String
        Dim maxIDX As Integer = newBucket.Count - 1
        Dim rndidx As Integer

        For i As Integer = 0 To maxIDX
            rndidx = rnd.Next(i, maxIDX + 1)
            tmpString = newBucket(rndidx)
            newBucket(rndidx) = newBucket(i)
            newBucket(i) = tmpString
        Next

        Return newBucket
    End Function

    ''' <summary>
    ''' Each rule string supplies the choices for one position of the tail, with options separated
    ''' by colons. Each option is a literal, a numeric range written low-high that adds each integer
    ''' as text, or any other range that adds each character between the two codes. For example, the
    ''' rule "A-C:X" gives A, B, C and X.
    ''' </summary>
    Private Function create_tail_bucket_ordered(ByVal ai As airline_information, ByVal req As Integer) As List(Of String)
        Dim bucket As New List(Of String)
        Dim bankList As New List(Of List(Of String))
        Dim tmpbank As List(Of String)

        For Each rule In ai.rules
            tmpbank = New List(Of String)
            Dim opts() As String = rule.Split(":")
            If opts.Count > 0 Then
                For Each item In opts
                    ' InStr returns the 1-based position of the first hyphen, or 0 when there is
                    ' none, so any positive value marks a range.
                    Dim length As Integer = InStr(1, item, "-", CompareMethod.Text)
                    If length > 0 Then
                        Dim rngs() As String = item.Split("-")
                        ' When both ends are numeric, "1-3" gives "1", "2" and "3"; otherwise the
                        ' first character of each trimmed end sets a range of character codes.
                        If IsNumeric(rngs(0)) And IsNumeric(rngs(1)) Then
                            Dim low As Integer = CInt(rngs(0))
                            Dim high As Integer = CInt(rngs(1))
                            For i As Integer = low To high
                                tmpbank.Add(i.ToString)
                            Next
                        Else
                            Dim low As Integer = Asc(Trim(rngs(0)))
                            Dim high As Integer = Asc(Trim(rngs(1)))
                            For i As Integer = low To high
                                tmpbank.Add(Chr(i))
                            Next
                        End If
                    Else
                        tmpbank.Add(item)
                    End If
                Next
            End If
            ' Each bank is passed through RandomizeStringList before the banks are combined.
            RandomizeStringList(tmpbank)
            bankList.Add(tmpbank)
        Next

        ' Tails are the concatenated products of the banks in rule order, for one to six rules;
        ' any other count matches no case and returns an empty bucket. The size check follows the
        ' innermost loop, so the bucket can pass req by less than one innermost bank. For example,
        ' banks {N},{1,2,3},{A,B} with req 4 give N1A and N1B (2), then N2A and N2B (4), and
        ' return.
        Select Case bankList.Count
            Case 1
                For Each lv1 In bankList(0)
                    Dim newline As String = lv1
                    bucket.Add(newline)
                    If bucket.Count >= req Then Return bucket
                Next
            Case 2
                For Each lv1 In bankList(0)
                    For Each lv2 In bankList(1)
                        Dim newline As String = lv1 & lv2
                        bucket.Add(newline)
                    Next
                    If bucket.Count >= req Then Return bucket
                Next
            Case 3
                For Each lv1 In bankList(0)
                    For Each lv2 In bankList(1)
                        For Each lv3 In bankList(2)
                            Dim newline As String = lv1 & lv2 & lv3
                            bucket.Add(newline)
                        Next
                        If bucket.Count >= req Then Return bucket
                    Next
                Next
            Case 4
                For Each lv1 In bankList(0)
                    For Each lv2 In bankList(1)
                        For Each lv3 In bankList(2)
                            For Each lv4 In bankList(3)
                                Dim newline As String = lv1 & lv2 & lv3 & lv4
                                bucket.Add(newline)
                            Next
                            If bucket.Count >= req Then Return bucket
                        Next
                    Next
                Next
            Case 5
                For Each lv1 In bankList(0)
                    For Each lv2 In bankList(1)
                        For Each lv3 In bankList(2)
                            For Each lv4 In bankList(3)
                                For Each lv5 In bankList(4)
                                    Dim newline As String = lv1 & lv2 & lv3 & lv4 & lv5
                                    bucket.Add(newline)
                                Next
                                If bucket.Count >= req Then Return bucket
                            Next
                        Next
                    Next
                Next
            Case 6
                For Each lv1 In bankList(0)
                    For Each lv2 In bankList(1)
                        For Each lv3 In bankList(2)
                            For Each lv4 In bankList(3)
                                For Each lv5 In bankList(4)
                                    For Each lv6 In bankList(5)
                                        Dim newline As String = lv1 & lv2 & lv3 & lv4 & lv5 & lv6
                                        bucket.Add(newline)
                                    Next
                                    If bucket.Count >= req Then Return bucket
                                Next
                            Next
                        Next
                    Next
                Next
        End Select

        ' Reached only when no case matched or every combination was added without reaching req,
        ' so the bucket then holds fewer than req tails.
        Return bucket

    End Function


#End Region


End Class
