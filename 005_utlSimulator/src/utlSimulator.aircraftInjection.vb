' Builds the AI traffic handed to the simulator: parked aircraft at nearby airports, airborne
' flights with written flight plans, and touch-and-go general aviation at quiet airports. Each
' generator reads the shared airport list, the flights collection, settings and limits, filters
' candidates, attaches a repaint title, and raises one event with the batch only when it is not
' empty. update_distance_to_airports must run first, because the ground and touch-and-go
' generators select airports by the dist it stores. retrieve_repaint is shared by all three and
' advances per-fleet state on every call.
Imports NodaTime
Imports System.IO
Imports System.Math

Imports AviationMath.fgMath
Imports AviationMath.Location
Imports System.Xml.Serialization
Imports DataContainers
Imports DataContainers.FltSim
Imports utlSimulator.search
Imports utlSimulator.utlSimulator
Imports DataContainers.fltinfo
Imports DataContainers.UI
Imports DataContainers.utlGlobal
Imports AviationMath
Imports DataContainers.AircraftDB
Imports DataContainers.World
Imports DataContainers.MapLibrary


Partial Public Class utlSimulator
    Inherits PropertyChange

#Region "Classes"
#Region "Events"
    'Create Ground aircraft
    'create flightplan aircraft
    'create touch and go aircraft
