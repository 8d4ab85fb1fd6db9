' Assigns tail numbers to the aircraft in the schedule and gives each aircraft a traffic-density
' percentage. generate_tail_numbers groups aircraft first by airline code and then by departure
' country code. For each group it builds a shuffled bucket of candidate tails from that airline's
' or country's rules, using create_tail_bucket and create_tail_bucket_ordered, and hands the tails
' out through retrieve_available_tail. One dictionary of used tails is shared by every group in
' both passes, so no tail string is handed out twice in one call. assign_traffic_density works on
' its own: it reorders sched.flight by aircraft and gives every flight of an aircraft the same
' percentage.
Imports NodaTime
Imports NodaTime.TimeZones
Imports NodaTime.Calendars
Imports DataContainers
Imports utlSimulator.search
Imports utlSimulator.sort.ascending

Partial Public Class utlSimulator
    Inherits PropertyChange

    ''' <summary>
    ''' Rebuilds tails from scratch as a list of aircraft ID and tail number pairs, and leaves out
    ''' flights whose acftID is negative. Both passes add entries, so an aircraft can get one tail
    ''' from its airline group and another from its departure-country group. The list is sorted by
    ''' aircraft ID at the end.
    ''' </summary>
    Private Sub generate_tail_numbers()
        ' Keyed by tail string and kept for the whole call, so tails taken in the airline pass are
        ' skipped in the country pass.
        Dim singleUse As New Dictionary(Of String, String)
        If sched.flight.Count > 0 Then
            Dim lastAir As String = String.Empty
            Dim minRow As Integer = -1
            Dim maxRow As Integer = -1

            'group by tails
            tails.Clear()
            ' Distinct aircraft and airline pairs ordered by airline code, so each airline's
            ' aircraft form one contiguous run of rows from minRow to maxRow.
            Dim allAir = (From a In sched.flight Where a.acftID >= 0 Select a.acftID, a.oCode Order By oCode).Distinct.ToList
            If Not allAir Is Nothing Then
                For r = 0 To allAir.Count - 1
                    ' A run is only processed when the next code starts, so the row that ends a
                    ' run belongs to the following group; the final run is handled after the loop.
                    If allAir(r).oCode <> lastAir Then
                        If minRow = -1 Then
                            'first time
                            minRow = r
                            lastAir = allAir(r).oCode
                        Else
                            maxRow = r - 1
                            ' Example: a run over rows 3 to 6 gives maxRow 6, minRow 3 and
                            ' dispTotal 4.
                            Dim dispTotal As Integer = maxRow - minRow + 1
                            Dim airInfo = SearchRoutines.AirlineByCode(info.airlines, lastAir)
                            Dim tailBucket = create_tail_bucket(airInfo, dispTotal)
                            'now assign tail numbers
                            Dim reqCntr As Integer = 0
                            For s = minRow To maxRow
                                ' reqCntr counts successes, not the index that was found, so the
                                ' next scan can start before the last hit; entries already taken
                                ' are then skipped through singleUse.
                                Dim gotIt = retrieve_available_tail(tailBucket, reqCntr, singleUse)
                                If gotIt >= 0 Then
                                    reqCntr = reqCntr + 1
                                    tails.Add(New fltinfo.tail_number_values With {.acftID = allAir(s).acftID, .tailNumber = tailBucket(gotIt)})
                                ElseIf tailBucket.Count >= dispTotal * 2 Then
                                    ' A bucket shorter than it asked for already holds every
                                    ' combination, so then no rebuild is tried and the aircraft
                                    ' gets no tail here.
                                    ' The size is doubled here and again inside
                                    ' create_tail_bucket: a group of 4 first asks for 8 entries,
                                    ' and after a miss for 16.
                                    dispTotal = dispTotal * 2
                                    tailBucket = create_tail_bucket(airInfo, dispTotal)
                                    reqCntr = 0
                                    ' Stepping back one makes the For loop retry the same aircraft
                                    ' against the new bucket, scanned from index 0; tails handed
                                    ' out from the old bucket stay in singleUse and are skipped.
                                    s = s - 1
                                End If
                            Next
                            ' The row that ended this run starts the next one.
                            lastAir = allAir(r).oCode
                            minRow = r
                            maxRow = -1
                        End If
                    End If
                Next

                'last record
                If minRow >= 0 Then
                    ' The final run goes from minRow to the last row; with 10 rows and minRow 7,
                    ' req is 3.
                    Dim req As Integer = allAir.Count - minRow
                    Dim lastAirInfo = SearchRoutines.AirlineByCode(info.airlines, lastAir)
                    Dim cntTb = create_tail_bucket(lastAirInfo, req)
                    Dim cntr As Integer = 0
                    For t = minRow To allAir.Count - 1
                        Dim gotOne = retrieve_available_tail(cntTb, cntr, singleUse)
                        If gotOne >= 0 Then
                            cntr = cntr + 1
                            tails.Add(New fltinfo.tail_number_values With {.acftID = allAir(t).acftID, .tailNumber = cntTb(gotOne)})
                        ElseIf cntTb.Count >= req * 2 Then
                            req = req * 2
                            cntTb = create_tail_bucket(lastAirInfo, req)
                            cntr = 0
                            t = t - 1
                        End If
                    Next
                End If
            End If

            ' Second pass: the same grouping and assignment, with departure country codes and
            ' country rules in place of airline codes and airline rules.
            Dim allISO = (From a In sched.flight Where a.acftID >= 0 Select a.acftID, a.dep_iso Order By dep_iso).Distinct.ToList
            If Not allISO Is Nothing Then
                lastAir = String.Empty
                minRow = -1
                maxRow = -1
                For r = 0 To allISO.Count - 1
                    If allISO(r).dep_iso <> lastAir Then
                        If minRow = -1 Then
                            'first time
                            minRow = r
                            lastAir = allISO(r).dep_iso
                        Else
                            maxRow = r - 1
                            Dim dispTotal As Integer = maxRow - minRow + 1
                            Dim ctryInfo = SearchRoutines.CountryByISO(info.country_rules, lastAir)
                            Dim tailBucket = create_tail_bucket(ctryInfo, dispTotal)
                            'now assign tail numbers
                            Dim reqCntr As Integer = 0
                            For s = minRow To maxRow
                                Dim gotIt = retrieve_available_tail(tailBucket, reqCntr, singleUse)
                                If gotIt >= 0 Then
                                    reqCntr = reqCntr + 1
                                    tails.Add(New fltinfo.tail_number_values With {.acftID = allISO(s).acftID, .tailNumber = tailBucket(gotIt)})
                                ElseIf tailBucket.Count >= dispTotal * 2 Then
                                    dispTotal = dispTotal * 2
                                    tailBucket = create_tail_bucket(ctryInfo, dispTotal)
                                    reqCntr = 0
                                    s = s - 1
                                End If
                            Next
                            lastAir = allISO(r).dep_iso
                            minRow = r
                            maxRow = -1
                        End If
                    End If
                Next

                'last record
                If lastAir <> String.Empty Then
                    ' Final country run, handled like the final airline run above.
                    Dim req As Integer = allISO.Count - minRow
                    Dim lastCtryInfo = SearchRoutines.CountryByISO(info.country_rules, lastAir)
                    Dim cntTb = create_tail_bucket(lastCtryInfo, req)
                    Dim cntr As Integer = 0
                    For t = minRow To allISO.Count - 1
                        Dim gotOne = retrieve_available_tail(cntTb, cntr, singleUse)
                        If gotOne >= 0 Then
                            cntr = cntr + 1
                            tails.Add(New fltinfo.tail_number_values With {.acftID = allISO(t).acftID, .tailNumber = cntTb(gotOne)})
                        ElseIf cntTb.Count >= req * 2 Then
                            req = req * 2
                            cntTb = create_tail_bucket(lastCtryInfo, req)
                            cntr = 0
                            t = t - 1
                        End If
                    Next
                End If
            End If
        End If

        'sort
        If tails.Count > 0 Then SortRoutines.TailNumbersByAircraftID(0, tails.Count - 1, tails)
    End Sub

    ''' <summary>
    ''' Asks for twice the requested number of ordered candidates for an airline, then shuffles them
    ''' in place with a Fisher-Yates pass. Each slot x swaps with a random slot from x to the end,
    ''' because Random.Next excludes its upper bound. The result can hold more than twice req, or
    ''' fewer once the rules run out of combinations.
    ''' </summary>
    Private Function create_tail_bucket(ai As fltinfo.airline_information, req As Integer) As List(Of String)
        Try
            Dim tails = create_tail_bucket_ordered(ai, req * 2)

            Dim rnd As New Random
            Dim iUb = tails.Count - 1
            For x = 0 To iUb
                Dim rndIdx = rnd.Next(x, iUb + 1)
                Dim tmp As String = tails(rndIdx)
                tails(rndIdx) = tails(x)
                tails(x) = tmp
            Next
            Return tails

        Catch ex As Exception
            Beep()
        End Try
        ' Any failure while building or shuffling beeps and returns an empty bucket.
        Return New List(Of String)
    End Function
    ''' <summary>
    ''' Country counterpart of the airline overload, with the same doubling and shuffle. Only a
    ''' missing country record is handled here; other exceptions reach the caller.
    ''' </summary>
    Private Function create_tail_bucket(ci As utlGlobal.country_information, req As Integer) As List(Of String)
        ' A missing country rule beeps and returns an empty bucket.
        If ci Is Nothing Then
            Beep()
            Return New List(Of String)
        End If
        Dim tails = create_tail_bucket_ordered(ci, req * 2)

        Dim rnd As New Random
        Dim iUb = tails.Count - 1
        For x = 0 To iUb
            Dim rndIdx = rnd.Next(x, iUb + 1)
            Dim tmp As String = tails(rndIdx)
            tails(rndIdx) = tails(x)
            tails(x) = tmp
        Next
        Return tails
    End Function
    ''' <summary>
    ''' Expands the airline's rules into tail strings. Each rule string is one position of the tail,
    ''' and its colon-separated parts each add values to that position's list. The tails join one
    ''' value from each position, in rule order. Example: rules "N" and "1-3" give positions [N] and
    ''' [1,2,3], and the tails N1, N2 and N3 in shuffled position order.
    ''' </summary>
    Private Function create_tail_bucket_ordered(ai As fltinfo.airline_information, req As Integer) As List(Of String)
        Dim bucket As New List(Of String)
        Dim seqs As New List(Of List(Of String))
        For Each s In ai.rules
            Dim seg As New List(Of String)
            Dim parts = s.Split(":"c)
            If parts.Count > 0 Then
                For Each p In parts
                    'handle q2 or q- or q
                    Dim q As String = p
                    ' An empty part stands for the whole A to Z letter range.
                    If p.Trim = String.Empty Then q = "A-Z"
                    Dim nDash = InStr(1, q, "-", CompareMethod.Text)
                    If nDash > 0 Then
                        Dim bnd = q.Split("-"c)
                        ' When both ends are numeric, every integer in between is added without
                        ' padding, so "8-10" gives "8", "9" and "10".
                        If IsNumeric(bnd(0)) And IsNumeric(bnd(1)) Then
                            Dim st = CInt(bnd(0))
                            Dim en = CInt(bnd(1))
                            For x = st To en
                                seg.Add(x.ToString)
                            Next
                        Else
                            ' Otherwise the first character of each trimmed end sets a
                            ' character-code range, so "A-C" gives "A", "B" and "C".
                            For x = Asc(Trim(bnd(0))) To Asc(Trim(bnd(1)))
                                seg.Add(CStr(Chr(x)))
                            Next
                        End If
                    Else
                        ' A part with no dash is added as one literal value.
                        seg.Add(q)
                    End If
                Next
            End If

            'randomize the elements
            RandomizeStringList(seg)
            seqs.Add(seg)
        Next


        'create the bucket
        Select Case seqs.Count
            ' Only one to six positions are handled; any other count falls through and returns an
            ' empty bucket.
            Case 1
                For Each a In seqs(0)
                    Dim tail As String = a
                    bucket.Add(tail)
                    If bucket.Count >= req Then Return bucket
                Next

            ' The size check sits outside the innermost loop, so a full pass over the last
            ' position is added before returning. With positions A-Z and 0-9 and req 8, the first
            ' letter alone adds 10 tails, and the bucket returns with 10.
            Case 2
                For Each a In seqs(0)
                    For Each b In seqs(1)
                        Dim tail As String = a & b
                        bucket.Add(tail)
                    Next
                    If bucket.Count >= req Then Return bucket
                Next

            Case 3
                For Each a In seqs(0)
                    For Each b In seqs(1)
                        For Each c In seqs(2)
                            Dim tail As String = a & b & c
                            bucket.Add(tail)
                        Next
                        If bucket.Count >= req Then Return bucket
                    Next
                Next

            Case 4
                For Each a In seqs(0)
                    For Each b In seqs(1)
                        For Each c In seqs(2)
                            For Each d In seqs(3)
                                Dim tail As String = a & b & c & d
                                bucket.Add(tail)
                            Next
                            If bucket.Count >= req Then Return bucket
                        Next
                    Next
                Next

            Case 5
                For Each a In seqs(0)
                    For Each b In seqs(1)
                        For Each c In seqs(2)
                            For Each d In seqs(3)
                                For Each e In seqs(4)
                                    Dim tail As String = a & b & c & d & e
                                    bucket.Add(tail)
                                Next
                                If bucket.Count >= req Then Return bucket
                            Next
                        Next
                    Next
                Next

            Case 6
                For Each a In seqs(0)
                    For Each b In seqs(1)
                        For Each c In seqs(2)
                            For Each d In seqs(3)
                                For Each e In seqs(4)
                                    For Each f In seqs(5)
                                        Dim tail As String = a & b & c & d & e & f
                                        bucket.Add(tail)
                                    Next
                                    If bucket.Count >= req Then Return bucket
                                Next
                            Next
                        Next
                    Next
                Next


        End Select

        ' Reached when every combination was generated without reaching req, or when the position
        ' count is outside 1 to 6. A bucket shorter than req therefore holds every tail the rules
        ' allow.
        Return bucket
    End Function
    ''' <summary>
    ''' Same expansion for a country's rules, except that an empty part is kept as an empty literal
    ''' rather than widened to A to Z.
    ''' </summary>
    Private Function create_tail_bucket_ordered(ci As utlGlobal.country_information, req As Integer) As List(Of String)
        Dim bucket As New List(Of String)
        Dim seqs As New List(Of List(Of String))
        For Each s In ci.rules
            Dim seg As New List(Of String)
            Dim parts = s.Split(":"c)
            If parts.Count > 0 Then
                For Each p In parts
                    'handle q2 or q- or q
                    Dim q As String = p
                    Dim nDash = InStr(1, q, "-", CompareMethod.Text)
                    If nDash > 0 Then
                        Dim bnd = q.Split("-"c)
                        If IsNumeric(bnd(0)) And IsNumeric(bnd(1)) Then
                            Dim st = CInt(bnd(0))
                            Dim en = CInt(bnd(1))
                            For x = st To en
                                seg.Add(x.ToString)
                            Next
                        Else
                            For x = Asc(Trim(bnd(0))) To Asc(Trim(bnd(1)))
                                seg.Add(CStr(Chr(x)))
                            Next
                        End If
                    Else
                        seg.Add(q)
                    End If
                Next
            End If

            'randomize the elements
            RandomizeStringList(seg)
            seqs.Add(seg)
        Next


        'create the bucket
        Select Case seqs.Count
            Case 1
                For Each a In seqs(0)
                    Dim tail As String = a
                    bucket.Add(tail)
                    If bucket.Count >= req Then Return bucket
                Next

            Case 2
                For Each a In seqs(0)
                    For Each b In seqs(1)
                        Dim tail As String = a & b
                        bucket.Add(tail)
                    Next
                    If bucket.Count >= req Then Return bucket
                Next

            Case 3
                For Each a In seqs(0)
                    For Each b In seqs(1)
                        For Each c In seqs(2)
                            Dim tail As String = a & b & c
                            bucket.Add(tail)
                        Next
                        If bucket.Count >= req Then Return bucket
                    Next
                Next

            Case 4
                For Each a In seqs(0)
                    For Each b In seqs(1)
                        For Each c In seqs(2)
                            For Each d In seqs(3)
                                Dim tail As String = a & b & c & d
                                bucket.Add(tail)
                            Next
                            If bucket.Count >= req Then Return bucket
                        Next
                    Next
                Next

            Case 5
                For Each a In seqs(0)
                    For Each b In seqs(1)
                        For Each c In seqs(2)
                            For Each d In seqs(3)
                                For Each e In seqs(4)
                                    Dim tail As String = a & b & c & d & e
                                    bucket.Add(tail)
                                Next
                                If bucket.Count >= req Then Return bucket
                            Next
                        Next
                    Next
                Next

            Case 6
                For Each a In seqs(0)
                    For Each b In seqs(1)
                        For Each c In seqs(2)
                            For Each d In seqs(3)
                                For Each e In seqs(4)
                                    For Each f In seqs(5)
                                        Dim tail As String = a & b & c & d & e & f
                                        bucket.Add(tail)
                                    Next
                                    If bucket.Count >= req Then Return bucket
                                Next
                            Next
                        Next
                    Next
                Next


        End Select

        Return bucket
    End Function
    ''' <summary>
    ''' Scans the bucket from idx onward and claims the first tail not yet in usedTails, records it
    ''' there and returns its index. Returns -1 when idx is past the end or every remaining tail is
    ''' already taken. The caller's counter decides where each scan starts.
    ''' </summary>
    Private Function retrieve_available_tail(ByRef tailBucket As List(Of String), idx As Integer, ByRef usedTails As Dictionary(Of String, String)) As Integer
        If idx < tailBucket.Count Then
            For s = idx To tailBucket.Count - 1
                Dim tail = tailBucket(s)
                Dim val As String = String.Empty
                If Not usedTails.TryGetValue(tail, val) Then
                    usedTails.Add(tail, tail)
                    Return s
                End If
            Next
        End If
        Return -1
    End Function
    ''' <summary>
    ''' Gives each aircraft a traffic-density percentage and stores it in pct on every one of its
    ''' flights. The twenty values 5, 10 up to 100 are passed to RandomizePercentage and then handed
    ''' out one per aircraft in list order. After the twentieth the list wraps to the start, so the
    ''' 21st aircraft gets the same value as the first. Any exception ends the assignment silently,
    ''' and flights not yet reached keep their old pct.
    ''' </summary>
    Private Sub assign_traffic_density()
        Try
            Dim seg As Integer = 0
            'generate percentages
            Dim pct As New List(Of Integer)
            Dim p As Integer = 5
            Do
                pct.Add(p)
                p = p + 5
            Loop Until p > 100
            RandomizePercentage(pct)

            'now sort flights by aircraft
            SortRoutines.ScheduleByAcftID(0, sched.flight.Count - 1, sched.flight)

            ' The flights were just sorted by aircraft ID, so each aircraft's flights are adjacent
            ' and a change of acftID marks a new aircraft. Only IDs of 0 or more are compared, so
            ' -99 makes the first aircraft count as new.
            Dim lastAcft As Integer = -99
            Dim currPct As Integer = pct.First
            Dim j As Integer = 0
            For Each fs In sched.flight
                ' Flights with a negative aircraft ID keep whatever pct they already had.
                If fs.acftID >= 0 Then
                    If fs.acftID <> lastAcft Then
                        'starting a new aircraft
                        currPct = pct(j)
                        j = j + 1
                        If j >= pct.Count Then
                            j = 0
                        End If
                        fs.pct = currPct
                        lastAcft = fs.acftID
                    Else
                        fs.pct = currPct
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
End Class
