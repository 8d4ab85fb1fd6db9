' Writes simulator flight plan files in AceXML (.pln) form, picks the cruise altitudes they use,
' and builds lists of strings from per-country character rules. write_ai_flight_plan gets a level
' from get_cruise_altitude, which runs target_altitude and then finalize_altitude. It then tries
' find_existing_plan, and only if that returns an empty path does it write a new file with
' writeFlightPlan or writeDirectFlightPlan. write_touch_and_go_plan follows the same pattern for a
' single airport through writeTouchAndGoPlan, reusing any file that already has the same name. All
' three writers share one element layout and format every position with createLLA.
Imports NodaTime
Imports System.Xml
Imports System.IO
Imports DataContainers.aircraft
Imports DataContainers.fltinfo
Imports DataContainers.logs
Imports DataContainers.schedule
Imports DataContainers.UI
Imports DataContainers.contacts
Imports DataContainers.incident_reports
Imports DataContainers.acars.popup_information
Imports DataContainers.airports
Imports DataContainers.utlGlobal
Imports AviationMath.AviationMath
Imports utlActiveSimulator.utlActiveSimulator_functionOptions
Imports DataContainers.simulators.sim_helpers
Imports DataContainers.utlGlobal.SimType

Partial Public Class utlActiveSimulator
    Inherits PropertyChange

    '
    ' allow to refer this object to data, application, and other data objects
    '
    Private _settings As DataContainers.UI.settings_information
    Private _info As DataContainers.fltinfo.default_information

    ''' <summary>
    ''' Setting this replaces the whole list reference and raises a change notification for
    ''' "addons". Changes made inside the list raise none.
    ''' </summary>
    Public Property addons() As List(Of DataContainers.fltinfo.addon_schedule)
        Get
            Return _addons
        End Get
        Set(ByVal value As List(Of DataContainers.fltinfo.addon_schedule))
            _addons = value
            OnPropertyChanged("addons")
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other properties in this part of the class, the setter raises no change
    ''' notification, so bound listeners do not see updates to this path.
    ''' </summary>
    Public Property productDataPath() As String
        Get
            Return _productDataPath
        End Get
        Set(ByVal value As String)
            _productDataPath = value

        End Set
    End Property
    Public Property productPath() As String
        Get
            Return _productPath
        End Get
        Set(ByVal Value As String)
            _productPath = Value
            OnPropertyChanged("productPath")
        End Set
    End Property
    Public Property settings() As DataContainers.UI.settings_information
        Get
            Return _settings
        End Get
        Set(ByVal Value As DataContainers.UI.settings_information)
            _settings = Value
            OnPropertyChanged("settings")
        End Set
    End Property
    Public Property info() As DataContainers.fltinfo.default_information
        Get
            Return _info
        End Get
        Set(ByVal Value As DataContainers.fltinfo.default_information)
            _info = Value
            OnPropertyChanged("info")
        End Set
    End Property


    ''' <summary>
    ''' Expands each rule into a set of strings, then concatenates one item from each set in nested
    ''' order until at least req strings exist. For example, rules "N", "1-2" and "A-B" give the
    ''' sets {N}, {1,2} and {A,B}, which can yield N1A, N1B, N2A and N2B in the order
    ''' RandomizeStringList leaves each set.
    ''' </summary>
    Private Function create_tail_bucket_ordered(ByVal ci As country_information, ByVal req As Integer) As List(Of String)

        Dim ns As New List(Of String)

        Dim cs As New List(Of List(Of String))

        ' Each rule produces one set, and the set's position in cs decides which character
        ' position it fills in the result.
        For Each rule As String In ci.rules

            Dim sl As New List(Of String)

            ' A rule is a colon-separated list of tokens. Each token is either a literal value or
            ' a range written "start-end".
            Dim chars() As String = rule.Split(":"c)

            If chars.Count > 0 Then

                For Each num As String In chars

                    Dim value As String = num
                    ' The InStr test only detects a hyphen. The range itself is parsed with Split,
                    ' so only the first two hyphen-separated parts are used.
                    Dim pos As Integer = InStr(1, value, "-", CompareMethod.Text)

                    If pos > 0 Then

                        Dim spl() As String = value.Split("-"c)

                        ' When both ends are numeric, every integer in between is added, so "1-3"
                        ' gives 1, 2, 3. CInt drops leading zeros, so "01-03" also gives "1", "2",
                        ' "3".
                        If IsNumeric(spl(0)) And IsNumeric(spl(1)) Then

                            Dim st As Integer = CInt(spl(0))
                            Dim en As Integer = CInt(spl(1))

                            For i As Integer = st To en

                                sl.Add(i.ToString)

                            Next

                        Else

                            ' For non-numeric ends, the character codes of the first characters
                            ' are used, so "A-C" gives A, B, C. If start is greater than end, the
                            ' loop adds nothing.
                            Dim st As Integer = Asc(Trim(spl(0)))
                            Dim en As Integer = Asc(Trim(spl(1)))

                            For i As Integer = st To en

                                sl.Add(Chr(i))

                            Next

                        End If

                    Else

                        ' A token without a hyphen is added unchanged and can be longer than one
                        ' character.
                        sl.Add(value)

                    End If

                Next

            End If

            ' Each set goes through RandomizeStringList before it is stored, so the order of the
            ' combined output follows whatever order that call leaves.
            RandomizeStringList(sl)
            cs.Add(sl)

        Next

        ' The number of rules chooses how deep the nesting goes. With zero rules or more than six,
        ' no case matches and the empty list is returned.
        Select Case cs.Count

            Case 1

                For Each c1 As String In cs(0)

                    Dim x1 As String = c1
                    ns.Add(x1)

                    If ns.Count >= req Then
                        Return ns
                    End If

                Next

            ' The req check runs only after a full pass over the innermost set. The result can
            ' therefore exceed req by up to one innermost set's size minus one.
            Case 2

                For Each c1 As String In cs(0)
                    For Each c2 As String In cs(1)

                        Dim x2 As String = c1 & c2
                        ns.Add(x2)

                    Next
                    If ns.Count >= req Then
                        Return ns
                    End If
                Next

            Case 3

                For Each c1 As String In cs(0)
                    For Each c2 As String In cs(1)
                        For Each c3 As String In cs(2)

                            Dim x3 As String = c1 & c2 & c3
                            ns.Add(x3)

                        Next
                        If ns.Count >= req Then
                            Return ns
                        End If
                    Next
                Next

            Case 4

                For Each c1 As String In cs(0)
                    For Each c2 As String In cs(1)
                        For Each c3 As String In cs(2)
                            For Each c4 As String In cs(3)

                                Dim x4 As String = c1 & c2 & c3 & c4
                                ns.Add(x4)

                            Next
                            If ns.Count >= req Then
                                Return ns
                            End If
                        Next
                    Next
                Next

            Case 5

                For Each c1 As String In cs(0)
                    For Each c2 As String In cs(1)
                        For Each c3 As String In cs(2)
                            For Each c4 As String In cs(3)
                                For Each c5 As String In cs(4)

                                    Dim x5 As String = c1 & c2 & c3 & c4 & c5
                                    ns.Add(x5)

                                Next
                                If ns.Count >= req Then
                                    Return ns
                                End If
                            Next
                        Next
                    Next
                Next

            Case 6

                For Each c1 As String In cs(0)
                    For Each c2 As String In cs(1)
                        For Each c3 As String In cs(2)
                            For Each c4 As String In cs(3)
                                For Each c5 As String In cs(4)
                                    For Each c6 As String In cs(5)

                                        Dim x6 As String = c1 & c2 & c3 & c4 & c5 & c6
                                        ns.Add(x6)

                                    Next
                                    If ns.Count >= req Then
                                        Return ns
                                    End If
                                Next
                            Next
                        Next
                    Next
                Next

        End Select

        ' Reached when every combination has been produced and there are still fewer than req, so
        ' the caller can receive fewer strings than it asked for.
        Return ns

    End Function

    ''' <summary>
    ''' Returns the path of a plan file for the aircraft. The altitude is computed first because it
    ''' is part of both the reuse lookup and the new file's name.
    ''' </summary>
    Private Function write_ai_flight_plan(ByRef sa As simAircraft) As String

        ' get_cruise_altitude randomises altitudes of 21000 and above. Two calls for the same
        ' route can therefore give different levels and different file names.
        Dim ci As Integer = get_cruise_altitude(sa)
        '
        ' If a flight plan matching the criteria exists, it is reused.
        '
        Dim fpa As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\VelmeVik\utLive"
        ' A non-empty return from find_existing_plan is taken as a usable plan path and returned
        ' without writing anything.
        Dim pln As String = find_existing_plan(fpa, sa, ci)
        If pln <> String.Empty Then
            Return pln
        End If
        '
        ' If no plan is found, a new one is created and returned to the calling process
        '
        Dim fpn As String = fpa & "\Flight Plans\Flight Simulator\" & sa.dep.icao.Trim & "_" & sa.arr.icao.Trim & "_" & ci.ToString("00000") & ".pln"
        ' Plan type 3 writes only the two airports. Every other type goes to writeFlightPlan,
        ' which also writes the intermediate legs.
        If sa.planType = 3 Then
            writeDirectFlightPlan(fpn, sa, ci)
        Else
            writeFlightPlan(fpn, sa, ci)
        End If
        Return fpn
    End Function

    ''' <summary>
    ''' Builds a plan that departs from and returns to the same airport. The file name alone decides
    ''' reuse.
    ''' </summary>
    Private Function write_touch_and_go_plan(ByRef apt As DataContainers.fltinfo.airport_information) As String

        ' Field elevation is rounded to hundreds with CInt, which uses banker's rounding, and 3000
        ' is added. An elevation of 1234 gives 1200 + 3000 = 4200, so the file is named
        ' ICAO_ICAO_04200.pln.
        Dim crzAlt As Integer = CInt(apt.alt / 100) * 100 + 3000
        Dim fpa As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\VelmeVik\utLive"
        Dim fpn As String = fpa & "\Flight Plans\Flight Simulator\" & apt.icao.Trim & "_" & apt.icao.Trim & "_" & crzAlt.ToString("00000") & ".pln"
        If My.Computer.FileSystem.FileExists(fpn) Then
            Return fpn
        End If
        writeTouchAndGoPlan(fpn, apt, crzAlt)
        Return fpn
    End Function

    ''' <summary>
    ''' Writes a full plan: departure airport, then the intermediate legs as intersections, then
    ''' arrival airport. It needs sa.flightPlan, sa.dep and sa.arr to be filled in.
    ''' </summary>
    Private Sub writeFlightPlan(ByVal PlanFileName As String, ByRef sa As simAircraft, ByVal crzAlt As Double)

        ' Without a flight plan, no file is created, but the caller still returns the path it
        ' built.
        If sa.flightPlan Is Nothing Then Exit Sub

        ' These values are written as the root's Type and version attributes, and "1,0" is written
        ' exactly with its comma.
        Dim PlanFileType As String = "AceXML"
        Dim PlanFileVersion As String = "1,0"

        Dim settings As XmlWriterSettings = New XmlWriterSettings
        settings.Indent = True
        settings.NewLineOnAttributes = False

        ' The Using block disposes the writer and closes the file even if writing fails partway
        ' through. XmlWriter.Create overwrites any existing file of that name.
        Using Writer As XmlWriter = XmlWriter.Create(PlanFileName, settings)

            Writer.WriteStartDocument()

            Writer.WriteStartElement("SimBase.Document") 'Start Document
            Writer.WriteStartAttribute("Type")
            Writer.WriteValue(PlanFileType)
            Writer.WriteEndAttribute()

            Writer.WriteStartAttribute("version")
            Writer.WriteValue(PlanFileVersion)
            Writer.WriteEndAttribute()
            Writer.WriteElementString("Descr", "AceXML Document")
            Writer.WriteStartElement("FlightPlan.FlightPlan") 'Start Flight Plan

            Dim fpds As String = sa.dep.icao.Trim & " to " & sa.arr.icao.Trim
            Writer.WriteElementString("Title", fpds)
            If sa.isIFR Then
                Writer.WriteElementString("FPType", "IFR")
            Else
                Writer.WriteElementString("FPType", "VFR")
            End If
            ' Plan types 0, 1 and 2 map to HighAlt, LowAlt and VOR. Any other value writes no
            ' RouteType element at all.
            Select Case sa.planType
                Case 0 ' jet
                    Writer.WriteElementString("RouteType", "HighAlt")
                Case 1 ' prop
                    Writer.WriteElementString("RouteType", "LowAlt")
                Case 2 ' GA
                    Writer.WriteElementString("RouteType", "VOR")
            End Select

            ' The "#0000" format pads to at least four digits, so 900 gives "0900", 4200 gives
            ' "4200" and 35000 gives "35000". Any fraction is rounded away.
            Dim crzAltitude As String = crzAlt.ToString("#0000")
            Writer.WriteElementString("CruisingAlt", crzAltitude)
            Writer.WriteElementString("DepartureID", sa.dep.icao.Trim)
            Writer.WriteElementString("DepartureLLA", createLLA(sa.dep.loc.Lat, sa.dep.loc.Lon, sa.dep.alt))
            Writer.WriteElementString("DestinationID", sa.arr.icao.Trim)
            Writer.WriteElementString("DestinationLLA", createLLA(sa.arr.loc.Lat, sa.arr.loc.Lon, sa.arr.alt))
            Writer.WriteElementString("Descr", sa.dep.icao.Trim & ", " & sa.arr.icao.Trim)
            Writer.WriteElementString("DepartureName", sa.dep.name.Trim)
            Writer.WriteElementString("DestinationName", sa.arr.name.Trim)
            Writer.WriteStartElement("AppVersion")
            Writer.WriteElementString("AppVersionMajor", "10")
            Writer.WriteElementString("AppVersionBuild", "62615")
            Writer.WriteEndElement() 'End App Version

            ' The departure airport is always the first waypoint and uses its field elevation in
            ' WorldPosition.
            Writer.WriteStartElement("ATCWaypoint") 'Start ATC Waypoint
            Writer.WriteStartAttribute("id")
            Dim awid As String = sa.dep.icao.Trim
            Writer.WriteValue(awid)
            Writer.WriteEndAttribute()
            Writer.WriteElementString("ATCWaypointType", "Airport")
            Writer.WriteElementString("WorldPosition", createLLA(sa.dep.loc.Lat, sa.dep.loc.Lon, sa.dep.alt))
            Writer.WriteStartElement("ICAO")
            Writer.WriteElementString("ICAOIdent", sa.dep.icao.Trim)
            Writer.WriteEndElement() 'End ICAO
            Writer.WriteEndElement() 'End ATC Waypoint
            '
            ' Start of waypoint elements
            '
            If sa.planType <> 3 Then
                ' The loop skips the first and last legs, because the departure and arrival are
                ' written as Airport waypoints instead. With fewer than three legs it writes
                ' nothing.
                For i As Integer = 1 To sa.flightPlan.legs.Count - 2
                    Writer.WriteStartElement("ATCWaypoint") 'Start ATC Waypoint
                    Writer.WriteStartAttribute("id")
                    Dim wpid As String = sa.flightPlan.legs(i).ident
                    Writer.WriteValue(wpid)
                    Writer.WriteEndAttribute()
                    Writer.WriteElementString("ATCWaypointType", "Intersection")
                    ' Intermediate waypoints are always written at altitude 0, and each leg's
                    ' ident serves as both the id attribute and ICAOIdent.
                    Writer.WriteElementString("WorldPosition", createLLA(sa.flightPlan.legs(i).loc.Lat, sa.flightPlan.legs(i).loc.Lon, 0))
                    Writer.WriteStartElement("ICAO")
                    Writer.WriteElementString("ICAOIdent", wpid)
                    Writer.WriteEndElement() 'End ICAO
                    Writer.WriteEndElement() 'End ATC Waypoint
                Next
            End If

            ' The arrival airport is always the last waypoint. The elements must close in reverse
            ' order of opening, FlightPlan and then SimBase.Document, for the XML to be well
            ' formed.
            Writer.WriteStartElement("ATCWaypoint") 'Start ATC Waypoint
            Writer.WriteStartAttribute("id")
            Dim awid1 As String = sa.arr.icao.Trim
            Writer.WriteValue(awid1)
            Writer.WriteEndAttribute()
            Writer.WriteElementString("ATCWaypointType", "Airport")
            Writer.WriteElementString("WorldPosition", createLLA(sa.arr.loc.Lat, sa.arr.loc.Lon, sa.arr.alt))
            Writer.WriteStartElement("ICAO")
            Writer.WriteElementString("ICAOIdent", sa.arr.icao.Trim)
            Writer.WriteEndElement() 'End ICAO
            Writer.WriteEndElement() 'End ATC Waypoint

            Writer.WriteEndElement() 'End Flight Plan
            Writer.WriteEndElement() 'End Document
            Writer.WriteEndDocument()

            Writer.Flush()

        End Using

    End Sub

    ''' <summary>
    ''' Same header and airport waypoints as writeFlightPlan, but with no RouteType and no
    ''' intermediate waypoints. The file lists only departure and arrival.
    ''' </summary>
    Private Sub writeDirectFlightPlan(ByVal PlanFileName As String, ByRef sa As simAircraft, ByVal crzAlt As Double)

        ' Only the existence of the flight plan is checked here. Its legs are never read.
        If sa.flightPlan Is Nothing Then Exit Sub

        Dim PlanFileType As String = "AceXML"
        Dim PlanFileVersion As String = "1,0"

        Dim settings As XmlWriterSettings = New XmlWriterSettings
        settings.Indent = True
        settings.NewLineOnAttributes = False

        Using Writer As XmlWriter = XmlWriter.Create(PlanFileName, settings)

            Writer.WriteStartDocument()

            Writer.WriteStartElement("SimBase.Document") 'Start Document
            Writer.WriteStartAttribute("Type")
            Writer.WriteValue(PlanFileType)
            Writer.WriteEndAttribute()

            Writer.WriteStartAttribute("version")
            Writer.WriteValue(PlanFileVersion)
            Writer.WriteEndAttribute()
            Writer.WriteElementString("Descr", "AceXML Document")
            Writer.WriteStartElement("FlightPlan.FlightPlan") 'Start Flight Plan

            Dim fpds As String = sa.dep.icao.Trim & " to " & sa.arr.icao.Trim
            Writer.WriteElementString("Title", fpds)
            If sa.isIFR Then
                Writer.WriteElementString("FPType", "IFR")
            Else
                Writer.WriteElementString("FPType", "VFR")
            End If

            Dim crzAltitude As String = crzAlt.ToString("#0000")
            Writer.WriteElementString("CruisingAlt", crzAltitude)
            Writer.WriteElementString("DepartureID", sa.dep.icao.Trim)
            Writer.WriteElementString("DepartureLLA", createLLA(sa.dep.loc.Lat, sa.dep.loc.Lon, sa.dep.alt))
            Writer.WriteElementString("DestinationID", sa.arr.icao.Trim)
            Writer.WriteElementString("DestinationLLA", createLLA(sa.arr.loc.Lat, sa.arr.loc.Lon, sa.arr.alt))
            Writer.WriteElementString("Descr", sa.dep.icao.Trim & ", " & sa.arr.icao.Trim)
            Writer.WriteElementString("DepartureName", sa.dep.name.Trim)
            Writer.WriteElementString("DestinationName", sa.arr.name.Trim)
            Writer.WriteStartElement("AppVersion")
            Writer.WriteElementString("AppVersionMajor", "10")
            Writer.WriteElementString("AppVersionBuild", "62615")
            Writer.WriteEndElement() 'End App Version

            Writer.WriteStartElement("ATCWaypoint") 'Start ATC Waypoint
            Writer.WriteStartAttribute("id")
            Dim awid As String = sa.dep.icao.Trim
            Writer.WriteValue(awid)
            Writer.WriteEndAttribute()
            Writer.WriteElementString("ATCWaypointType", "Airport")
            Writer.WriteElementString("WorldPosition", createLLA(sa.dep.loc.Lat, sa.dep.loc.Lon, sa.dep.alt))
            Writer.WriteStartElement("ICAO")
            Writer.WriteElementString("ICAOIdent", sa.dep.icao.Trim)
            Writer.WriteEndElement() 'End ICAO
            Writer.WriteEndElement() 'End ATC Waypoint

            Writer.WriteStartElement("ATCWaypoint") 'Start ATC Waypoint
            Writer.WriteStartAttribute("id")
            Dim awid1 As String = sa.arr.icao.Trim
            Writer.WriteValue(awid1)
            Writer.WriteEndAttribute()
            Writer.WriteElementString("ATCWaypointType", "Airport")
            Writer.WriteElementString("WorldPosition", createLLA(sa.arr.loc.Lat, sa.arr.loc.Lon, sa.arr.alt))
            Writer.WriteStartElement("ICAO")
            Writer.WriteElementString("ICAOIdent", sa.arr.icao.Trim)
            Writer.WriteEndElement() 'End ICAO
            Writer.WriteEndElement() 'End ATC Waypoint

            Writer.WriteEndElement() 'End Flight Plan
            Writer.WriteEndElement() 'End Document
            Writer.WriteEndDocument()

            Writer.Flush()

        End Using

    End Sub

    ''' <summary>
    ''' Writes a plan whose departure and destination are the same airport. It is always VFR with
    ''' two identical Airport waypoints.
    ''' </summary>
    Private Sub writeTouchAndGoPlan(ByVal PlanFileName As String, ByRef apt As DataContainers.fltinfo.airport_information, ByVal crzAlt As Double)

        If apt Is Nothing Then Exit Sub

        Dim PlanFileType As String = "AceXML"
        Dim PlanFileVersion As String = "1,0"

        Dim settings As XmlWriterSettings = New XmlWriterSettings
        settings.Indent = True
        settings.NewLineOnAttributes = False

        Using Writer As XmlWriter = XmlWriter.Create(PlanFileName, settings)

            Writer.WriteStartDocument()

            Writer.WriteStartElement("SimBase.Document") 'Start Document
            Writer.WriteStartAttribute("Type")
            Writer.WriteValue(PlanFileType)
            Writer.WriteEndAttribute()

            Writer.WriteStartAttribute("version")
            Writer.WriteValue(PlanFileVersion)
            Writer.WriteEndAttribute()
            Writer.WriteElementString("Descr", "AceXML Document")
            Writer.WriteStartElement("FlightPlan.FlightPlan") 'Start Flight Plan

            ' The title repeats the same ICAO code on both sides, for example "EGKB to EGKB".
            Dim fpds As String = apt.icao.Trim & " to " & apt.icao.Trim
            Writer.WriteElementString("Title", fpds)

            Writer.WriteElementString("FPType", "VFR")

            Dim crzAltitude As String = crzAlt.ToString("#0000")
            Writer.WriteElementString("CruisingAlt", crzAltitude)
            Writer.WriteElementString("DepartureID", apt.icao.Trim)
            Writer.WriteElementString("DepartureLLA", createLLA(apt.loc.Lat, apt.loc.Lon, apt.alt))
            Writer.WriteElementString("DestinationID", apt.icao.Trim)
            Writer.WriteElementString("DestinationLLA", createLLA(apt.loc.Lat, apt.loc.Lon, apt.alt))
            Writer.WriteElementString("Descr", apt.icao.Trim & ", " & apt.icao.Trim)
            Writer.WriteElementString("DepartureName", apt.name.Trim)
            Writer.WriteElementString("DestinationName", apt.name.Trim)
            Writer.WriteStartElement("AppVersion")
            Writer.WriteElementString("AppVersionMajor", "10")
            Writer.WriteElementString("AppVersionBuild", "62615")
            Writer.WriteEndElement() 'End App Version

            Writer.WriteStartElement("ATCWaypoint") 'Start ATC Waypoint
            Writer.WriteStartAttribute("id")
            Dim awid As String = apt.icao.Trim
            Writer.WriteValue(awid)
            Writer.WriteEndAttribute()
            Writer.WriteElementString("ATCWaypointType", "Airport")
            Writer.WriteElementString("WorldPosition", createLLA(apt.loc.Lat, apt.loc.Lon, apt.alt))
            Writer.WriteStartElement("ICAO")
            Writer.WriteElementString("ICAOIdent", apt.icao.Trim)
            Writer.WriteEndElement() 'End ICAO
            Writer.WriteEndElement() 'End ATC Waypoint

            Writer.WriteStartElement("ATCWaypoint") 'Start ATC Waypoint
            Writer.WriteStartAttribute("id")
            Dim awid1 As String = apt.icao.Trim
            Writer.WriteValue(awid1)
            Writer.WriteEndAttribute()
            Writer.WriteElementString("ATCWaypointType", "Airport")
            Writer.WriteElementString("WorldPosition", createLLA(apt.loc.Lat, apt.loc.Lon, apt.alt))
            Writer.WriteStartElement("ICAO")
            Writer.WriteElementString("ICAOIdent", apt.icao.Trim)
            Writer.WriteEndElement() 'End ICAO
            Writer.WriteEndElement() 'End ATC Waypoint

            Writer.WriteEndElement() 'End Flight Plan
            Writer.WriteEndElement() 'End Document
            Writer.WriteEndDocument()

            Writer.Flush()

        End Using

    End Sub
    ''' <summary>
    ''' Formats a position as hemisphere letter, degrees, whole minutes and seconds to two decimals,
    ''' followed by a signed altitude. For example, 51.4775, -0.4614, 83 gives N51° 28' 39.00", W0°
    ''' 27' 41.04", +83.00.
    ''' </summary>
    Private Function createLLA(ByVal lat As Double, ByVal lon As Double, ByVal alt As Double) As String

        Dim lla As String = String.Empty

        Dim ltDir As String = String.Empty
        Dim lnDir As String = String.Empty
        Dim ltDeg As Integer = 0
        Dim ltMin As Single = 0
        Dim ltSec As Single = 0

        Dim degSym As String
        Dim primeSym As String = "'"
        Dim dubPrimeSym As String = """"

        Dim FormatString As String
        Dim afVal As String = String.Empty

        Dim lnDeg As Integer = 0
        Dim lnMin As Single = 0
        Dim lnSec As Single = 0

        ' Character code 176 is the degree sign placed after both the latitude and longitude
        ' degrees.
        degSym = Chr(176)

        ' Placeholders 2, 4 and 6 are reused for both coordinates, so latitude and longitude share
        ' the same symbols and spacing.
        FormatString = "{0}{1}{2} {3}{4} {5}{6}, {7}{8}{2} {9}{4} {10}{6}, {11}{12}"

        If lat >= 0 Then
            ltDir = "N"
        Else
            ltDir = "S"
        End If

        ' Degrees are the truncated absolute value and minutes are the fraction times 60. For
        ' 51.4775, that gives 51 degrees and 28.65 minutes.
        Dim v As Double = Math.Abs(lat)
        ltDeg = CInt(Fix(v))
        ltMin = CSng((v - ltDeg) * 60)
        ' Seconds come from the fractional minutes times 60, so 0.65 gives 39.00. Minutes are held
        ' as Single, so the last decimal of the seconds can carry rounding error.
        ltSec = (ltMin - Fix(ltMin)) * 60

        If lon >= 0 Then
            lnDir = "E"
        Else
            lnDir = "W"
        End If

        v = Math.Abs(lon)
        lnDeg = CInt(Fix(v))
        lnMin = CSng((v - lnDeg) * 60)
        lnSec = (lnMin - Fix(lnMin)) * 60

        ' Zero altitude gets "+". The magnitude is then written separately from the sign.
        If alt >= 0 Then
            afVal = "+"
        Else
            afVal = "-"
        End If

        ' FormatNumber with TriState.True keeps a leading zero, so a value under 1 prints as
        ' "0.xx". Whole minutes are printed with no decimals.
        lla = String.Format(FormatString, ltDir, ltDeg, degSym, FormatNumber(Fix(ltMin), 0), primeSym, FormatNumber(ltSec, 2, TriState.True), dubPrimeSym, lnDir, lnDeg, FormatNumber(Fix(lnMin), 0), FormatNumber(lnSec, 2, TriState.True), afVal, FormatNumber(Math.Abs(alt), 2, TriState.True))

        Return lla

    End Function

    ''' <summary>
    ''' Chooses a cruise level from the aircraft's nominal cruise altitude, the direction of flight
    ''' and the route distance.
    ''' </summary>
    Public Function get_cruise_altitude(ByRef sa As simAircraft) As Integer

        ' Without a flight plan there is no distance to check, so the aircraft's configured
        ' altitude is returned unchanged.
        If sa.flightPlan Is Nothing Then
            Return sa.equip.crzAlt
        End If

        ' Headings from 0 up to but not including 180 count as eastbound and get odd thousands.
        ' All other headings get even thousands.
        Dim d As Double = AviationMath.AviationMath.HeadingBetweenPoints(sa.dep.loc, sa.arr.loc)
        Dim dir As Integer = If(d >= 0 AndAlso d < 180, 1, 0)
        Dim ci As Integer = target_altitude(sa.equip.crzAlt, CBool(IIf(dir <> 0, True, False)))
        ' The field elevation is converted with CInt before the climb is computed, and the route
        ' distance comes from the flight plan.
        ci = finalize_altitude(ci, CInt(sa.dep.alt), sa.flightPlan.distance, sa.equip.crzSpd)
        Return ci

    End Function

    ''' <summary>
    ''' Lowers the target in 2000-foot steps until the climb fits, then may shift levels of 21000
    ''' and above by ±2000. Moving in 2000-foot steps keeps the odd or even parity that
    ''' target_altitude set.
    ''' </summary>
    Private Function finalize_altitude(ByVal target As Integer, ByVal depAlt As Integer, ByVal dist As Double, ByVal crzSpd As Double) As Integer

        '
        ' the cruise altitude must not be less than 60% of the distance in
        ' the first 15 minutes of the flight, otherwise the aircraft may not
        ' climb to cruise in time and fly level after 15 minutes which causes
        ' a problem with flight plan tracking.
        '
        Dim climb As Integer = target - depAlt
        ' The climb is divided by 1500, a fixed rate per minute, to give the minutes needed to
        ' reach cruise.
        Dim chkdst As Double = climb / 1500
        ' This is the time, in minutes, to fly 60% of the distance at cruise speed. Distance 100
        ' at speed 450 gives 60 / 450 × 60 = 8 minutes.
        Dim tstdst As Double = (dist * 0.6) / crzSpd * 60
        ' Continuing that example from a target of 35000 and a departure elevation of 0: 23.3
        ' minutes is greater than 8, so the target drops step by step to 11000, where 7.3 ≤ 8.
        ' Recursion always stops once the climb is zero or negative, because chkdst is then not
        ' positive.
        If chkdst > tstdst Then
            target = target - 2000
            Return finalize_altitude(target, depAlt, dist, crzSpd)
        End If

        ' try some variation to give a random appearance to the aircraft
        ' 1 equals lower, 2 equals no change, larger is higher

        Randomize()
        ' Randomize reseeds from the system timer, and l is 1, 2 or 3 with equal chance.
        Dim l As Integer = CInt(Int(3 * Rnd() + 1))
        ' Below 21000 the checked target is returned as is. At or above 21000, one third of calls
        ' go 2000 lower, one third stay the same and one third go 2000 higher.
        If target >= 21000 Then
            Select Case l
                Case 1
                    Return target - 2000
                Case 2
                    Return target
                Case Else
                    Return target + 2000
            End Select
        End If
        Return target

    End Function

    ''' <summary>
    ''' Adjusts the altitude so its thousands count has the parity the direction calls for. For
    ''' example, 34000 eastbound becomes 35000, and 35000 westbound becomes 36000.
    ''' </summary>
    Private Function target_altitude(ByVal crzAlt As Integer, ByVal useOdd As Boolean) As Integer

        ' CInt rounds to the nearest thousand using banker's rounding. An altitude such as 34500
        ' rounds to 34, so its parity is judged as even, and any added 1000 keeps the 500 offset.
        Dim lvl As Integer = CInt(crzAlt / 1000)
        Select Case useOdd
            Case True
                If IsOdd(lvl) Then
                    Return crzAlt
                Else
                    Return crzAlt + 1000
                End If
            Case Else
                If IsOdd(lvl) Then
                    Return crzAlt + 1000
                Else
                    Return crzAlt
                End If
        End Select

    End Function

End Class
