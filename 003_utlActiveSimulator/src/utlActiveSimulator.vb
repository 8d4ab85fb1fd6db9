' Sets up the simulator's data: it loads reference data on airports, aircraft, airlines, countries
' and fallbacks from XML, merges any pending update file into it and writes the result back, then
' loads binary flight-plan offsets before handing off to the repaint, schedule, tail-number and
' weather loaders. It also builds a week of general aviation round trips for each airport, sizes
' each airport's fleet from its ramp counts, converts local minutes to zulu with NodaTime zone
' data, and appends the flights to a schedule list. The shared info object connects these steps:
' load_default_information fills it, the update routines replace its entries, and the schedule
' builders read it, so it must be loaded before any of them run. All times are integer minutes,
' and helper functions wrap them into one week.
Option Strict On
Option Explicit On
Option Infer Off

Imports Microsoft
Imports Microsoft.VisualBasic
Imports System
Imports System.Object

Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Imports NodaTime

Imports System.Collections.Generic
Imports AviationMath.AviationMath
Imports Location = AviationMath.Location

Imports DataContainers
Imports DataContainers.UI
Imports DataContainers.fltinfo
Imports DataContainers.fltinfo.Weather
Imports DataContainers.FltSim
Imports DataContainers.utlGlobal

Partial Public Class utlActiveSimulator : Inherits PropertyChange
    Public Event fs_groundAircraftReady As fs_groundAircraftReadyEventHandler
    Public Event fs_enrouteAircraftReady As fs_enrouteAircraftReadyEventHandler
    Public Event fs_touchAndGoAircraftReady As fs_touchAndGoAircraftReadyEventHandler
    Public Event fs_flightPlanAircraftReady As fs_flightPlanAircraftReadyEventHandler

    Public Event fs_boardUpdated As fs_boardUpdatedEventHandler
    Public Event fs_updateAircraftPlan As fs_updateAircraftPlanEventHandler
    Public Event fs_removeAircraftByTailNumber As fs_removeAircraftByTailNumberEventHandler

    ''' <summary>
    ''' CheckUpdateNewInformation and load_default_information both read XML through this
    ''' serializer, and neither method creates it, so it must be assigned before either one runs.
    ''' </summary>
    Private DefaultInformation_Serializer As XmlSerializer
    Private AddonInformation_Serializer As XmlSerializer
    Private RepaintInformation_Serializer As XmlSerializer

    Private _productDataPath As String
    Private _productPath As String

    Private _maintenanceMax As Integer = 5

    'FS Related Timing Variables
    Private _use24Hour As Boolean
    Private _userLocation As Location

    ''' <summary>
    ''' Starts at 720, which is twelve hours in the same minute units used by every time value here.
    ''' </summary>
    Private _zulu As Integer = 12 * 60

    Private _aircraftWriter As StreamWriter

    Private weatherSerializer As XmlSerializer


    Private Shared _thisInstance As utlActiveSimulator

    ''' <summary>
    ''' Opens a read stream to settings.connectivityAddress and closes it at once, without reading
    ''' anything from it; any exception, including one caused by a malformed address, counts as no
    ''' connection.
    ''' </summary>
    Private Function internetAvailable() As Boolean
        Try
            Using Client As New System.Net.WebClient()
                Using Stream As System.IO.Stream = Client.OpenRead(settings.connectivityAddress)
                    Return True
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    Private Function IsOdd(ByVal Var As Integer) As Boolean
        ' AND with 1 keeps only the lowest bit, so negative odd values such as -3 also give True.
        IsOdd = CBool(Var And 1)
    End Function
    Private Function limit_time(ByVal inTime As Integer) As Integer
        ' Shifts a value by a single week only, so a value more than one week outside the range
        ' stays outside it, and a value exactly equal to utMinutesInWeek is left unchanged.
        If inTime > utMinutesInWeek Then inTime -= utMinutesInWeek
        If inTime < 0 Then inTime += utMinutesInWeek
        Return inTime
    End Function

    Public Function GetRandom(ByVal min As Integer, ByVal max As Integer) As Integer
        Return simRandom.Next(min, max)
    End Function
    ''' <summary>
    ''' Returns the UTC offset in minutes of the airport's isoTZ zone at the given minute of the
    ''' current day; a zone at UTC-5 gives -300. The Tzdb indexer throws if the trimmed ID is not a
    ''' known zone.
    ''' </summary>
    Private Function calculate_zulu_offset(ByVal local As Integer, ByVal apt As airport_information) As Integer
        Dim tzProvider As IDateTimeZoneProvider = DateTimeZoneProviders.Tzdb
        Dim tz As DateTimeZone = tzProvider(apt.isoTZ.Trim())
        Dim inst As Instant = Instant.FromUnixTimeSeconds(get_epoch_seconds(local))

        Dim tz_offset As Offset = tz.GetUtcOffset(inst)
        Return CInt(tz_offset.ToTimeSpan().TotalMinutes)
    End Function
    ''' <summary>
    ''' Works like limit_time except that exactly utMinutesInWeek wraps to 0, so any input within
    ''' one week of the range lands in 0 to utMinutesInWeek - 1.
    ''' </summary>
    Private Function safe_ut_time(ByVal inTime As Integer) As Integer
        If inTime >= utMinutesInWeek Then inTime -= utMinutesInWeek
        If inTime < 0 Then inTime += utMinutesInWeek

        Return inTime
    End Function

    Private Function get_epoch_seconds(ByVal utlZulu As Integer) As Long
        ' The Mod keeps only the minute of the day and the result is placed on the current date,
        ' so 420 on any weekday becomes 07:00 today, expressed as whole seconds since the Unix
        ' epoch; this lets the zone lookup use the current daylight saving state.
        Dim zoneMinutes As Integer = utlZulu Mod utMinutesInDay
        Dim epoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
        Dim current As DateTime = New DateTime(Now.Year, Now.Month, Now.Day, 0, 0, 0)

        current = current.AddMinutes(zoneMinutes)

        Dim difference As System.TimeSpan = current.Subtract(epoch)
        Dim seconds As Long = 0L

        seconds = CLng(difference.TotalSeconds)
        Return CLng(seconds)

    End Function

    ''' <summary>
    ''' Shuffles the list in place: each position swaps with a randomly chosen position from itself
    ''' to the end. An empty list gives mNumber = -1, so the loop does not run.
    ''' </summary>
    Private Sub RandomizeMaintenance(ByRef maintenanceList As List(Of Integer))
        Dim theGenerator As New Random
        Dim mNumber, rNumber, stash As Integer

        mNumber = maintenanceList.Count - 1

        For index As Integer = 0 To mNumber
            ' Next excludes its upper bound, so mNumber + 1 lets the last element be picked; index
            ' itself can also be picked, which leaves that element in place.
            rNumber = theGenerator.Next(index, mNumber + 1)
            stash = maintenanceList(rNumber)
            maintenanceList(rNumber) = maintenanceList(index)
            maintenanceList(index) = stash
        Next
    End Sub

    ''' <summary>
    ''' Uses the same in-place shuffle as RandomizeMaintenance, applied to a list of repaint
    ''' strings.
    ''' </summary>
    Private Sub RandomizeRepaintBucket(ByRef bucket As List(Of String))
        Dim theGenerator As New Random
        Dim mNumber, rNumber As Integer
        Dim stash As String

        mNumber = bucket.Count - 1

        For index As Integer = 0 To mNumber
            rNumber = theGenerator.Next(index, mNumber + 1)
            stash = bucket(rNumber)
            bucket(rNumber) = bucket(index)
            bucket(index) = stash
        Next
    End Sub
    ''' <summary>
    ''' Uses the same in-place shuffle, applied to a list of integer IDs.
    ''' </summary>
    Private Sub RandomizePercentage(ByRef ids As List(Of Integer))
        Dim theGenerator As New Random
        Dim mNumber, rNumber, stash As Integer

        mNumber = ids.Count - 1

        For index As Integer = 0 To mNumber
            rNumber = theGenerator.Next(index, mNumber + 1)
            stash = ids(rNumber)
            ids(rNumber) = ids(index)
            ids(index) = stash
        Next
    End Sub

    ''' <summary>
    ''' Uses the same in-place shuffle, applied to any list of strings.
    ''' </summary>
    Private Sub RandomizeStringList(ByRef theList As List(Of String))
        Dim theGenerator As New Random
        Dim mNumber, rNumber As Integer
        Dim stash As String

        mNumber = theList.Count - 1

        For index As Integer = 0 To mNumber
            rNumber = theGenerator.Next(index, mNumber + 1)
            stash = theList(rNumber)
            theList(rNumber) = theList(index)
            theList(index) = stash
        Next
    End Sub

    ''' <summary>
    ''' Merges information_NEW.xml into the loaded info one category at a time, matching entries by
    ''' key, then writes the whole of info over information.xml. With doDelete set to False the
    ''' update file stays on disk and is merged again on the next call.
    ''' </summary>
    Public Sub CheckUpdateNewInformation(ByVal doDelete As Boolean)
        Dim dataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive"
        Dim newInfoFile As String = dataPath & "\Data\information_NEW.xml"
        If File.Exists(newInfoFile) Then
            Dim newInfo As default_information
            Using reader As New StreamReader(newInfoFile)
                newInfo = CType(DefaultInformation_Serializer.Deserialize(reader), default_information)
            End Using
            If newInfo IsNot Nothing Then
                Dim backupFile As String
                Dim infoFile As String = dataPath & "\Data\information.xml"
                backupFile = dataPath & "\Data\information.utb"
                ' The .utb backup is copied from the update file itself, and only when no backup
                ' exists yet, so later merges never overwrite it.
                If Not File.Exists(backupFile) Then
                    File.Copy(newInfoFile, backupFile, True)
                End If
                ' Every routine below needs info to be loaded already; each one replaces or adds
                ' entries and then re-sorts its list by key.
                updateAirports(newInfo)
                updateAircraft(newInfo)
                updateAirlines(newInfo)
                updateCountries(newInfo)
                updateFallbacks(newInfo)
                Dim writer As New StreamWriter(infoFile)
                ' The serializer is built from info's runtime type here;
                ' DefaultInformation_Serializer is not reused for writing.
                Dim serializer As New XmlSerializer(info.GetType())
                serializer.Serialize(writer, info)
                writer.Close()
                If doDelete Then
                    File.Delete(newInfoFile)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Merges by replacing whole records: every existing airport whose ICAO matches an incoming one
    ''' is removed first, then clones of all incoming airports are added. Because all removals
    ''' happen before any adds, two incoming airports with the same ICAO both end up in the list.
    ''' </summary>
    Private Sub updateAirports(ByRef newInfo As default_information)
        For Each newAirport As airport_information In newInfo.airports
            info.airports.RemoveAll(Function(existing As airport_information) existing.icao = newAirport.icao)
        Next
        For Each apt As airport_information In newInfo.airports
            info.airports.Add(CType(apt.Clone(), airport_information))
        Next
        ' The new records were appended at the end, so the list is sorted again; the sort takes
        ' inclusive low and high indices.
        sort.ascending.SortRoutines.Airports_ByICAO(0, info.airports.Count - 1, info.airports)
    End Sub

    ''' <summary>
    ''' Uses the same remove-then-add merge as updateAirports, keyed on aircraft code.
    ''' </summary>
    Private Sub updateAircraft(ByRef newInfo As default_information)
        For Each newAircraft As aircraft_information In newInfo.aircraft
            info.aircraft.RemoveAll(Function(existing As aircraft_information) existing.code = newAircraft.code)
        Next
        For Each acft As aircraft_information In newInfo.aircraft
            info.aircraft.Add(CType(acft.Clone(), aircraft_information))
        Next
        sort.ascending.SortRoutines.Aircraft_ByCode(0, info.aircraft.Count - 1, info.aircraft)
    End Sub

    ''' <summary>
    ''' Unlike the other update routines, this updates airlines in place. A matching airline keeps
    ''' its existing object and receives only code, iata, name, callsign and country, so any other
    ''' fields it holds survive; unknown codes are added as clones.
    ''' </summary>
    Private Sub updateAirlines(ByRef newInfo As default_information)
        Dim existing As airline_information
        For Each newAirline As airline_information In newInfo.airlines
            existing = search.SearchRoutines.AirlineByCode(info.airlines, newAirline.code)
            If existing IsNot Nothing Then
                With existing
                    .code = newAirline.code
                    .iata = newAirline.iata
                    .name = newAirline.name
                    .callsign = newAirline.callsign
                    .country = newAirline.country
                End With
            Else
                info.airlines.Add(CType(newAirline.Clone(), airline_information))
            End If
        Next
        sort.ascending.SortRoutines.Airlines_ByCode(0, info.airlines.Count - 1, info.airlines)
    End Sub

    ''' <summary>
    ''' Uses the same remove-then-add merge, keyed on the country's iso value.
    ''' </summary>
    Private Sub updateCountries(ByRef newInfo As default_information)
        For Each newCountry As country_information In newInfo.country_rules
            info.country_rules.RemoveAll(Function(existing As country_information) existing.iso = newCountry.iso)
        Next
        For Each country As country_information In newInfo.country_rules
            info.country_rules.Add(CType(country.Clone(), country_information))
        Next
        sort.ascending.SortRoutines.CountryByISO(0, info.country_rules.Count - 1, info.country_rules)
    End Sub

    ''' <summary>
    ''' Uses the same remove-then-add merge, keyed on code; fallbacks are sorted only here, because
    ''' sort_default_information leaves them out.
    ''' </summary>
    Private Sub updateFallbacks(ByRef newInfo As default_information)
        For Each newFallback As fallback_information In newInfo.fallbacks
            info.fallbacks.RemoveAll(Function(existing As fallback_information) existing.code = newFallback.code)
        Next
        For Each fallback As fallback_information In newInfo.fallbacks
            info.fallbacks.Add(CType(fallback.Clone(), fallback_information))
        Next
        sort.ascending.SortRoutines.Fallbacks_ByCode(0, info.fallbacks.Count - 1, info.fallbacks)
    End Sub

    ''' <summary>
    ''' The order matters: the merge needs info loaded, sorting follows the merge, and the other
    ''' loaders come after. Any exception skips all remaining steps and is shown in a critical
    ''' message box with the full exception text; it is not rethrown.
    ''' </summary>
    Private Sub load_external_data()
        Try
            load_default_information()
            ' The merge is skipped outside runtime usage mode, so opening a designer does not
            ' rewrite information.xml or delete the update file.
            If System.ComponentModel.LicenseManager.UsageMode = System.ComponentModel.LicenseUsageMode.Runtime Then
                CheckUpdateNewInformation(True)
            End If
            sort_default_information()
            load_plan_dictionary()
            load_repaints()
            load_schedule_files()
            generate_tail_numbers()
            setup_weather_system()
        Catch ex As Exception
            Dim message As String = "Ultimate Traffic Live encountered an error while loading exeternal data into the simulation engine.  Error: " & ex.ToString()
            MsgBox(message, MsgBoxStyle.Critical, "Ultimate Traffic Live")
        End Try
    End Sub

    ''' <summary>
    ''' Fills _plansDictionary with one inner dictionary per .utp file, keyed by the file name
    ''' without its extension. Each file is binary: an Int32 count followed by that many records,
    ''' each read by the flight_plan_offset constructor.
    ''' </summary>
    Private Sub load_plan_dictionary()
        Dim planDir As DirectoryInfo
        Dim planFiles As FileInfo()
        Dim planPath As String
        Dim dataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive"
        Dim fsPlanPath As String = dataPath & "\Flight Plans\Flight Simulator"
        ' Creating the subfolder also creates its parent, so GetFiles below succeeds on a first
        ' run; only files directly in the parent folder are scanned.
        If Not My.Computer.FileSystem.DirectoryExists(fsPlanPath) Then
            My.Computer.FileSystem.CreateDirectory(fsPlanPath)
        End If
        planPath = dataPath & "\Flight Plans\"
        planDir = New DirectoryInfo(planPath)
        planFiles = planDir.GetFiles()
        Dim plans As Dictionary(Of String, flight_plan_offset)
        Dim planName As String
        Dim planCount As Integer
        Dim fStream As FileStream
        Dim reader As BinaryReader
        Dim plan As flight_plan_offset
        Dim planKey As String
        For Each planFile As FileInfo In planFiles
            ' The extension test is lower-cased, but Replace is case-sensitive, so a file ending
            ' in ".UTP" keeps that ending in its planName.
            If Right(planFile.FullName.Trim().ToLower(), 4) = ".utp" Then
                plans = New Dictionary(Of String, flight_plan_offset)
                planName = Replace(planFile.Name, ".utp", String.Empty)
                fStream = New FileStream(planFile.FullName, FileMode.Open)
                reader = New BinaryReader(fStream)
                Try
                    planCount = reader.ReadInt32()
                    For index As Integer = 0 To planCount - 1
                        plan = New flight_plan_offset(reader)
                        ' The key combines ICAO, procedure, RNAV and low values, so only the first
                        ' record read for each combination is kept and later duplicates in the
                        ' same file are dropped.
                        planKey = plan.icao.Trim() & "_" & plan.proc.ToString() & "_" & plan.rnav.ToString() & "_" & plan.low.ToString()
                        ' The second argument only receives output; the new flight_plan_offset
                        ' passed in is thrown away.
                        If Not plans.TryGetValue(planKey, New flight_plan_offset()) Then
                            plans.Add(planKey, plan)
                        End If
                    Next
                Finally
                    ' These run even when a truncated file makes a read throw; the exception still
                    ' reaches load_external_data and stops the load.
                    reader.Close()
                    fStream.Close()
                End Try
                ' Add throws if planName is already a key, for example if this method runs twice
                ' without _plansDictionary being cleared.
                _plansDictionary.Add(planName, plans)
            End If
        Next
    End Sub

    Private Sub load_default_information()
        Dim infoFile As String
        Dim dataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive"
        infoFile = dataPath & "\Data\information.xml"
        ' When the file is missing, info keeps whatever value it had, and load_external_data goes
        ' on to the merge and sort with that value.
        If My.Computer.FileSystem.FileExists(infoFile) Then
            Using reader As New StreamReader(infoFile)
                info = CType(DefaultInformation_Serializer.Deserialize(reader), default_information)
            End Using
        Else
            MsgBox("Failure to load default data for airports, airlines, and aircraft")
        End If
    End Sub

    Private Sub sort_default_information()
        sort.ascending.SortRoutines.Airports_ByICAO(0, info.airports.Count - 1, info.airports)
        sort.ascending.SortRoutines.Aircraft_ByCode(0, info.aircraft.Count - 1, info.aircraft)
        sort.ascending.SortRoutines.Airlines_ByCode(0, info.airlines.Count - 1, info.airlines)
        sort.ascending.SortRoutines.CountryByISO(0, info.country_rules.Count - 1, info.country_rules)
    End Sub

    ''' <summary>
    ''' Builds three fleets in turn: small (30-minute ground time, start 420, returns before 1200,
    ''' speed 130, GM0), medium (45, 360, 1200, 200, GH0) and large (60, 360, 1320, 400, with
    ''' rotating equipment codes). acftNum is passed by reference to each call, so aircraft IDs keep
    ''' counting up across the three groups.
    ''' </summary>
    Private Function create_general_aviation_schedule(ByVal acftNum As Integer) As List(Of flight_schedule)
        Dim gaSchedule As New List(Of flight_schedule)
        create_genav(acftNum, gaSchedule, 30, 1200, 420, 130, "sml", "GM0")
        create_genav(acftNum, gaSchedule, 45, 1200, 360, 200, "med", "GH0")
        create_genav(acftNum, gaSchedule, 60, 1320, 360, 400, "lrg", "BH0")
        update_schedule_local_times(gaSchedule)
        Return gaSchedule
    End Function

    ''' <summary>
    ''' For each airport it reads the ramp count and destination list for the size class, excludes
    ''' airports on the settings lists, filters the destinations, decides how many aircraft to base
    ''' there, then chains round trips over seven days for each aircraft, converts them to zulu and
    ''' appends them to sched.
    ''' </summary>
    Private Sub create_genav(ByRef acftNumber As Integer, ByRef sched As List(Of flight_schedule), ByVal gnd As Integer, ByVal max As Integer, ByVal begin As Integer, ByVal spd As Integer, ByVal pSize As String, ByVal eCode As String)
        Dim stagger As Integer
        Dim equipCode As String = eCode
        ' Set only once; a ramp count of 1 does not reset it, but then only aircraftIndex 0 is
        ' built, so the leftover value has no effect.
        stagger = 30
        Dim destinations As List(Of String)
        Dim rampCount, lastAircraft, aircraftCount As Integer
        Dim entries As List(Of scheduleEntry)
        Dim startTime As Integer
        Dim newEntries As List(Of scheduleEntry)
        Dim zuluOffset As Integer

        For Each apt As airport_information In info.airports
            rampCount = 0
            destinations = New List(Of String)
            Select Case pSize.Trim().ToLower()
                Case "sml"
                    rampCount = apt.parking.sml_ramp
                    destinations = apt.smlDest
                    If settings.nogaList.Contains(apt.icao) Then
                        ' -1 marks an excluded airport so the check below skips it.
                        rampCount = -1
                        destinations.Clear()
                    End If
                Case "med"
                    rampCount = apt.parking.med_ramp
                    destinations = apt.medDest
                    If settings.nogaList.Contains(apt.icao) Then
                        rampCount = -1
                        destinations.Clear()
                    End If
                Case Else
                    rampCount = apt.parking.lrg_ramp
                    destinations = apt.lrgDest
                    If settings.nobizList.Contains(apt.icao) Then
                        rampCount = -1
                        destinations.Clear()
                    End If
            End Select

            If rampCount > 0 AndAlso destinations.Count > 0 Then
                Select Case pSize.Trim().ToLower()
                    Case "lrg"
                        ' The filters can empty the list, and the check before the aircraft loop
                        ' then skips the airport.
                        destinations.RemoveAll(AddressOf LargeDestinationFilter)
                    Case Else
                        destinations.RemoveAll(AddressOf DestinationFilter)
                End Select

                lastAircraft = -1
                ' Ramp count 1 gives one aircraft for small and large but none for medium; 2 gives
                ' one aircraft; 3 or 4 give two aircraft 30 minutes apart; 5 or more give up to
                ' ten, 15 minutes apart.
                Select Case rampCount
                    Case 1
                        If pSize = "sml" Or pSize = "lrg" Then
                            lastAircraft = 0
                        End If
                    Case 2
                        lastAircraft = 0
                        stagger = 0
                    Case 3, 4
                        lastAircraft = 1
                        stagger = 30
                    Case Else
                        ' Uses the ramp count of the size class. With 8 spots this gives Fix(6.0)
                        ' = 6 aircraft; the count is capped at 10.
                        aircraftCount = CInt(Math.Min(10, Fix(rampCount * 0.75)))
                        lastAircraft = aircraftCount - 1
                        stagger = 15
                End Select

                If lastAircraft >= 0 AndAlso destinations.Count > 0 Then
                    For aircraftIndex As Integer = 0 To lastAircraft
                        entries = New List(Of scheduleEntry)
                        For dayIndex As Integer = 0 To 6
                            ' The first departure of each day is begin plus the aircraft's stagger
                            ' slot: with begin 420, stagger 15 and aircraftIndex 2, day 1 starts
                            ' at utMinutesInDay + 450.
                            startTime = dayIndex * utMinutesInDay + (begin + stagger * aircraftIndex)
                            ' Each round trip starts gnd minutes after the previous one lands. The
                            ' day ends as soon as create_schedule rejects a trip, even if a
                            ' shorter trip to another destination might still fit.
                            While startTime < dayIndex * utMinutesInDay + max
                                newEntries = create_schedule(apt, destinations, startTime, dayIndex * utMinutesInDay + max, gnd, spd, acftNumber)
                                If newEntries Is Nothing Then
                                    Exit While
                                End If
                                startTime = newEntries.Last().aTime + gnd
                                entries.AddRange(newEntries)
                            End While
                        Next

                        If entries.Count > 0 Then
                            ' One offset, taken at the first departure's minute of day in this
                            ' airport's zone, is applied to every entry of this aircraft,
                            ' including legs that leave from destinations in other zones. With an
                            ' offset of -300, local 420 becomes zulu 720.
                            zuluOffset = calculate_zulu_offset(entries.First().dTime, apt)
                            For Each entry As scheduleEntry In entries
                                entry.dTime = safe_ut_time(entry.dTime - zuluOffset)
                                entry.aTime = safe_ut_time(entry.aTime - zuluOffset)
                            Next

                            ' The large-aircraft equipment code rotates per aircraft, starting
                            ' from eCode: BH0 is passed in, so the first aircraft gets BL0, then
                            ' BM0, then BH0. equipCode keeps its value across airports, so the
                            ' rotation runs through the whole pass.
                            If pSize = "lrg" Then
                                If equipCode = "BL0" Then
                                    equipCode = "BM0"
                                ElseIf equipCode = "BM0" Then
                                    equipCode = "BH0"
                                Else
                                    equipCode = "BL0"
                                End If
                            End If

                            transfer_to_final(sched, entries, equipCode)
                            ' Only aircraft that received at least one flight use up a number.
                            acftNumber += 1
                        End If
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Picks a random destination and a 0 to 14 minute delay, then times an out-and-back pair with
    ''' distance / spd in hours. For example, 65 at spd 130 is 30 minutes each way, so leaving at
    ''' 425 with gnd 30 lands back at 515. Returns Nothing unless the return arrives strictly before
    ''' maxTime.
    ''' </summary>
    Private Function create_schedule(ByRef apt As airport_information, ByVal destList As List(Of String), ByVal sTime As Integer, ByVal maxTime As Integer, ByVal gnd As Integer, ByVal spd As Integer, ByVal acftNum As Integer) As List(Of scheduleEntry)
        Dim destApt As airport_information
        Dim arrTime As Integer
        Dim distance As Double
        Dim returnArrTime, flightTime, destIndex, delay, returnDepTime As Integer
        Dim entries As New List(Of scheduleEntry)
        destIndex = GetRandom(0, destList.Count)
        delay = GetRandom(0, 15)
        Dim depTime As Integer
        destApt = search.SearchRoutines.AirportByICAO(info.airports, destList(destIndex))
        distance = DistanceBetweenPoints(apt.loc, destApt.loc)
        depTime = sTime + delay
        flightTime = CInt(distance / spd * 60)
        arrTime = depTime + flightTime
        returnDepTime = arrTime + gnd
        returnArrTime = returnDepTime + flightTime
        If returnArrTime < maxTime Then
            ' Both legs share acftNum and carry each end's ICAO, ISO code and zone, with departure
            ' and arrival swapped on the return leg.
            entries.Add(New scheduleEntry With {.dep = apt.icao, .dISO = apt.iso, .arr = destApt.icao, .aISO = destApt.iso, .dTime = depTime, .aTime = arrTime, .acftNum = acftNum, .dTZ = apt.isoTZ, .aTZ = destApt.isoTZ})
            entries.Add(New scheduleEntry With {.dep = destApt.icao, .dISO = destApt.iso, .arr = apt.icao, .aISO = apt.iso, .dTime = returnDepTime, .aTime = returnArrTime, .acftNum = acftNum, .dTZ = destApt.isoTZ, .aTZ = apt.isoTZ})
            Return entries
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Turns each entry into a flight_schedule with carrier and operator codes "XXX", flight number
    ''' -1 and the given equipment code, copying airports, times and acftID from the entry.
    ''' </summary>
    Private Sub transfer_to_final(ByRef sched As List(Of flight_schedule), ByRef newFlights As List(Of scheduleEntry), ByVal eCode As String)
        Dim tzProvider As IDateTimeZoneProvider = DateTimeZoneProviders.Tzdb
        Dim newFlight As flight_schedule
        For Each entry As scheduleEntry In newFlights
            ' By this point entry times have already been converted to zulu; the local fields
            ' receive the zulu minute until update_schedule_local_times sets them.
            newFlight = New flight_schedule With {.cCode = "XXX", .oCode = "XXX", .eCode = eCode, .fltnum = -1, .dep = entry.dep, .dep_iso = entry.dISO, .dZulu = entry.dTime, .dLocal = entry.dTime, .arr = entry.arr, .arr_iso = entry.aISO, .aZulu = entry.aTime, .aLocal = entry.aTime, .acftID = entry.acftNum}
            sched.Add(newFlight)
        Next
    End Sub
End Class
