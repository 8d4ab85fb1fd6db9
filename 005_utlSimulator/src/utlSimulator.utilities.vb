' Merges downloaded aircraft into the static aircraft list, remaps carrier and operator codes,
' recomputes Zulu times for the loaded schedule, and rewrites that schedule as a pipe-delimited
' file that is then encrypted into the schedule file. Schedule times are minutes within a week,
' wrapped by safe_ut_time, and get_epoch_seconds turns one into an instant on today's date for
' time zone lookups. Repaint data is read from XML, keyed, sorted and expanded per fleet into
' weighted, shuffled buckets. Tail numbers are built from colon and dash rule strings of an
' airline or country, and tail_in_use keeps every drawn tail unique across one run.
' recode_schedule and update_schedule_timezone_information both end in write_corrected_schedule,
' so sched must be fully loaded before either runs.
#Region "Imports"
Imports DataContainers
Imports System.Xml
Imports System.Xml.Serialization
Imports NodaTime
#End Region

Partial Public Class utlSimulator
    Inherits PropertyChange

#Region "Variables"
#End Region

#Region "Utility Functions"
    ''' <summary>
    ''' Enumerates through a newly downloaded schedules aircraft, searches to see if it exists in our
    ''' aircraft static, and if not adds the aircraft.
    ''' </summary>
    Private Sub add_addon_aircraft(ByRef addon As fltinfo.addon_schedule)
        Dim theAircraft As fltinfo.aircraft_information = Nothing
        Dim theInfoAircraft As fltinfo.aircraft_information

        ' Each incoming aircraft is looked up by code in info.aircraft. Aircraft already present
        ' are left as they are. The list is re-sorted after every addition so it stays in code
        ' order between lookups, and a code repeated within the download is added only once.
        For Each theAircraft In addon.aircraft
            theInfoAircraft = search.SearchRoutines.AircraftByCode(info.aircraft, theAircraft.code)

            If theInfoAircraft Is Nothing Then
                info.aircraft.Add(theAircraft)

                sort.ascending.SortRoutines.Aircraft_ByCode(0, info.aircraft.Count - 1, info.aircraft)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Does a final sort (if needed) to the main information file.
    ''' </summary>
    Private Sub sort_default_information()
        ' Each list is sorted over its full index range, 0 to Count - 1, for each of the four
        ' lists in turn.
        sort.ascending.SortRoutines.Airports_ByICAO(0, info.airports.Count - 1, info.airports)
        sort.ascending.SortRoutines.Aircraft_ByCode(0, info.aircraft.Count - 1, info.aircraft)
        sort.ascending.SortRoutines.Airlines_ByCode(0, info.airlines.Count - 1, info.airlines)
        sort.ascending.SortRoutines.CountryByISO(0, info.country_rules.Count - 1, info.country_rules)
    End Sub

    ''' <summary>
    ''' Recodes any airline codes on any flights that channge, as well as writes
    ''' a new downloaded schedule correctly
    ''' </summary>
    Private Sub recode_schedule()
        Dim newSchedule As fltinfo.flight_schedule

        Try
            For Each newSchedule In sched.flight
                ' If() turns a Nothing code into an empty string before it is upper-cased and
                ' trimmed. Only the comparison uses the cleaned copy: a matching code is replaced
                ' by its mapped value, and any other code keeps its original text untouched. For
                ' example, " jaz " matches the JAZ case and becomes "JTG".
                Dim cCode As String = If(newSchedule.cCode, String.Empty).ToUpper.Trim
                Select Case cCode
                    Case "JAZ"
                        newSchedule.cCode = "JTG"
                    Case "BMA"
                        newSchedule.cCode = "BYC"
                    Case "BMI"
                        newSchedule.cCode = "WOW"
                    Case "FOS"
                        newSchedule.cCode = "VLG"
                End Select

                ' The operator code is remapped independently of the carrier code, so a flight can
                ' have either code, both or neither changed.
                Dim oCode As String = If(newSchedule.oCode, String.Empty).ToUpper.Trim
                Select Case oCode
                    Case "JAZ"
                        newSchedule.oCode = "JTG"
                    Case "BMA"
                        newSchedule.oCode = "BYC"
                    Case "BMI"
                        newSchedule.oCode = "WOW"
                    Case "FOS"
                        newSchedule.oCode = "VLG"
                End Select
            Next

            ' The file is rewritten on every call, even when no code matched. Any exception ends
            ' the method without a message, and flights already recoded stay changed in memory.
            Call write_corrected_schedule()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Takes a downloaded schedule, and updates the Zulu times, based on departure and arrival airports
    ''' timezones
    ''' </summary>
    Private Sub update_schedule_timezone_information()
        Dim theDep As fltinfo.airport_information
        Dim theArr As fltinfo.airport_information
        Dim changes_made As Boolean

        Dim sDepInstant As Instant
        Dim sDepOffset As Offset
        Dim sArrInstant As Instant
        Dim sArrOffset As Offset
        Dim sd As DateTimeZone
        Dim sa As DateTimeZone

        Dim oldDepZulu As Integer
        Dim newDepZulu As Integer
        Dim oldArrZulu As Integer
        Dim newArrZulu As Integer

        Try
            changes_made = False
            ' A flight whose departure or arrival airport is not found by ICAO is skipped and
            ' keeps its stored Zulu times.
            For Each sf As fltinfo.flight_schedule In sched.flight
                theDep = search.SearchRoutines.AirportByICAO(info.airports, sf.dep)
                theArr = search.SearchRoutines.AirportByICAO(info.airports, sf.arr)

                If Not (theDep Is Nothing) Then
                    If Not (theArr Is Nothing) Then
                        ' The previous Zulu values are kept so the method can tell afterwards
                        ' whether anything actually changed.
                        oldDepZulu = sf.dZulu
                        oldArrZulu = sf.aZulu
                        Dim tzdb As IDateTimeZoneProvider = NodaTime.DateTimeZoneProviders.Tzdb

                        ' GetZoneOrNull returns Nothing for an unknown zone id, and that flight
                        ' keeps its old Zulu times.
                        sd = tzdb.GetZoneOrNull(theDep.isoTZ.Trim)
                        sa = tzdb.GetZoneOrNull(theArr.isoTZ.Trim)

                        If sd Is Nothing OrElse sa Is Nothing Then Continue For

                        ' Only the time of day of the weekly local minute is used, placed on
                        ' today's date. The offset found is therefore the one in effect today at
                        ' that clock time, including any daylight saving in force today.
                        sDepInstant = Instant.FromUnixTimeSeconds(get_epoch_seconds(sf.dLocal))
                        sArrInstant = Instant.FromUnixTimeSeconds(get_epoch_seconds(sf.aLocal))

                        sDepOffset = sd.GetUtcOffset(sDepInstant)
                        sArrOffset = sa.GetUtcOffset(sArrInstant)

                        ' Zulu equals local minus the UTC offset in minutes. For example, dLocal
                        ' 600 with an offset of +02:00 gives 480. Local 60 with +03:00 gives -120,
                        ' which safe_ut_time wraps to 9960, the end of the week. The Double result
                        ' is converted to Integer on the call.
                        sf.dZulu = safe_ut_time(sf.dLocal - sDepOffset.ToTimeSpan.TotalMinutes)
                        sf.aZulu = safe_ut_time(sf.aLocal - sArrOffset.ToTimeSpan.TotalMinutes)

                        ' --- Rule out a possible local time change being the same as zulu
                        If sf.dZulu = oldDepZulu And sf.aZulu = oldArrZulu Then
                            ' -- don't write, no change
                        Else
                            ' A single changed flight is enough to trigger one write after the
                            ' loop.
                            changes_made = True
                        End If
                    End If
                End If
            Next

            ' When no flight changed, the schedule file on disk is left as it was.
            If changes_made = True Then
                Call write_corrected_schedule()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes a downloaded schedule into the proper scheduling file.
    ''' </summary>
    Private Sub write_corrected_schedule()
        Dim newSchedule As fltinfo.flight_schedule

        Dim baseAirlineFile As String
        Dim newAirlineFile As String
        Dim newBackupFile As String
        Dim binPath As String
        Dim newInit As String

        Try
            ' All files are under the per-user ApplicationData folder.
            binPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\VelmeVik\utLive"
            newInit = binPath + "\Schedules\utl_airlines.txt"

            ' -- If the file already exists, remove it
            If IO.File.Exists(newInit) Then
                ' The previous plain-text file is removed before a new one is written.
                IO.File.Delete(newInit)
            End If

            Using newWriter As New IO.StreamWriter(newInit, False)
                Dim tmpOut As String
                ' The header line is ";" followed by the schedule name, "|" and the version
                ' formatted "#0.0". A version of 2 writes "2.0", and 0.5 writes "0.5".
                tmpOut = ";" & sched.name.Trim & "|" & sched.version.ToString("#0.0")

                newWriter.WriteLine(tmpOut)

                Dim strOut As System.Text.StringBuilder
                For Each newSchedule In sched.flight
                    strOut = New System.Text.StringBuilder

                    ' Each flight becomes one line of 13 pipe-separated fields: cCode, oCode,
                    ' fltnum, eCode, dep, dep_iso, dLocal, dZulu, arr, arr_iso, aLocal, aZulu,
                    ' acftID, with no trailing pipe. String fields are trimmed, and a Nothing
                    ' field raises an exception that ends the method in the Catch.
                    strOut.Append(newSchedule.cCode.Trim).Append("|").Append(newSchedule.oCode.Trim).Append("|")
                    strOut.Append(newSchedule.fltnum.ToString).Append("|").Append(newSchedule.eCode.Trim).Append("|")

                    strOut.Append(newSchedule.dep.Trim).Append("|").Append(newSchedule.dep_iso.Trim).Append("|").Append(newSchedule.dLocal.ToString).Append("|").Append(newSchedule.dZulu.ToString).Append("|")
                    strOut.Append(newSchedule.arr.Trim).Append("|").Append(newSchedule.arr_iso.Trim).Append("|").Append(newSchedule.aLocal.ToString).Append("|").Append(newSchedule.aZulu.ToString).Append("|")

                    strOut.Append(newSchedule.acftID.ToString)

                    newWriter.WriteLine(strOut.ToString)
                Next
            End Using

            ' -- Set-up file path locations
            newBackupFile = "utl_airlines.bak"
            ' RenameFile takes a bare new name, not a path, so the backup is made in the same
            ' Schedules folder as the .utl file.
            baseAirlineFile = binPath + "\Schedules\utl_airlines.utl"

            ' -- Back up old file, move new one in place
            If IO.File.Exists(binPath + "\Schedules\" + newBackupFile) Then
                IO.File.Delete(binPath + "\Schedules\" + newBackupFile)
            End If
            ' The old backup is deleted first because RenameFile fails when the target name
            ' already exists. If utl_airlines.utl itself is missing, RenameFile throws and the
            ' encryption below is skipped.
            My.Computer.FileSystem.RenameFile(baseAirlineFile, newBackupFile)

            Dim fileProtect As New UI.FileProtection
            ' The plain-text file is passed as the source and the .utl path as the target.
            fileProtect.EncryptToFile(newInit, baseAirlineFile)

            fileProtect = Nothing

            ' The delete is retried every 250 ms until the plain-text file is gone. If Delete
            ' throws, the Catch ends the method.
            While IO.File.Exists(newInit)
                Threading.Thread.Sleep(250) ' -- Sleep for 1/4 second
                IO.File.Delete(newInit)
            End While
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Takes an int value for a time in Zulu minutes, and if it is past formal value ofr 
    ''' the scale, corrects it.
    ''' </summary>
    Private Function safe_ut_time(ByVal inTime As Integer) As Integer
        ' 10080 is 7 × 1440, the number of minutes in a week. Only one wrap is applied in each
        ' direction, so inputs from -10080 to 20159 land in 0 to 10079. For example, 10200 becomes
        ' 120 and -30 becomes 10050.
        If inTime >= 10080 Then
            inTime -= 10080
        End If
        If inTime < 0 Then
            inTime += 10080
        End If
        Return inTime
    End Function

    ''' <summary>
    ''' Takes the utlZulu time in minutes, and computes the epoch seconds for that time of day
    ''' on the current day.
    ''' </summary>
    Private Function get_epoch_seconds(ByVal utlZulu As Integer) As Long
        ' Mod 1440 drops the day of the week. For example, 2940 (day 2, 01:00) becomes 60, which
        ' is 01:00 today.
        Dim theOffset As Integer = utlZulu Mod 1440
        Dim theEpoch As Date = New Date(1970, 1, 1, 0, 0, 0)
        Dim newDate As Date = New Date(Now.Year, Now.Month, Now.Day, 0, 0, 0)
        newDate = newDate.AddMinutes(theOffset)

        ' The difference from 1970-01-01 is taken between two unzoned dates, so today's wall-clock
        ' time is counted as if it were UTC. The caller then applies each airport's zone to that
        ' instant.
        Dim theTS As TimeSpan = newDate - theEpoch
        ' TotalSeconds is a Double that is converted to Long here. The value is always whole
        ' minutes, so nothing is lost.
        Dim result As Long = theTS.TotalSeconds
        Return result
    End Function

    ''' <summary>
    ''' Loads the aircraft repaints information into the RAM
    ''' </summary>
    Private Sub load_repaints()
        Dim source As String
        Dim binPath As String
        Dim fileReader As IO.StreamReader
        Dim baseRepaints As String
        Dim newRepaints As String

        Try
            binPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\VelmeVik\utLive"
            ' The repaint data is always read from the XML file; the .utb file is only a copy.
            source = binPath + "\Data\repaints.xml"

            If My.Computer.FileSystem.FileExists(source) Then

                baseRepaints = binPath + "\Data\repaints.xml"
                newRepaints = binPath + "\Data\repaints.utb"
                ' The .utb copy is made once and is not refreshed while it exists.
                If Not IO.File.Exists(newRepaints) Then
                    IO.File.Copy(baseRepaints, newRepaints, True)
                End If

                ' -- Actually load the file
                fileReader = New IO.StreamReader(source)
                Try
                    repaintsInfo = CType(RepaintInformation_Serializer.Deserialize(fileReader), FltSim.repaints_information)
                Finally
                    fileReader.Close()
                End Try
            End If

            ' If the XML file is missing, repaintsInfo keeps whatever value it already had, and
            ' the post-processing below runs on that value.
            If repaintsInfo Is Nothing Then

            Else
                Dim sortString As String
                For Each fleetinfo As FltSim.repaint_fleet In repaintsInfo.repaints

                    ' The sort key is carrier, operator and equipment, each trimmed and
                    ' upper-cased and joined by dots. For example, " aaa", "bbb" and "ccc " give
                    ' "AAA.BBB.CCC".
                    sortString = String.Concat(fleetinfo.car.Trim.ToUpper, ".", fleetinfo.oper.Trim.ToUpper, ".", fleetinfo.equip.Trim.ToUpper)

                    fleetinfo.sortString = sortString

                Next

                ' -- sort code
                sort.ascending.SortRoutines.RepaintsInformation(0, repaintsInfo.repaints.Count - 1, repaintsInfo.repaints)

                For Each fleetinfo As FltSim.repaint_fleet In repaintsInfo.repaints

                    ' The lists are cleared and curindex is reset so that reloading does not
                    ' append duplicate titles.
                    fleetinfo.onceList.Clear()
                    fleetinfo.repaintBucket.Clear()

                    fleetinfo.curindex = 0

                    ' Titles marked useOnce go only to onceList. Every other title is added to the
                    ' bucket val times, so its weight is its number of slots. For example, A with
                    ' val 3 and B with val 1 give A,A,A,B. A val of 0 or less adds nothing.
                    If fleetinfo.vis.Count > 0 Then
                        For Each repviz As FltSim.repaint_visual In fleetinfo.vis
                            If repviz.useOnce Then
                                fleetinfo.onceList.Add(repviz.title)
                            Else
                                For v = 1 To repviz.val
                                    fleetinfo.repaintBucket.Add(repviz.title)
                                Next
                            End If
                        Next
                        ' The bucket is shuffled only after it is filled. Fleets with no visuals
                        ' keep both lists empty.
                        RandomizeRepaintBucket(fleetinfo.repaintBucket)
                    End If

                Next

            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Random code that needs to be pushed into the simulator class
    ''' </summary>
    Private Sub generate_tail_numbers_old()
        ' With an empty schedule nothing runs, and tails is not cleared.
        If (sched.flight.Count) > 0 Then
            ' Each tail is stored as both key and value, so the dictionary works as a set for
            ' tail_in_use.
            Dim tailList As New Dictionary(Of String, String) '  -- tail code, #:tail
            tails.Clear()
            ' Flights whose operator differs from the carrier take their tails from the operator
            ' airline's rules. Flights where the two match take theirs from the rules of the
            ' departure country.
            Dim allAirlines As List(Of sim_changedAircraftTupple(Of Integer, String)) = (From c In sched.flight Where (c.oCode <> c.cCode) Select New sim_changedAircraftTupple(Of Integer, String)(c.acftID, c.oCode)).Distinct.ToList
            Dim allCountries As List(Of sim_repaintTupple(Of Integer, String)) = (From c In sched.flight Where (c.oCode = c.cCode) Select New sim_repaintTupple(Of Integer, String)(c.acftID, c.dep_iso)).Distinct.ToList

            Dim theCode As String

            If allAirlines Is Nothing Then
            Else
                For Each cc In allAirlines
                    theCode = cc.oCode

                    ' An operator code with no airline record gives that aircraft no tail.
                    Dim theTailAirline As fltinfo.airline_information = search.SearchRoutines.AirlineByCode(info.airlines, theCode)

                    If theTailAirline Is Nothing Then
                    Else
                        Dim theTailNumber As String = generate_tail_number(theTailAirline)

                        ' Draws are repeated until the tail is not yet in tailList, so no two
                        ' aircraft share a tail. After 1000 draws the rules are taken as used up,
                        ' and the empty tail leaves the aircraft without one.
                        Dim draws As Integer = 1
                        While tail_in_use(theTailNumber, tailList)
                            theTailNumber = If(draws < 1000, generate_tail_number(theTailAirline), String.Empty)
                            draws += 1
                        End While

                        ' An empty tail is stored as well, but tail_in_use never reports it as in
                        ' use because its stored value is empty.
                        tailList(theTailNumber) = theTailNumber

                        If theTailNumber = String.Empty Then
                        Else
                            tails.Add(New fltinfo.tail_number_values With {.acftID = cc.acftID, .tailNumber = theTailNumber})
                        End If
                    End If
                Next
            End If

            If allCountries Is Nothing Then
            Else
                Dim lastAcft As Integer = -1
                Dim doneAcft As New HashSet(Of Integer)
                For Each c In allCountries
                    ' This skips any acftID that was already handled. The entries are in
                    ' schedule order, not sorted.
                    If c.acftID <> lastAcft AndAlso doneAcft.Add(c.acftID) Then
                        lastAcft = c.acftID

                        ' The country comes from the first pair seen for this aircraft. An
                        ' aircraft that departs from several countries therefore takes its tail
                        ' from the earliest one in schedule order.
                        Dim theCountry As utlGlobal.country_information = search.SearchRoutines.CountryByISO(info.country_rules, c.dep_iso)

                        If theCountry Is Nothing Then
                        Else
                            Dim theTailNumber As String = generate_tail_number(theCountry)

                            ' As above, 1000 draws end with an empty tail.
                            Dim draws As Integer = 1
                            While tail_in_use(theTailNumber, tailList)
                                theTailNumber = If(draws < 1000, generate_tail_number(theCountry), String.Empty)
                                draws += 1
                            End While

                            tailList(theTailNumber) = theTailNumber

                            If theTailNumber = String.Empty Then
                            Else
                                tails.Add(New fltinfo.tail_number_values With {.acftID = c.acftID, .tailNumber = theTailNumber})
                            End If

                        End If
                    End If
                Next
            End If

            ' An acftID that appears in both lists gets one entry from each. Sorting by aircraft
            ' ID groups those entries together.
            If tails.Count > 0 Then
                sort.ascending.SortRoutines.TailNumbersByAircraftID(0, tails.Count - 1, tails)
            End If
        End If
    End Sub
    
    ''' <summary>
    ''' Takes an airline and with its tail rules and computes a tail number that could be used in 
    ''' this operation for that airlne.
    ''' </summary>
    Private Function generate_tail_number(ByVal tailAirline As fltinfo.airline_information) As String
        ' Each non-empty rule adds one segment, in rule order. A colon separates alternatives, and
        ' one is picked at random. "low-high" with numbers appends a random integer in that
        ' inclusive range, with no padding. A dash with non-numbers appends a random character
        ' between the first characters of the two sides. Anything else is appended literally. For
        ' example, rules "N", "1-9", "A-Z:0-9" can give "N4Q" or "N47".
        Dim result As New System.Text.StringBuilder

        For Each rule In tailAirline.rules
            If rule <> String.Empty Then
                Dim sets As String() = rule.Split(":")
                If sets.Count > 0 Then
                    ' Randomize reseeds the generator from the system timer before each draw.
                    Randomize()
                    ' Rnd() is below 1, so Fix(Count × Rnd()) is an index from 0 to Count - 1.
                    Dim curSet As String = sets(Fix(sets.Count * Rnd()))

                    ' -- find -
                    Dim indexOfDash As Integer = InStr(1, curSet, "-", CompareMethod.Text)
                    If indexOfDash > 0 Then
                        Dim Parts As String() = curSet.Split("-")
                        If IsNumeric(Parts(0)) And IsNumeric(Parts(1)) Then
                            Dim lowNumber As Integer = CInt(Parts(0))
                            Dim highNumber As Integer = CInt(Parts(1))
                            Randomize()
                            ' For "1-9": Int(9 × Rnd() + 1) gives 1 to 9. For "0-99" the result
                            ' can be a single digit such as "7", so the tail length can vary.
                            result.Append(Int((highNumber - lowNumber + 1) * Rnd() + lowNumber))
                        Else ' -- must be letters
                            Dim lowNumber As Integer = Asc(Trim(Parts(0)))
                            Dim highNumber As Integer = Asc(Trim(Parts(1)))

                            Randomize()
                            result.Append(Chr(Int((highNumber - lowNumber + 1) * Rnd() + lowNumber)))
                        End If
                    Else
                        result.Append(curSet)
                    End If
                End If

            End If
        Next


        Return result.ToString
    End Function

    ''' <summary>
    ''' Takes a CountryInformation object, and generates a tail number for an airline operating in 
    ''' said country.
    ''' </summary>
    Private Function generate_tail_number(ByVal tailCountry As utlGlobal.country_information) As String
        ' The rule handling is the same as the airline overload, but the rules are read from the
        ' country record.
        Dim result As New System.Text.StringBuilder

        For Each rule In tailCountry.rules
            If rule <> String.Empty Then
                Dim sets As String() = rule.Split(":")
                If sets.Count > 0 Then
                    Randomize()
                    Dim curSet As String = sets(Fix(sets.Count * Rnd()))

                    ' -- find -
                    Dim indexOfDash As Integer = InStr(1, curSet, "-", CompareMethod.Text)
                    If indexOfDash > 0 Then
                        Dim Parts As String() = curSet.Split("-")
                        If IsNumeric(Parts(0)) And IsNumeric(Parts(1)) Then
                            Dim lowNumber As Integer = CInt(Parts(0))
                            Dim highNumber As Integer = CInt(Parts(1))
                            Randomize()
                            result.Append(Int((highNumber - lowNumber + 1) * Rnd() + lowNumber))
                        Else ' -- must be letters
                            Dim lowNumber As Integer = Asc(Trim(Parts(0)))
                            Dim highNumber As Integer = Asc(Trim(Parts(1)))

                            Randomize()
                            result.Append(Chr(Int((highNumber - lowNumber + 1) * Rnd() + lowNumber)))
                        End If
                    Else
                        result.Append(curSet)
                    End If
                End If

            End If
        Next

        Return result.ToString
    End Function

    ''' <summary>
    ''' Returns true if the tail number exists in the current listing of allocated tails
    ''' </summary>
    Private Function tail_in_use(ByVal theTail As String, ByRef existing As Dictionary(Of String, String)) As Boolean
        ' A tail counts as in use only when it is found with a non-empty value. Because keys map
        ' to themselves, every non-empty tail already stored is detected.
        Dim result As String = String.Empty

        ' When the key is missing, TryGetValue sets result to Nothing, and VB's string comparison
        ' treats Nothing as equal to String.Empty.
        existing.TryGetValue(theTail, result)

        If result = String.Empty Then
            Return False
        Else
            Return True

        End If
    End Function

    ''' <summary>
    ''' Groups tail demand by identical rule lists. The key is the trimmed rules joined with "^", so
    ''' {"N", "1-9"} gives "N^1-9". Two airlines with the same rules share one entry, and their
    ''' counts add up. An unknown airline code adds nothing.
    ''' </summary>
    Private Sub check_add_rule_set(ByRef rDict As Dictionary(Of String, fltinfo.tail_rule_set), ByVal theCode As String, ByVal theCount As Integer)
        Dim theAirline As fltinfo.airline_information = search.SearchRoutines.AirlineByCode(info.airlines, theCode)
        Dim theTailSet As fltinfo.tail_rule_set
        Dim rKey As String

        If theAirline Is Nothing Then
        Else
            rKey = String.Empty
            For Each ar As String In theAirline.rules
                If rKey = String.Empty Then
                    rKey = ar.Trim
                Else
                    rKey &= "^" & ar.Trim
                End If
            Next

            theTailSet = New fltinfo.tail_rule_set
            ' TryGetValue replaces the freshly created set with the stored one when the key
            ' exists, and theCount is added to its needed_count.
            If rDict.TryGetValue(rKey, theTailSet) Then
                theTailSet.needed_count += theCount
            Else
                ' A new key starts with theCount as its needed count and a list copy of the
                ' airline's rules.
                theTailSet = New fltinfo.tail_rule_set(rKey, theAirline.rules.ToList, theCount)
                rDict.Add(rKey, theTailSet)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Works like check_add_rule_set, but the rules come from the country found by ISO code, and
    ''' the rules are passed on without ToList.
    ''' </summary>
    Private Sub check_add_rule_set_by_country(ByRef rDict As Dictionary(Of String, fltinfo.tail_rule_set), ByVal theCode As String, ByVal theCount As Integer)
        Dim theCountry As utlGlobal.country_information = search.SearchRoutines.CountryByISO(info.country_rules, theCode)
        Dim theTailSet As fltinfo.tail_rule_set
        Dim rKey As String = ""

        If theCountry Is Nothing Then
        Else
            rKey = String.Empty
            For Each ar As String In theCountry.rules
                If rKey = String.Empty Then
                    rKey = ar.Trim
                Else
                    rKey &= "^" & ar.Trim
                End If
            Next

            theTailSet = New fltinfo.tail_rule_set
            If rDict.TryGetValue(rKey, theTailSet) Then
                theTailSet.needed_count += theCount
            Else
                theTailSet = New fltinfo.tail_rule_set(rKey, theCountry.rules, theCount)
                rDict.Add(rKey, theTailSet)
            End If

        End If

    End Sub
#End Region

End Class