#End Region
#End Region
#Region "Functions"
    ''' <summary>
    ''' Produces parked aircraft only while the user is at or below the on-ground altitude, and only
    ''' for airports whose stored distance is within range.
    ''' </summary>
    Private Sub generate_ground_aircraft()
        'this sub will generate aircraft that should be sitting at airports
        Dim g As New List(Of onGround_Information)
        'first check to see if we are NOT at a high altitude
        If userAltitude > settings.simSettings.ongroundAltitude Then Exit Sub
        'now go to try and load schedules from the airports closest to the 
        'user and spawn them
        Dim o_apts As List(Of airport_information)
        ' Airports exactly at ongroundDistance are included.
        o_apts = (From apts As airport_information In info.airports Where apts.dist <= settings.simSettings.ongroundDistance).ToList

        If o_apts Is Nothing Then Exit Sub
        'if we get here then we should have a list of airports to grab ground aircraft from
        For Each apt As airport_information In o_apts
            ' Collects ground schedule entries for each nearby airport at the current zulu time
            ' into one list.
            g.AddRange(find_onGround(zulu, apt.icao, True))
        Next

        ' Domestic mode keeps only entries found in the allow-lists; tracking mode drops entries
        ' found in the block-lists. A list left as Nothing does not filter at all.
        If settings.limitInSim Then
            Select Case settings.limitType
                Case simLimitType.domestic
                    If Not settings.showDomestic Then
                        ' Hiding domestic traffic means keeping only international entries. If
                        ' both flags are off, the two filters together leave nothing.
                        g = (From plns In g Where plns.intl = True).ToList
                    End If
                    If Not settings.showInternational Then
                        g = (From plns In g Where plns.intl = False).ToList
                    End If
                    If limits.eqpList IsNot Nothing Then
                        g = (From plns In g Where limits.eqpList.Contains(plns.eCode)).ToList
                    End If
                    If limits.airList IsNot Nothing Then
                        g = (From plns In g Where limits.airList.Contains(plns.oCode)).ToList
                    End If
                    If limits.aptList IsNot Nothing Then
                        g = (From plns In g Where limits.aptList.Contains(plns.icao)).ToList
                    End If
                Case simLimitType.tracking
                    If Not settings.showDomestic Then
                        g = (From plns In g Where plns.intl = True).ToList
                    End If
                    If Not settings.showInternational Then
                        g = (From plns In g Where plns.intl = False).ToList
                    End If
                    If limits.not_eqpList IsNot Nothing Then
                        g = (From plns In g Where Not limits.not_eqpList.Contains(plns.eCode)).ToList
                    End If
                    If limits.not_airList IsNot Nothing Then
                        g = (From plns In g Where Not limits.not_airList.Contains(plns.oCode)).ToList
                    End If
                    If limits.not_aptList IsNot Nothing Then
                        g = (From plns In g Where Not limits.not_aptList.Contains(plns.icao)).ToList
                    End If
            End Select
        End If

        ' Drops any ground aircraft whose flight number is already used by an active flight, so
        ' the same flight is not spawned twice. The match uses the number alone, not carrier or
        ' airport.
        Dim t_acIds As List(Of Integer) = (From fltPlans As simFlight In flights Select fltPlans.fltNum).Distinct.ToList
        g = (From ground_p In g Where Not t_acIds.Contains(ground_p.fltnum)).ToList
        For Each grp As onGround_Information In g
            ' Each retrieve_repaint call uses up a one-time repaint or moves the fleet's rotation
            ' on, even if the entry is later removed.
            grp.title = retrieve_repaint(grp.cCode, grp.oCode, grp.eCode)
            ' Flight number -1 marks an entry with no airline, so it gets no callsign.
            grp.callsign = IIf(grp.fltnum = -1, String.Empty, AirlineByCode(info.airlines, grp.oCode).callsign)
            ' Reuses the acID of a matching active flight, or an empty string when none matches.
            grp.simID = get_utl_id(grp.cCode, grp.oCode, grp.fltnum, grp.icao)
        Next
        ' Entries with no usable repaint are removed before the event is raised.
        g.RemoveAll(Function(plns As onGround_Information) String.IsNullOrEmpty(plns.title))
        If g.Count > 0 Then
            RaiseEvent fs_groundAircraftReady(g)
        End If
    End Sub
    ''' <summary>
    ''' Looks for a flight that matches on all four keys: number, carrier code, operator code and
    ''' departure ICAO. It returns the first match's acID.
    ''' </summary>
    Private Function get_utl_id(ByVal cCode As String, ByVal oCode As String, ByVal fn As Integer, ByVal icao As String) As String
        'find already made flight numbers for this flights code and return the flight number
        For Each fltPlns As simFlight In flights.ToList
            If fltPlns.fltNum = fn AndAlso fltPlns.car.code = cCode AndAlso fltPlns.oper.code = oCode AndAlso fltPlns.dep.icao = icao Then
                Return fltPlns.acID
            End If
        Next
        Return String.Empty
    End Function
    ''' <summary>
    ''' Selects flights that should already be airborne when the simulator loads them.
    ''' </summary>
    Private Sub generate_flightplan_aircraft()
        'This routine will generate flight plan data for all the aircraft loaded in the simulator at startup
        Dim fltPlanList As New List(Of enroute_Information)
        ' Only flights arriving at airports flagged defaultSet are eligible.
        Dim d_apts As List(Of String) = (From apt In info.airports Where apt.defaultSet = True Select apt.icao).ToList
        Dim fp As List(Of simFlight) = (From fPlans As simFlight In flights Where fPlans.fltInProgress = False).ToList

        fp = (From fplans As simFlight In fp Where d_apts.Contains(fplans.arr.icao)).ToList

        ' User flights, landed flights, flights without dpt_AT and flights flagged showVatsimID
        ' are excluded, one filter at a time.
        fp = (From fplans As simFlight In fp Where fplans.userFlight = False).ToList
        fp = (From fplans As simFlight In fp Where fplans.isLanded = False).ToList
        fp = (From fplans As simFlight In fp Where fplans.dpt_AT).ToList
        fp = (From fplans As simFlight In fp Where fplans.showVatsimID = False).ToList

        ' Uses the same limit rules as ground traffic, but reads codes from the flight objects,
        ' and the airport filter checks the departure ICAO.
        If settings.limitInSim Then
            Select Case settings.limitType
                Case simLimitType.domestic
                    If Not settings.showDomestic Then
                        fp = (From plns In fp Where plns.intl = True).ToList
                    End If
                    If Not settings.showInternational Then
                        fp = (From plns In fp Where plns.intl = False).ToList
                    End If
                    If limits.eqpList IsNot Nothing Then
                        fp = (From plns In fp Where limits.eqpList.Contains(plns.equip.code)).ToList
                    End If
                    If limits.airList IsNot Nothing Then
                        fp = (From plns In fp Where limits.airList.Contains(plns.oper.code)).ToList
                    End If
                    If limits.aptList IsNot Nothing Then
                        fp = (From plns In fp Where limits.aptList.Contains(plns.dep.icao)).ToList
                    End If
                Case simLimitType.tracking
                    If Not settings.showDomestic Then
                        fp = (From plns In fp Where plns.intl = True).ToList
                    End If
                    If Not settings.showInternational Then
                        fp = (From plns In fp Where plns.intl = False).ToList
                    End If
                    If limits.not_eqpList IsNot Nothing Then
                        fp = (From plns In fp Where Not limits.not_eqpList.Contains(plns.equip.code)).ToList
                    End If
                    If limits.not_airList IsNot Nothing Then
                        fp = (From plns In fp Where Not limits.not_airList.Contains(plns.oper.code)).ToList
                    End If
                    If limits.not_aptList IsNot Nothing Then
                        fp = (From plns In fp Where Not limits.not_aptList.Contains(plns.dep.icao)).ToList
                    End If
            End Select
        End If

        For Each plns In fp
            ' fsCount is set on every flight that passed the filters, including flights dropped
            ' below for having no title or plan.
            plns.fsCount = 2
            ' Each flight plan file is written here, during object creation, before the
            ' empty-value check can reject the entry.
            Dim temp_fPlans As New enroute_Information With {.cCode = plns.car.code, _
                                                        .oCode = plns.oper.code, _
                                                        .eCode = plns.equip.code, _
                                                        .icao = plns.dep.icao, _
                                                        .arr = plns.arr.icao, _
                                                        .fltnum = plns.fltNum, _
                                                        .acftID = plns.connectID, _
                                                        .simID = plns.acID, _
                                                        .tailNumber = plns.tailNumber, _
                                                        .title = retrieve_repaint(plns.car.code, plns.oper.code, plns.equip.code), _
                                                        .planName = write_ai_flight_plan(plns), _
                                                        .pct = plns.curSimPos.pct, _
                                                        .isGA = plns.isGA, _
                                                        .density = plns.density, _
                                                        .callsign = IIf(plns.isGA, String.Empty, plns.oper.callsign)}
            ' An entry needs both a repaint title and a written plan name to be sent.
            If temp_fPlans.title = String.Empty OrElse temp_fPlans.planName = String.Empty Then Continue For
            fltPlanList.Add(temp_fPlans)
        Next

        If fltPlanList.Count > 0 Then
            RaiseEvent fs_flightPlanAircraftReady(fltPlanList)
        End If

    End Sub
    ''' <summary>
    ''' Touch-and-go traffic is generic GA, so it is skipped when limits are on and domestic traffic
    ''' is hidden.
    ''' </summary>
    Private Sub generate_touch_and_go_aircraft()
        Static _acID As Integer = 0
        'this routine will generate aircraft that will be sitting at an airport making a touch and go
        Dim fltPlanList As New List(Of enroute_Information)
        'check to see if we have limits
        If settings.limitInSim AndAlso Not settings.showDomestic Then Exit Sub
        'now check to see if we are too high up to create ground traffic
        If userAltitude > settings.simSettings.ongroundAltitude Then Exit Sub
        'if we get here we don't have limits so first grab airports within the maximum airport range
        Dim aptList = (From apts As airport_information In info.airports Where apts.dist <= settings.simSettings.ongroundDistance AndAlso apts.tgSet = False).ToList
        ' Only airports not yet marked tgSet are considered, so each airport gets touch-and-go
        ' traffic at most once.
        If aptList Is Nothing Then Exit Sub
        'now we have airports, create planes based on runway info
        For Each apt As airport_information In aptList

            ' Airports that appear as origin or destination in any schedule get no touch-and-go
            ' traffic. tgSet is marked in both branches, so each airport is visited once.
            If Not airport_has_commercial(apt) Then
                apt.tgSet = True

                ' The small-ramp count sets how many aircraft are made: 1 or 2 gives one, 3 or 4
                ' gives two, and any other value, including 0, gives three.
                Select Case apt.parking.sml_ramp
                    Case 1, 2
                        Dim t_tgAC As enroute_Information = create_tag_item(apt)
                        ' Here Continue For skips to the next airport, since this case has no
                        ' inner loop.
                        If t_tgAC Is Nothing Then Continue For
                        If t_tgAC.title = String.Empty OrElse t_tgAC.planName = String.Empty Then Continue For
                        fltPlanList.Add(t_tgAC)
                    Case 3, 4
                        For k As Integer = 0 To 1
                            Dim t_tgAC As enroute_Information = create_tag_item(apt)
                            ' Inside the For k loop, Continue For only skips this attempt and the
                            ' next k is still tried.
                            If t_tgAC Is Nothing Then Continue For
                            If t_tgAC.title = String.Empty OrElse t_tgAC.planName = String.Empty Then Continue For
                            fltPlanList.Add(t_tgAC)
                        Next
                    Case Else
                        For k As Integer = 0 To 2
                            Dim t_tgAC As enroute_Information = create_tag_item(apt)
                            If t_tgAC Is Nothing Then Continue For
                            If t_tgAC.title = String.Empty OrElse t_tgAC.planName = String.Empty Then Continue For
                            fltPlanList.Add(t_tgAC)
                        Next
                End Select
            Else
                apt.tgSet = True
            End If
        Next

        ' With limits on, only the equipment, operator and airport lists are applied; the domestic
        ' and international flags were handled at entry.
        If fltPlanList.Count = 0 Then Exit Sub

        If settings.limitInSim Then
            Select Case settings.limitType
                Case simLimitType.domestic
                    If limits.eqpList IsNot Nothing Then
                        fltPlanList = (From plns In fltPlanList Where limits.eqpList.Contains(plns.eCode)).ToList
                    End If
                    If limits.airList IsNot Nothing Then
                        fltPlanList = (From plns In fltPlanList Where limits.airList.Contains(plns.oCode)).ToList
                    End If
                    If limits.aptList IsNot Nothing Then
                        fltPlanList = (From plns In fltPlanList Where limits.aptList.Contains(plns.icao)).ToList
                    End If
                Case simLimitType.tracking
                    If limits.not_eqpList IsNot Nothing Then
                        fltPlanList = (From plns In fltPlanList Where Not limits.not_eqpList.Contains(plns.eCode)).ToList
                    End If
                    If limits.not_airList IsNot Nothing Then
                        fltPlanList = (From plns In fltPlanList Where Not limits.not_airList.Contains(plns.oCode)).ToList
                    End If
                    If limits.not_aptList IsNot Nothing Then
                        fltPlanList = (From plns In fltPlanList Where Not limits.not_aptList.Contains(plns.icao)).ToList
                    End If
            End Select
        End If

        If fltPlanList.Count > 0 Then
            RaiseEvent fs_touchAndGoAircraftReady(fltPlanList)
        End If
    End Sub
    ''' <summary>
    ''' Looks up the fleet by the key CARRIER.OPERATOR.EQUIPMENT, with each part trimmed and
    ''' upper-cased; for example " abc", "def", "b738" gives "ABC.DEF.B738". It returns an empty
    ''' string when no fleet or paint is found.
    ''' </summary>
    Private Function retrieve_repaint(ByVal c As String, ByVal o As String, ByVal e As String) As String
        Dim t_paint As String
        Dim r_fleet As repaint_fleet = RepaintInformation(repaintsInfo.repaints, c.Trim.ToUpper & "." & _
                                                          o.Trim.ToUpper & "." & e.Trim.ToUpper)
        retrieve_repaint = String.Empty
        If r_fleet IsNot Nothing Then
            ' One-time paints are used first, in order, and each one is removed once returned.
            If r_fleet.onceList.Count > 0 Then
                retrieve_repaint = r_fleet.onceList.First
                r_fleet.onceList.RemoveAt(0)
            Else
                ' Otherwise paints rotate round-robin through the bucket, starting at curindex.
                If r_fleet.repaintBucket.Count > 0 Then
                    t_paint = r_fleet.repaintBucket(r_fleet.curindex)
                    If Not settings.useGenericPaints Then
                        ' When generic paints are off, a paint whose name contains the marker
                        ' substring, in any case, is rejected as empty.
                        retrieve_repaint = IIf(InStr(t_paint.ToLower, "daedalus") > 0, String.Empty, t_paint)
                    Else
                        retrieve_repaint = t_paint
                    End If
                    ' The index advances even when the paint was rejected and wraps to zero; with
                    ' 3 paints, index 2 goes to 0.
                    r_fleet.curindex = IIf(r_fleet.curindex + 1 >= r_fleet.repaintBucket.Count, 0, r_fleet.curindex + 1)
                Else
                    retrieve_repaint = String.Empty
                End If
            End If
        End If
    End Function
    Private Sub update_distance_to_airports()
        For Each apt As airport_information In info.airports
            Try
                ' Recomputes each airport's distance from the user's current location.
                apt.dist = DistanceBetweenPoints(userLocation, apt.loc)
            Catch ex As Exception
                ' An airport whose distance cannot be computed gets infinity, so every range check
                ' of the form dist <= limit excludes it.
                apt.dist = Double.PositiveInfinity
            End Try
        Next
    End Sub
