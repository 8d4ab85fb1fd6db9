' Finds which scheduled aircraft are sitting at a given airport at a given time, and writes AceXML
' .pln flight plan files for AI flights and touch-and-go circuits. find_onGround gathers every
' aircraft with a leg touching the airport and sorts that aircraft's legs by departure time. It
' then asks get_on_ground_aircraft whether the current time falls between an arrival there and the
' matching departure from there. Times are minutes on a weekly cycle of 7 * 1440 = 10080, so a
' ground spell may wrap from the end of the week to its start. write_ai_flight_plan and
' write_touch_and_go_plan build a file name, reuse an existing file, and otherwise call one of
' three XML writers that share createLLA for positions.
Imports System.Xml
Imports DataContainers
Imports DataContainers.FltSim
Imports DataContainers.fltinfo
Imports AviationMath.GeoTools
Imports utlSimulator.directionality
Imports utlSimulator.elevation
Imports utlSimulator.search
Imports utlSimulator.ending_plans
Imports NodaTime

Partial Public Class utlSimulator
    Inherits PropertyChange

    Private Function find_onGround(ByVal currentZulu As Integer, _
                                   ByVal groundAirport As String, _
                                   ByVal doNeverMore As Boolean) As List(Of onGround_Information)

        Dim curZulu As Integer = currentZulu
        ' Bound one day ahead, wrapped at the 10080-minute week: curZulu 9500 gives 10940, which
        ' is past the week, so it becomes 860.
        Dim hiZulu As Integer = IIf(curZulu + 1440 <= 10080, curZulu + 1440, curZulu + 1440 - 10080)
        Dim apID As String = groundAirport

        'find all aircraft whose depart or arrival ids use the incoming airport as an id
        Dim tmpGround As New List(Of onGround_Information)
        ' Legs that depart from or arrive at the airport; an aircraft qualifies if any one of its
        ' legs touches it.
        Dim usingApt As List(Of flight_schedule) = _
            (From x As flight_schedule In sched.flight _
             Where x.dep = apID Or x.arr = apID).ToList

        ' Legs with no departure id are dropped before the aircraft ids are taken.
        usingApt = (From x As flight_schedule In usingApt Where x.dep <> Nothing).ToList

        'find all acft ids
        If usingApt.Count > 0 Then

            'find all acft IDs that touch the input airport
            Dim acftIDs As List(Of Integer) = (From x As flight_schedule In usingApt Select x.acftID Distinct).ToList

            'for each aircraft, find out if on the ground now
            Dim reallyGround As List(Of flight_schedule) = (From x As flight_schedule In sched.flight Where x.dep <> Nothing).ToList
            ' reallyGround spans the whole schedule, not just this airport's legs, so each
            ' aircraft's full rotation is available when an arrival is matched with a departure
            ' elsewhere in the week.
            If reallyGround.Count > 0 Then

                ' Each aircraft adds at most one entry, and acftIDs is distinct, so no aircraft
                ' appears twice in the result.
                For Each ID As Integer In acftIDs

                    Dim acftSched As List(Of flight_schedule) = (From x As flight_schedule In reallyGround Where x.acftID = ID).ToList
                    ' get_on_ground_aircraft reads theFlights.First outside its Try, and the sort
                    ' indexes the list before any check, so an empty list must not reach either.
                    If acftSched.Count > 0 Then
                        ' Ascending dZulu order is what makes the forward and backward searches in
                        ' get_on_ground_aircraft mean later and earlier in the week.
                        Call QuickSortScheduleByDepartureTime(0, acftSched.Count - 1, acftSched)

                        ' acftSched is passed ByRef; with doNeverMore set, the call may set
                        ' neverMore on one of its legs so that the same departure is not reported
                        ' again.
                        Dim test As onGround_Information = get_on_ground_aircraft(curZulu, apID, acftSched, doNeverMore)
                        ' Nothing means the aircraft is not on the ground at curZulu, its
                        ' departure was already claimed, or an exception occurred during the
                        ' check.
                        If test IsNot Nothing Then
                            tmpGround.Add(test)
                        End If
                    End If
                Next

            End If

        End If

        ' An empty list when no aircraft uses the airport or none is on the ground there now.
        Return tmpGround

    End Function

  ''' <summary>
  ''' Walks one aircraft's legs, sorted by dZulu, and decides whether it is on the ground at aptID
  ''' at curTime. For each leg touching the airport it pairs an arrival with the nearest following
  ''' departure, or a departure with the nearest preceding arrival, searching round the week when
  ''' needed. It returns the first pair whose gap is at most a day and which contains curTime. The
  ''' result carries the departing leg's route; otherwise the method returns Nothing.
  ''' </summary>
  Private Function get_on_ground_aircraft(ByVal curTime As Integer, _
                                            ByVal aptID As String, _
                                            ByRef theFlights As List(Of flight_schedule), _
                                            ByVal doNeverMore As Boolean) As onGround_Information

        ' Ground spells longer than one day are never reported.
        Dim maxGapMinutes As Integer = 1440

        ' The result starts from the earliest leg, and its times, route and flight number are
        ' overwritten only when a match is found.
        Dim tmpReturn As New onGround_Information(theFlights.First, aptID)
        ' An exception anywhere inside, including in the tail lookup, turns into Nothing for this
        ' aircraft only, and find_onGround carries on with the next one.
        Try

            Dim depIndex As Integer = -1
            ' A flight number of -1 on the first leg marks the aircraft as isGA.
            tmpReturn.isGA = IIf(theFlights.First.fltnum = -1, True, False)

            tmpReturn.density = theFlights.First.pct

            ' ArrTime and depTime are reset for each leg; depIndex is not, but it is only read
            ' after depTime was found on the same pass.
            For i = 0 To theFlights.Count - 1

                Dim ArrTime As Integer = -1
                Dim depTime As Integer = -1

                ' Arrival is tested first, so a leg that both departs from and arrives at aptID is
                ' handled as an arrival.
                If theFlights(i).arr = aptID Then

                    ArrTime = theFlights(i).aZulu

                    ' Nothing follows the last leg, so its next departure is the first one from
                    ' aptID at the start of the week.
                    If i = theFlights.Count - 1 Then

                        For j = 0 To i - 1
                            If theFlights(j).dep = aptID Then
                                depIndex = j
                                depTime = theFlights(j).dZulu
                                Exit For
                            End If
                        Next

                    Else

                        ' Nearest later departure from aptID, since the legs are in departure
                        ' order.
                        For j = i + 1 To theFlights.Count - 1
                            If theFlights(j).dep = aptID Then
                                depIndex = j
                                depTime = theFlights(j).dZulu
                                Exit For
                            End If
                        Next
                        ' No departure later in the week: wrap and take the earliest departure
                        ' before leg i, which falls in the following week.
                        If depTime = -1 Then
                            For j = 0 To i - 1
                                If theFlights(j).dep = aptID Then
                                    depIndex = j
                                    depTime = theFlights(j).dZulu
                                    Exit For
                                End If
                            Next

                        End If

                    End If

                ElseIf theFlights(i).dep = aptID Then

                    depIndex = i
                    depTime = theFlights(i).dZulu

                    ' For the first leg, the previous arrival is the last arrival of the week,
                    ' found by scanning from the end.
                    If i = 0 Then
                        For j = theFlights.Count - 1 To 0 Step -1
                            If theFlights(j).arr = aptID Then
                                ArrTime = theFlights(j).aZulu
                                Exit For
                            End If
                        Next
                    Else
                        ' Nearest earlier arrival at aptID.
                        For j = i - 1 To 0 Step -1
                            If theFlights(j).arr = aptID Then
                                ArrTime = theFlights(j).aZulu
                                Exit For
                            End If
                        Next
                        ' No earlier arrival: wrap to the latest arrival after leg i, which
                        ' belongs to the previous week.
                        If ArrTime = -1 Then
                            For j = theFlights.Count - 1 To i + 1 Step -1
                                If theFlights(j).arr = aptID Then
                                    ArrTime = theFlights(j).aZulu
                                    Exit For
                                End If
                            Next
                        End If
                    End If


                End If

                ' The aircraft can only be placed on the ground when both ends of the spell were
                ' found.
                If ArrTime <> -1 AndAlso depTime <> -1 Then

                    'look up the tail number from the aircraft ID
                    tmpReturn.tailNumber = SearchRoutines.TailNumberByID(tails, theFlights(i).acftID).tailNumber

                    ' The spell lies within one pass of the week; for example, arrive 600 and
                    ' depart 900 give a delta of 300, and curTime 700 lies inside it.
                    If ArrTime < depTime Then
                        Dim delta As Integer = depTime - ArrTime
                        If delta <= maxGapMinutes Then
                            If (ArrTime <= curTime AndAlso curTime <= depTime) Then

                                ' aTime and dTime become the bounds of the ground spell that
                                ' contains curTime.
                                tmpReturn.aTime = ArrTime
                                tmpReturn.dTime = depTime

                                If depIndex >= 0 Then
                                    ' Route and flight number come from the departing leg, which
                                    ' is the flight the aircraft takes when it leaves aptID.
                                    tmpReturn.dep = theFlights(depIndex).dep
                                    tmpReturn.dep_iso = theFlights(depIndex).dep_iso
                                    tmpReturn.arr = theFlights(depIndex).arr
                                    tmpReturn.arr_iso = theFlights(depIndex).arr_iso
                                    tmpReturn.fltnum = theFlights(depIndex).fltnum

                                    ' With doNeverMore, a departure is reported only once: the
                                    ' first match marks its leg, and a later match of the same
                                    ' spell returns Nothing, ending the search for this aircraft.
                                    If doNeverMore Then
                                        If theFlights(depIndex).neverMore = False Then
                                            theFlights(depIndex).neverMore = True
                                            Return tmpReturn
                                        Else
                                            Return Nothing
                                        End If
                                    Else
                                        Return tmpReturn
                                    End If

                                Else

                                    Return Nothing

                                End If

                            End If
                        End If
                    Else
                        ' A departure at or before the arrival means the spell crosses the week
                        ' boundary: arrive 9800, depart 200 gives 10080 - 9800 + 200 = 480. Equal
                        ' times give 10080, which exceeds the limit.
                        Dim delta As Integer = 7 * 1440 - ArrTime + depTime
                        If delta <= maxGapMinutes Then
                            ' curTime lies inside when it is between the arrival and the week end,
                            ' or between 0 and the departure; with 9800 and 200, both 9900 and 100
                            ' match.
                            If (ArrTime <= curTime AndAlso curTime <= 7 * 1440) Or (curTime >= 0 AndAlso curTime <= depTime) Then

                                ' In a wrapped spell dTime is smaller than aTime.
                                tmpReturn.aTime = ArrTime
                                tmpReturn.dTime = depTime

                                If depIndex >= 0 Then
                                    tmpReturn.dep = theFlights(depIndex).dep
                                    tmpReturn.dep_iso = theFlights(depIndex).dep_iso
                                    tmpReturn.arr = theFlights(depIndex).arr
                                    tmpReturn.arr_iso = theFlights(depIndex).arr_iso
                                    tmpReturn.fltnum = theFlights(depIndex).fltnum

                                    If doNeverMore Then
                                        If theFlights(depIndex).neverMore = False Then
                                            theFlights(depIndex).neverMore = True
                                            Return tmpReturn
                                        Else
                                            Return Nothing
                                        End If
                                    Else
                                        Return tmpReturn
                                    End If

                                Else

                                    Return Nothing

                                End If

                            End If
                        End If
                    End If

                End If

            Next

            ' No arrival and departure pair contained curTime.
            Return Nothing

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Tests whether curTime lies in the closed window from lowTime to highTime on the weekly
    ''' cycle. When highTime is below lowTime the window wraps past 10080 back to 0: low 9800 with
    ''' high 200 accepts 9900 and 50, but not 5000.
    ''' </summary>
    Private Function time_in_range(ByVal lowTime As Integer, _
                                   ByVal highTime As Integer, _
                                   ByVal curTime As Integer) As Boolean

        If highTime < lowTime Then
            If (curTime >= lowTime AndAlso curTime <= 7 * 1440) OrElse _
               (curTime <= highTime AndAlso curTime >= 0) Then
                Return True
            End If
        Else
            If lowTime <= curTime AndAlso curTime <= highTime Then
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Sorts cInfo in place by acftID between inLow and inHi inclusive. It takes the middle element
    ''' as pivot, scans in from both ends swapping misplaced elements, then recurses on each side.
    ''' Equal ids keep no particular order. The range must hold at least one element, because the
    ''' pivot is read before any check.
    ''' </summary>
    Private Sub QuickSortScheduleByAircraftID(ByVal inLow As Integer, _
                                         ByVal inHi As Integer, _
                                         ByRef cInfo As List(Of flight_schedule))

        Dim pivot As New flight_schedule
        Dim low_index As Long
        Dim high_index As Long

        Dim temp_time_info As New flight_schedule

        low_index = inLow
        high_index = inHi
        ' The pivot's acftID is fixed before swapping starts, so it stays the comparison value
        ' while elements move.
        pivot = cInfo((inLow + inHi) \ 2)

        Do While low_index <= high_index
            ' Search the lower part of the list.
            Do While (cInfo(low_index).acftID < pivot.acftID) And _
                     (low_index < inHi)
                ' The inHi and inLow limits on the two scans keep the indexes inside the range
                ' even when the pivot is the extreme value.
                low_index += 1
            Loop

            ' Search the upper part of the list.
            Do While (cInfo(high_index).acftID > pivot.acftID) And _
                     (high_index > inLow)
                high_index -= 1
            Loop

            ' Swap the items pointed to by low and high.
            If low_index <= high_index Then
                ' After the swap both elements are on their correct side, so both indexes step
                ' past them; this also lets the outer loop end once the indexes cross.
                temp_time_info = cInfo(low_index)
                cInfo(low_index) = cInfo(high_index)
                cInfo(high_index) = temp_time_info

                ' Move to the next items.
                low_index += 1
                high_index -= 1
            End If
        Loop

        ' Recursively sort the lower and upper sublists.
        If inLow < high_index Then QuickSortScheduleByAircraftID(inLow, high_index, cInfo)
        ' Recursion stops once a side is down to a single element, because the crossed indexes no
        ' longer lie strictly inside its bounds.
        If low_index < inHi Then QuickSortScheduleByAircraftID(low_index, inHi, cInfo)

    End Sub

    ''' <summary>
    ''' Same partition scheme as QuickSortScheduleByAircraftID, keyed on dZulu; find_onGround
    ''' depends on it for ascending departure order. Legs with equal dZulu can end up in any order.
    ''' </summary>
    Private Sub QuickSortScheduleByDepartureTime(ByVal inLow As Integer, _
                                         ByVal inHi As Integer, _
                                         ByRef cInfo As List(Of flight_schedule))

        Dim pivot As New flight_schedule
        Dim low_index As Long
        Dim high_index As Long

        Dim temp_time_info As New flight_schedule

        low_index = inLow
        high_index = inHi
        ' Middle index by integer division: inLow 0 and inHi 9 take the pivot from position 4.
        pivot = cInfo((inLow + inHi) \ 2)

        Do While low_index <= high_index
            ' Search the lower part of the list.
            Do While (cInfo(low_index).dZulu < pivot.dZulu) And _
                     (low_index < inHi)
                low_index += 1
            Loop

            ' Search the upper part of the list.
            Do While (cInfo(high_index).dZulu > pivot.dZulu) And _
                     (high_index > inLow)
                high_index -= 1
            Loop

            ' Swap the items pointed to by low and high.
            If low_index <= high_index Then
                ' Elements equal to the pivot stop both scans and are swapped too, which keeps the
                ' two sides balanced when many dZulu values are equal.
                temp_time_info = cInfo(low_index)
                cInfo(low_index) = cInfo(high_index)
                cInfo(high_index) = temp_time_info

                ' Move to the next items.
                low_index += 1
                high_index -= 1
            End If
        Loop

        ' Recursively sort the lower and upper sublists.
        If inLow < high_index Then QuickSortScheduleByDepartureTime(inLow, high_index, cInfo)
        If low_index < inHi Then QuickSortScheduleByDepartureTime(low_index, inHi, cInfo)

    End Sub

    ''' <summary>
    ''' Returns the path of a .pln file for sf, writing it only when no file of that name exists
    ''' yet. The name depends only on departure ICAO, arrival ICAO and cruise altitude, so all
    ''' flights sharing those three values use one file whatever their route. Any exception gives
    ''' String.Empty.
    ''' </summary>
    Private Function write_ai_flight_plan(ByRef sf As simFlight) As String

        Try

            ' get_cruise_altitude supplies the altitude that goes into both the file name and the
            ' CruisingAlt element.
            Dim cAlt As Integer = get_cruise_altitude(sf)

            Dim directory As String = _
                Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & _
                "\VelmeVik\utLive"

            ' Example: departure KJFK, arrival KBOS and altitude 24000 give KJFK_KBOS_24000.pln;
            ' an altitude of 5000 is padded to 05000.
            Dim PlanPath As String = directory & _
                                    "\Flight Plans\Flight Simulator\" & _
                                    sf.dep.icao.Trim & _
                                    "_" & _
                                    sf.arr.icao.Trim & _
                                    "_" & _
                                    cAlt.ToString("00000") & _
                                    ".pln"

            ' An existing file is returned as it is, so a changed route or plan type under the
            ' same name is not written again.
            If My.Computer.FileSystem.FileExists(PlanPath) Then Return PlanPath

            ' planType 3 writes only the two airports; any other value goes to writeFlightPlan,
            ' which also writes the legs in between.
            If sf.planType = 3 Then
                Call writeDirectFlightPlan(PlanPath, sf, cAlt)
            Else
                Call writeFlightPlan(PlanPath, sf, cAlt)
            End If

            Return PlanPath

        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Builds a circuit plan that leaves from apt and returns to it, cruising 3000 above the field
    ''' elevation rounded to hundreds. Like write_ai_flight_plan, it reuses an existing file and
    ''' returns String.Empty on any exception.
    ''' </summary>
    Private Function write_touch_and_go_plan(ByRef apt As airport_information) As String

        Try

            ' CInt rounds half to even: alt 1249 gives 12 and so 4200, 1250 gives 12.5 rounded to
            ' 12 and so 4200, and 1350 gives 13.5 rounded to 14 and so 4400.
            Dim cAlt As Integer = CInt(apt.alt / 100) * 100 + 3000

            Dim directory As String = _
                Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & _
                "\VelmeVik\utLive"

            ' The airport ident appears twice, for example KXYZ_KXYZ_04200.pln, in the same folder
            ' as the AI plans.
            Dim PlanPath As String = directory & _
                                    "\Flight Plans\Flight Simulator\" & _
                                    apt.icao.Trim & _
                                    "_" & _
                                    apt.icao.Trim & _
                                    "_" & _
                                    cAlt.ToString("00000") & _
                                    ".pln"

            If My.Computer.FileSystem.FileExists(PlanPath) Then Return PlanPath

            Call writeTouchAndGoPlan(PlanPath, apt, cAlt)

            Return PlanPath

        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Writes an AceXML plan: header fields, then waypoints for the departure airport, the
    ''' intermediate legs and the arrival airport, in that order. Nothing is written when sf has no
    ''' flightPlan. Exceptions, such as a failed file create, pass to the caller's handler.
    ''' </summary>
    Private Sub writeFlightPlan(ByVal PlanFileName As String, _
                                ByRef sf As simFlight, _
                                ByVal crzAlt As Double)

        If sf.flightPlan Is Nothing Then Exit Sub

        'Create the XmlWriterSettings object.
        Dim planType As String = "AceXML"
        Dim planVersion As String = "1,0"

        ' Indented output, with attributes kept on their element's line.
        Dim settings As XmlWriterSettings
        settings = New XmlWriterSettings()
        settings.Indent = True
        settings.NewLineOnAttributes = False

        'Create the XmlWriter object and write some content.
        Using writer As XmlWriter = XmlWriter.Create(PlanFileName, settings)
            ' SimBase.Document holds Descr and FlightPlan.FlightPlan, and the two WriteEndElement
            ' calls near the end close them in reverse order, so any added element must sit inside
            ' that nesting.
            writer.WriteStartDocument()
            writer.WriteStartElement("SimBase.Document")
            writer.WriteStartAttribute("Type")
            writer.WriteValue(planType)
            writer.WriteEndAttribute()
            writer.WriteStartAttribute("version")
            writer.WriteValue(planVersion)
            writer.WriteEndAttribute()
            writer.WriteElementString("Descr", "AceXML Document")

            writer.WriteStartElement("FlightPlan.FlightPlan")

            Call writer.WriteElementString("Title", sf.dep.icao.Trim & " to " & sf.arr.icao.Trim)
            If sf.isIFR = True Then
                Call writer.WriteElementString("FPType", "IFR")
            Else
                Call writer.WriteElementString("FPType", "VFR")
            End If
            ' planType 0, 1 and 2 each map to a RouteType; any other value, including 3, writes no
            ' RouteType element.
            Select Case sf.planType
                Case 0
                    Call writer.WriteElementString("RouteType", "HighAlt")
                Case 1
                    Call writer.WriteElementString("RouteType", "LowAlt")
                Case 2
                    Call writer.WriteElementString("RouteType", "VOR")
            End Select
            ' The format #0000 gives at least four digits: 500 becomes 0500 and 24000 stays 24000.
            Dim sAlt As String = crzAlt.ToString("#0000")
            Call writer.WriteElementString("CruisingAlt", sAlt)
            Call writer.WriteElementString("DepartureID", sf.dep.icao.Trim)
            ' Airport positions use the airport elevation as their altitude.
            Call writer.WriteElementString("DepartureLLA", _
                                           createLLA(sf.dep.loc.Lat, sf.dep.loc.Lon, sf.dep.alt))
            Call writer.WriteElementString("DestinationID", sf.arr.icao.Trim)
            Call writer.WriteElementString("DestinationLLA", _
                                           createLLA(sf.arr.loc.Lat, sf.arr.loc.Lon, sf.arr.alt))
            Call writer.WriteElementString("Descr", sf.dep.icao.Trim & ", " & sf.arr.icao.Trim)
            Call writer.WriteElementString("DepartureName", sf.dep.name.Trim)
            Call writer.WriteElementString("DestinationName", sf.arr.name.Trim)

            ' AppVersion carries fixed values that are not read from anywhere.
            writer.WriteStartElement("AppVersion")
            Call writer.WriteElementString("AppVersionMajor", "10")
            Call writer.WriteElementString("AppVersionBuild", "62615")
            writer.WriteEndElement() 'appversion

            'departure airport
            writer.WriteStartElement("ATCWaypoint")
            ' Each ATCWaypoint holds an id attribute, a type, a position and an ICAO ident; the
            ' departure airport comes first.
            writer.WriteStartAttribute("id")
            Dim pid As String = sf.dep.icao.Trim
            writer.WriteValue(pid)
            writer.WriteEndAttribute()
            Call writer.WriteElementString("ATCWaypointType", "Airport")
            Call writer.WriteElementString("WorldPosition", _
                                           createLLA(sf.dep.loc.Lat, sf.dep.loc.Lon, sf.dep.alt))
            writer.WriteStartElement("ICAO")
            Call writer.WriteElementString("ICAOIdent", sf.dep.icao.Trim)
            writer.WriteEndElement()
            writer.WriteEndElement()

            'other legs
            If sf.planType <> 3 Then
                ' legs(0) and the last leg are skipped because the airports are written
                ' separately; with two or fewer legs, no intersection is written. Intersections
                ' are given altitude 0.
                For i = 1 To sf.flightPlan.legs.Count - 2
                    writer.WriteStartElement("ATCWaypoint")
                    writer.WriteStartAttribute("id")
                    Dim pi As String = sf.flightPlan.legs(i).ident
                    writer.WriteValue(pi)
                    writer.WriteEndAttribute()
                    Call writer.WriteElementString("ATCWaypointType", "Intersection")
                    Call writer.WriteElementString("WorldPosition", _
                                                   createLLA(sf.flightPlan.legs(i).loc.Lat, _
                                                             sf.flightPlan.legs(i).loc.Lon, 0))
                    writer.WriteStartElement("ICAO")
                    Call writer.WriteElementString("ICAOIdent", pi)
                    writer.WriteEndElement()
                    writer.WriteEndElement()
                Next
            End If

            'arrival airport
            writer.WriteStartElement("ATCWaypoint")
            writer.WriteStartAttribute("id")
            Dim aid As String = sf.arr.icao.Trim
            writer.WriteValue(aid)
            writer.WriteEndAttribute()
            Call writer.WriteElementString("ATCWaypointType", "Airport")
            Call writer.WriteElementString("WorldPosition", _
                                           createLLA(sf.arr.loc.Lat, sf.arr.loc.Lon, sf.arr.alt))
            writer.WriteStartElement("ICAO")
            Call writer.WriteElementString("ICAOIdent", sf.arr.icao.Trim)
            writer.WriteEndElement()
            writer.WriteEndElement()

            ' Closes FlightPlan.FlightPlan, then SimBase.Document.
            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.WriteEndDocument()
            writer.Flush()


        End Using

    End Sub

    ''' <summary>
    ''' Writes a plan holding only the departure and arrival waypoints. Any exception is passed on
    ''' to write_ai_flight_plan's handler.
    ''' </summary>
    Private Sub writeDirectFlightPlan(ByVal PlanFileName As String, _
                                      ByRef sf As simFlight, _
                                      ByVal crzAlt As Double)

        ' Returns without writing when flightPlan is Nothing even though no legs are read here, so
        ' a type 3 flight still needs a flightPlan to get a file.
        If sf.flightPlan Is Nothing Then Exit Sub

        'Create the XmlWriterSettings object.
        Dim planType As String = "AceXML"
        Dim planVersion As String = "1,0"

        Dim settings As XmlWriterSettings
        settings = New XmlWriterSettings()
        settings.Indent = True
        settings.NewLineOnAttributes = False

        'Create the XmlWriter object and write some content.
        Using writer As XmlWriter = XmlWriter.Create(PlanFileName, settings)
            writer.WriteStartDocument()
            writer.WriteStartElement("SimBase.Document")
            writer.WriteStartAttribute("Type")
            writer.WriteValue(planType)
            writer.WriteEndAttribute()
            writer.WriteStartAttribute("version")
            writer.WriteValue(planVersion)
            writer.WriteEndAttribute()
            writer.WriteElementString("Descr", "AceXML Document")

            writer.WriteStartElement("FlightPlan.FlightPlan")

            Call writer.WriteElementString("Title", sf.dep.icao.Trim & " to " & sf.arr.icao.Trim)
            If sf.isIFR = True Then
                Call writer.WriteElementString("FPType", "IFR")
            Else
                Call writer.WriteElementString("FPType", "VFR")
            End If
            ' Unlike writeFlightPlan, no RouteType element is written.
            Dim sAlt As String = crzAlt.ToString("#0000")
            Call writer.WriteElementString("CruisingAlt", sAlt)
            Call writer.WriteElementString("DepartureID", sf.dep.icao.Trim)
            Call writer.WriteElementString("DepartureLLA", _
                                           createLLA(sf.dep.loc.Lat, sf.dep.loc.Lon, sf.dep.alt))
            Call writer.WriteElementString("DestinationID", sf.arr.icao.Trim)
            Call writer.WriteElementString("DestinationLLA", _
                                           createLLA(sf.arr.loc.Lat, sf.arr.loc.Lon, sf.arr.alt))
            Call writer.WriteElementString("Descr", sf.dep.icao.Trim & ", " & sf.arr.icao.Trim)
            Call writer.WriteElementString("DepartureName", sf.dep.name.Trim)
            Call writer.WriteElementString("DestinationName", sf.arr.name.Trim)

            writer.WriteStartElement("AppVersion")
            Call writer.WriteElementString("AppVersionMajor", "10")
            Call writer.WriteElementString("AppVersionBuild", "62615")
            writer.WriteEndElement() 'appversion

            'departure airport
            writer.WriteStartElement("ATCWaypoint")
            ' Only the two airport waypoints follow the header: the departure, then the arrival.
            writer.WriteStartAttribute("id")
            Dim pid As String = sf.dep.icao.Trim
            writer.WriteValue(pid)
            writer.WriteEndAttribute()
            Call writer.WriteElementString("ATCWaypointType", "Airport")
            Call writer.WriteElementString("WorldPosition", _
                                           createLLA(sf.dep.loc.Lat, sf.dep.loc.Lon, sf.dep.alt))
            writer.WriteStartElement("ICAO")
            Call writer.WriteElementString("ICAOIdent", sf.dep.icao.Trim)
            writer.WriteEndElement()
            writer.WriteEndElement()

            'arrival airport
            writer.WriteStartElement("ATCWaypoint")
            writer.WriteStartAttribute("id")
            Dim aid As String = sf.arr.icao.Trim
            writer.WriteValue(aid)
            writer.WriteEndAttribute()
            Call writer.WriteElementString("ATCWaypointType", "Airport")
            Call writer.WriteElementString("WorldPosition", _
                                           createLLA(sf.arr.loc.Lat, sf.arr.loc.Lon, sf.arr.alt))
            writer.WriteStartElement("ICAO")
            Call writer.WriteElementString("ICAOIdent", sf.arr.icao.Trim)
            writer.WriteEndElement()
            writer.WriteEndElement()

            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.WriteEndDocument()
            writer.Flush()


        End Using

    End Sub

    ''' <summary>
    ''' Writes a VFR AceXML plan whose departure and destination are both apt, so the header and
    ''' both waypoints carry the same ident, name and position.
    ''' </summary>
    Private Sub writeTouchAndGoPlan(ByVal PlanFileName As String, _
                                    ByRef apt As airport_information, _
                                    ByVal crzAlt As Double)

        If apt Is Nothing Then Exit Sub

        'Create the XmlWriterSettings object.
        Dim planType As String = "AceXML"
        Dim planVersion As String = "1,0"

        Dim settings As XmlWriterSettings
        settings = New XmlWriterSettings()
        settings.Indent = True
        settings.NewLineOnAttributes = False

        'Create the XmlWriter object and write some content.
        Using writer As XmlWriter = XmlWriter.Create(PlanFileName, settings)
            writer.WriteStartDocument()
            writer.WriteStartElement("SimBase.Document")
            writer.WriteStartAttribute("Type")
            writer.WriteValue(planType)
            writer.WriteEndAttribute()
            writer.WriteStartAttribute("version")
            writer.WriteValue(planVersion)
            writer.WriteEndAttribute()
            writer.WriteElementString("Descr", "AceXML Document")

            writer.WriteStartElement("FlightPlan.FlightPlan")

            Call writer.WriteElementString("Title", apt.icao.Trim & " to " & apt.icao.Trim)
            ' Always VFR, whatever the airport.
            Call writer.WriteElementString("FPType", "VFR")

            Dim sAlt As String = crzAlt.ToString("#0000")
            Call writer.WriteElementString("CruisingAlt", sAlt)
            Call writer.WriteElementString("DepartureID", apt.icao.Trim)
            Call writer.WriteElementString("DepartureLLA", _
                                           createLLA(apt.loc.Lat, apt.loc.Lon, apt.alt))
            Call writer.WriteElementString("DestinationID", apt.icao.Trim)
            Call writer.WriteElementString("DestinationLLA", _
                                           createLLA(apt.loc.Lat, apt.loc.Lon, apt.alt))
            Call writer.WriteElementString("Descr", apt.icao.Trim & ", " & apt.icao.Trim)
            Call writer.WriteElementString("DepartureName", apt.name.Trim)
            Call writer.WriteElementString("DestinationName", apt.name.Trim)

            writer.WriteStartElement("AppVersion")
            Call writer.WriteElementString("AppVersionMajor", "10")
            Call writer.WriteElementString("AppVersionBuild", "62615")
            writer.WriteEndElement() 'appversion

            'departure airport
            writer.WriteStartElement("ATCWaypoint")
            writer.WriteStartAttribute("id")
            Dim pid As String = apt.icao.Trim
            writer.WriteValue(pid)
            writer.WriteEndAttribute()
            Call writer.WriteElementString("ATCWaypointType", "Airport")
            Call writer.WriteElementString("WorldPosition", _
                                           createLLA(apt.loc.Lat, apt.loc.Lon, apt.alt))
            writer.WriteStartElement("ICAO")
            Call writer.WriteElementString("ICAOIdent", apt.icao.Trim)
            writer.WriteEndElement()
            writer.WriteEndElement()

            'arrival airport
            writer.WriteStartElement("ATCWaypoint")
            ' The return waypoint repeats the departure airport exactly.
            writer.WriteStartAttribute("id")
            Dim aid As String = apt.icao.Trim
            writer.WriteValue(aid)
            writer.WriteEndAttribute()
            Call writer.WriteElementString("ATCWaypointType", "Airport")
            Call writer.WriteElementString("WorldPosition", _
                                           createLLA(apt.loc.Lat, apt.loc.Lon, apt.alt))
            writer.WriteStartElement("ICAO")
            Call writer.WriteElementString("ICAOIdent", apt.icao.Trim)
            writer.WriteEndElement()
            writer.WriteEndElement()

            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.WriteEndDocument()
            writer.Flush()


        End Using

    End Sub

    ''' <summary>
    ''' Formats a position as the LLA text used in the plans. It writes a hemisphere letter,
    ''' degrees, whole minutes and seconds to two decimals for latitude, then the same for
    ''' longitude, then a signed altitude to two decimals. Example: lat 40.5, lon -73.25 and alt 13
    ''' give N, 40, 30 and 0.00, then W, 73, 15 and 0.00, then +13.00.
    ''' </summary>
    Private Function createLLA(ByVal lat As Double, _
                               ByVal lon As Double, _
                               ByVal alt As Double) As String

        Dim retStr As String = String.Empty
        Dim sign As String = String.Empty
        Dim latSign As String = String.Empty
        Dim latDeg As Integer = 0
        Dim latMin As Single = 0
        Dim latSec As Single = 0
        Dim lonSign As String = String.Empty
        Dim lonDeg As Integer = 0
        Dim lonMin As Single = 0
        Dim lonSec As Single = 0

        Dim dCh As String = Chr(176)
        Dim mCh As String = "'"
        Dim sCh As String = Chr(34)

        ' Placeholders {2}, {4} and {6} are the degree, minute and second marks, shared by both
        ' coordinates; {11} and {12} are the altitude sign and magnitude.
        retStr = "{0}{1}{2} {3}{4} {5}{6}, {7}{8}{2} {9}{4} {10}{6}, {11}{12}"

        'convert the lat to deg, min, sec
        If lat >= 0 Then
            ' Zero latitude counts as north.
            latSign = "N"
        Else
            latSign = "S"
        End If
        Dim test As Double = Math.Abs(lat)
        ' Fix truncates the absolute value, so the hemisphere letter alone carries the sign:
        ' -73.25 gives W with 73 degrees.
        latDeg = CInt(Fix(test))
        ' Fractional degrees times 60 give minutes, so 0.25 gives 15; the fraction left in the
        ' minutes times 60 gives the seconds.
        latMin = CSng((test - latDeg) * 60)
        ' Seconds are derived from the Single minutes value, so they carry Single precision before
        ' formatting.
        latSec = CSng((latMin - Fix(latMin)) * 60)

        'convert lon to deg min sec
        If lon >= 0 Then
            lonSign = "E"
        Else
            lonSign = "W"
        End If
        test = Math.Abs(lon)
        lonDeg = CInt(Fix(test))
        lonMin = CSng((test - lonDeg) * 60)
        lonSec = CSng((lonMin - Fix(lonMin)) * 60)

        'create alt sign
        If alt >= 0 Then
            ' The sign is written separately and Math.Abs strips it from the number, so -20 prints
            ' as -20.00.
            sign = "+"
        Else
            sign = "-"
        End If

        ' FormatNumber follows the current regional settings, so the decimal and grouping
        ' separators depend on the machine's culture; TriState.True forces a leading zero before
        ' the decimal point.
        retStr = String.Format(retStr, _
                               latSign, latDeg, dCh, FormatNumber(Fix(latMin), 0), mCh, FormatNumber(latSec, 2, TriState.True), _
                               sCh, lonSign, lonDeg, FormatNumber(Fix(lonMin), 0), FormatNumber(lonSec, 2, TriState.True), _
                               sign, FormatNumber(Math.Abs(alt), 2, TriState.True))

        Return retStr

    End Function

End Class