#End Region
#Region "Private Support Functions"
    ''' <summary>
    ''' Returns True when any schedule lists the airport as departure or arrival; touch-and-go
    ''' generation skips such airports.
    ''' </summary>
    Private Function airport_has_commercial(ByRef aptInfo As airport_information) As Boolean
        Dim sched_list As List(Of flight_schedule)
        Dim apt_icao As String = aptInfo.icao

        sched_list = (From sch In sched.flight Where sch.dep = apt_icao Or sch.arr = apt_icao).ToList

        If sched_list.Count > 0 Then
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Returns Nothing when the airport is missing, the country rules for its ISO code are not
    ''' found, or no tail number can be made.
    ''' </summary>
    Private Function create_tag_item(ByVal aptInfo As airport_information) As enroute_Information
        ' Static, so the ID counter persists across calls and gives each touch-and-go aircraft its
        ' own ID, starting at 100000.
        Static tag_id As Integer = 100000
        Dim c_info As country_information

        If aptInfo Is Nothing Then Return Nothing
        'get country information
        c_info = CountryByISO(info.country_rules, aptInfo.iso)
        If c_info Is Nothing Then Return Nothing
        'now write tail number
        Dim t_tailNumber As String = generate_tail_number(c_info)
        If t_tailNumber = String.Empty Then Return Nothing

        ' Uses the fixed generic codes, flight number -1 and no callsign, which matches how the
        ' ground path treats -1 as having no airline.
        Dim t_tagItem As New FltSim.enroute_Information With {.cCode = "XXX", _
                                                    .oCode = "XXX", _
                                                    .eCode = "GL0", _
                                                    .icao = aptInfo.icao, _
                                                    .fltnum = -1, _
                                                    .acftID = tag_id, _
                                                    .simID = String.Empty, _
                                                    .tailNumber = t_tailNumber, _
                                                    .title = retrieve_repaint("XXX", "XXX", "GL0"), _
                                                    .planName = write_touch_and_go_plan(aptInfo), _
                                                    .pct = 0, _
                                                    .isGA = True, _
                                                    .density = 100, _
                                                    .callsign = String.Empty, _
                                                    .dist = 0.0}
        'increment aircraft tag value
        tag_id += 1
        ' The counter goes up only when an item is returned, so rejected airports do not use an
        ' ID.
        Return t_tagItem
    End Function
    ''' <summary>
    ''' Appends one line, equipment|carrier|operator with each part trimmed, to the generic aircraft
    ''' list in the product folder. Opening with append set to True creates the file if it is
    ''' missing.
    ''' </summary>
    Private Sub write_generic_repaint(ByVal cName As String, ByVal oName As String, ByVal eCode As String)
        Dim r_path As String = productPath & "\generic_aircraft.txt"
        Dim sw As New StreamWriter(r_path, True)
        Dim l As String = eCode.Trim & "|" & cName.Trim & "|" & oName.Trim
        sw.WriteLine(l)
        sw.Close()
    End Sub

#End Region

End Class
