' Builds the flight-status boards for the chosen board airport, writes a pipe-separated text
' report of ground, departing and arriving traffic for the nearest in-sim airport, and loads
' real-world METAR weather to set each airport's flight category. Board generation filters the
' flight list by the sim-limit settings, then sorts flights onto departure or arrival lists by
' their phase. Reporting chains find_report_airport into three report builders that share one
' StreamWriter. Weather runs as download, then gzip decompression, then XML deserialization, then
' airport update, and the METAR file paths must be formatted with the product path in
' setup_weather_system before any download.
Imports NodaTime
Imports DataContainers
Imports DataContainers.FltSim
Imports DataContainers.fltinfo
Imports DataContainers.fltinfo.Weather
Imports DataContainers.simulation
Imports DataContainers.UI
Imports utlSimulator.info
Imports utlSimulator.search.SearchRoutines
Imports utlSimulator.simFlight

Partial Public Class utlSimulator : Inherits PropertyChange

#Region "Flight List Generation Routines"

    ''' <summary>
    ''' Rebuilds sbDepFlights and sbArrFlights from Me.flights. The clear and the refill of both
    ''' lists happen under PadLock as one step. Any exception is swallowed, so the lists may be left
    ''' partly filled.
    ''' </summary>
    Private Sub generate_fs_board_flights()
        Try
            SyncLock PadLock
                Me.sbDepFlights.Clear()
                Me.sbArrFlights.Clear()
                ' Returning here still releases the lock and leaves both boards empty when no
                ' board airport is set.
                If Me.boardAirport Is Nothing Then Return
                ' Get the Departing Flight Records...
                Dim FlightRecords As List(Of simFlight) = (From res In Me.flights Where res.dep.icao = Me.boardAirport.icao).ToList

                ' Now check to see if we are limiting by those flights in the sim...
                If Me.settings.limitInSim = True Then
                    ' The filters run one after another on the shrinking list. If showDomestic and
                    ' showInternational are both False, the two intl filters together leave
                    ' nothing.
                    Select Case Me.settings.limitType
                        Case simLimitType.MakingSimHarder
                            If Me.settings.showDomestic = False Then
                                FlightRecords = (From res In FlightRecords Where res.intl = True).ToList
                            End If
                            If Me.settings.showInternational = False Then
                                FlightRecords = (From res In FlightRecords Where res.intl = False).ToList
                            End If
                            If Me.limits.eqpList IsNot Nothing Then
                                ' A flight stays only when its equipment code matches exactly one
                                ' entry of eqpList, so a code listed twice drops the flight.
                                FlightRecords = (From res In FlightRecords Where (From innerRes In Me.limits.eqpList Where innerRes = res.equip.useCode).Count = 1).ToList
                            End If
                            If Me.limits.airList IsNot Nothing Then
                                FlightRecords = (From res In FlightRecords Where (From innerRes In Me.limits.airList Where innerRes = res.oper.code).Count = 1).ToList
                            End If
                            If Me.limits.aptList IsNot Nothing Then
                                ' For departures the airport list is tested against the arrival
                                ' end of the flight. Empty entries in the list never match.
                                FlightRecords = (From res In FlightRecords Where (From innerRes In Me.limits.aptList Where Not String.IsNullOrEmpty(innerRes) AndAlso innerRes = res.arr.icao).Count = 1).ToList
                            End If
                        Case simLimitType.MakingSimEasier
                            If Me.settings.showDomestic = False Then
                                FlightRecords = (From res In FlightRecords Where res.intl = True).ToList
                            End If
                            If Me.settings.showInternational = False Then
                                FlightRecords = (From res In FlightRecords Where res.intl = False).ToList
                            End If
                            If Me.limits.not_eqpList IsNot Nothing Then
                                ' A flight stays when exactly one entry of not_eqpList differs
                                ' from its equipment code, or when it has no equipment code at
                                ' all.
                                FlightRecords = (From res In FlightRecords Where (From innerRes In Me.limits.not_eqpList Where innerRes <> res.equip.useCode).Count = 1 Or String.IsNullOrEmpty(res.equip.useCode) = True).ToList
                            End If
                            If Me.limits.not_airList IsNot Nothing Then
                                FlightRecords = (From res In FlightRecords Where (From innerRes In Me.limits.not_airList Where innerRes <> res.oper.code).Count = 1).ToList
                            End If
                            If Me.limits.not_aptList IsNot Nothing Then
                                ' As with aptList, the excluded-airport test uses the arrival ICAO
                                ' for departing flights.
                                FlightRecords = (From res In FlightRecords Where (From innerRes In Me.limits.not_aptList Where innerRes <> res.arr.icao).Count = 1).ToList
                            End If
                    End Select
                End If
                For Each rec In FlightRecords
                    ' Ground phases through taxi_out always go on the departure board. Other
                    ' phases are ignored, apart from in_flight, which is handled below.
                    Select Case rec.status
                        Case flight_phase.on_ground, flight_phase.boarding, flight_phase.delayed_on_ground,
                             flight_phase.taxi_out
                            Me.sbDepFlights.Add(newFSBoardFlight(rec, StatusBoardType.Departing))
                        Case flight_phase.in_flight
                            ' Times are minutes into a 10080-minute week, so a flight stays on the
                            ' departure board for 30 minutes after its scheduled departure,
                            ' wrapping past the week's end. For example, a departure at 10070
                            ' gives 10100, which wraps to 20. The window is then zulu 10070 to
                            ' 10080 or 0 to 20.
                            Dim updateTime As Integer = rec.times.zulu.schedDeparture + 30
                            If updateTime > 10080 Then updateTime -= 10080
                            If updateTime < rec.times.zulu.schedDeparture Then
                                If (Me.zulu >= rec.times.zulu.schedDeparture And Me.zulu <= 10080) Or (Me.zulu >= 0 And Me.zulu <= updateTime) Then
                                    Me.sbDepFlights.Add(newFSBoardFlight(rec, StatusBoardType.Departing))
                                End If
                            Else
                                ' This is the non-wrapping case. With a departure at 600, the
                                ' flight is shown while zulu is between 600 and 630 inclusive.
                                If Me.zulu >= rec.times.zulu.schedDeparture And Me.zulu <= updateTime Then
                                    Me.sbDepFlights.Add(newFSBoardFlight(rec, StatusBoardType.Departing))
                                End If
                            End If
                        Case Else
                    End Select
                Next

                ' Get the Arriving Flight Records...
                FlightRecords = (From res In Me.flights Where res.arr.icao = Me.boardAirport.icao).ToList

                ' The arrival list repeats the same limit filters, but the airport lists are
                ' tested against the departure ICAO, the other end of an arriving flight.
                If Me.settings.limitInSim = True Then
                    Select Case Me.settings.limitType
                        Case simLimitType.MakingSimHarder
                            If Me.settings.showDomestic = False Then
                                FlightRecords = (From res In FlightRecords Where res.intl = True).ToList
                            End If
                            If Me.settings.showInternational = False Then
                                FlightRecords = (From res In FlightRecords Where res.intl = False).ToList
                            End If
                            If Me.limits.eqpList IsNot Nothing Then
                                FlightRecords = (From res In FlightRecords Where (From innerRes In Me.limits.eqpList Where innerRes = res.equip.useCode).Count = 1).ToList
                            End If
                            If Me.limits.airList IsNot Nothing Then
                                FlightRecords = (From res In FlightRecords Where (From innerRes In Me.limits.airList Where innerRes = res.oper.code).Count = 1).ToList
                            End If
                            If Me.limits.aptList IsNot Nothing Then
                                FlightRecords = (From res In FlightRecords Where (From innerRes In Me.limits.aptList Where Not String.IsNullOrEmpty(innerRes) AndAlso innerRes = res.dep.icao).Count = 1).ToList
                            End If
                        Case simLimitType.MakingSimEasier
                            If Me.settings.showDomestic = False Then
                                FlightRecords = (From res In FlightRecords Where res.intl = True).ToList
                            End If
                            If Me.settings.showInternational = False Then
                                FlightRecords = (From res In FlightRecords Where res.intl = False).ToList
                            End If
                            If Me.limits.not_eqpList IsNot Nothing Then
                                FlightRecords = (From res In FlightRecords Where (From innerRes In Me.limits.not_eqpList Where innerRes <> res.equip.useCode).Count = 1 Or String.IsNullOrEmpty(res.equip.useCode) = True).ToList
                            End If
                            If Me.limits.not_airList IsNot Nothing Then
                                FlightRecords = (From res In FlightRecords Where (From innerRes In Me.limits.not_airList Where innerRes <> res.oper.code).Count = 1).ToList
                            End If
                            If Me.limits.not_aptList IsNot Nothing Then
                                FlightRecords = (From res In FlightRecords Where (From innerRes In Me.limits.not_aptList Where innerRes <> res.dep.icao).Count = 1).ToList
                            End If
                    End Select
                End If
                For Each rec In FlightRecords
                    Select Case rec.status
                        ' Only airborne, taxiing-in and deplaning flights appear as arrivals, so
                        ' an in_flight flight can sit on both boards of different airports.
                        Case flight_phase.in_flight, flight_phase.taxi_in, flight_phase.deplaning
                            Me.sbArrFlights.Add(newFSBoardFlight(rec, StatusBoardType.Arriving))
                        Case Else
                    End Select
                Next
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies one simFlight into a board row. display_city and sched_time pick the destination and
    ''' departure time for a departure row, or the origin and arrival time for an arrival row.
    ''' </summary>
    Private Function newFSBoardFlight(ByRef flt As simFlight, ByVal bType As StatusBoardType) As sb_fs_flight
        Try
            ' fsGate may hold comma-separated parts; only the first, trimmed, is shown as the
            ' gate. For example, "B12, 3" becomes "B12".
            Dim fsGate As String() = flt.fsGate.Split(",")
            Dim gate As String = fsGate(0).Trim

            Return New sb_fs_flight With {.acID = flt.acID, .tail = flt.tailNumber, .car = flt.car,
                                          .oper = flt.oper, .fltNum = flt.fltNum, .equip_code = flt.equip.useCode, .equip_name = flt.equip.name,
                                          .dep_city = flt.dep.location_name, .dep_icao = flt.dep.icao, .dep_time = flt.times.local.schedDeparture,
                                          .arr_city = flt.arr.location_name, .arr_icao = flt.arr.icao, .arr_time = flt.times.local.schedArrival,
                                          .display_city = IIf(bType = StatusBoardType.Departing, flt.arr.location_name, flt.dep.location_name),
                                          .sched_time = IIf(bType = StatusBoardType.Departing, flt.times.local.schedDeparture, flt.times.local.schedArrival),
                                          .zulu_sched = flt.times.zulu.schedArrival, .zulu_land = flt.times.zulu.land, .utlstatus = flt.status,
                                          .fsStatus = flt.fsState, .fsFreq = flt.fsFreq, .gate = gate, .runway = flt.fsRunway, .alt = flt.fsAlt, .ias = flt.fsSpd, .hdg = flt.fsHdg,
                                          .sbType = bType, .use24 = Me.settings.use24Hour}
        Catch ex As Exception

        End Try
        ' Reached only when building the row throws, for example on a null fsGate. An empty row is
        ' then returned instead of propagating the error.
        Return New sb_fs_flight
    End Function

    ''' <summary>
    ''' Overwrites test_report.txt in the product folder with ground, departure and arrival
    ''' sections, in that order. If no in-sim airport is found, the file is still created but left
    ''' empty.
    ''' </summary>
    Private Sub generate_flight_report(ByVal numReport As Integer)
        ' First, determine which airport we are to report on.
        Dim productPath As String = Me.productPath
        Dim filePath As String = productPath + "\test_report.txt"
        Dim wtr As New IO.StreamWriter(filePath, False)

        Dim searchICAO As String = find_report_airport()
        If searchICAO <> String.Empty Then
            generate_ground_report(wtr, searchICAO)
            generate_departing_report(wtr, searchICAO, numReport)
            generate_arriving_report(wtr, searchICAO, numReport)
        End If
        wtr.Close()
    End Sub

    ''' <summary>
    ''' Picks the in-sim airport with the smallest dist by linear scan. Ties keep the first one
    ''' seen, and an empty string means there are no in-sim airports.
    ''' </summary>
    Private Function find_report_airport() As String
        Dim airFiltered As List(Of airport_information) = (From res In Me.info.airports Where res.inSim = True).ToList
        If airFiltered IsNot Nothing Then
            Dim nearestICAO As String = String.Empty
            Dim nearestDist As Double = Double.PositiveInfinity
            For Each apt In airFiltered
                If apt.dist < nearestDist Then
                    nearestDist = apt.dist
                    nearestICAO = apt.icao
                End If
            Next
            Return nearestICAO
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Lists aircraft found on the ground at the airport, minus any aircraft whose car index
    ''' belongs to a flight that has not left. The result is the idle aircraft not yet claimed by a
    ''' flight.
    ''' </summary>
    Private Sub generate_ground_report(ByRef wtr As IO.StreamWriter, ByVal aptICAO As String)
        Dim reportRecs As List(Of onGround_Information) = New List(Of onGround_Information)()
        reportRecs.AddRange(Me.find_onGround(Me.zulu, aptICAO, False))

        Dim usedAircraft As List(Of Integer) = (From res In Me.flights Where res.car.hasLeft = False Select res.car.index).Distinct.ToList
        reportRecs = (From rec In reportRecs Where usedAircraft.Contains(rec.acftID) = False).ToList
        If reportRecs.Count > 0 Then write_report_aircraft(wtr, "init ground", reportRecs)
    End Sub

    ''' <summary>
    ''' Walks the airport's schedule in departure-time order from the current zulu onward. Because
    ''' the count is checked after adding, up to maxReport + 1 lines are written: maxReport 5 gives
    ''' 6.
    ''' </summary>
    Private Sub generate_departing_report(ByRef wtr As IO.StreamWriter, ByVal aptICAO As String, ByVal maxReport As Integer)
        Dim reportRecs As List(Of enroute_Information) = New List(Of enroute_Information)()
        Dim recs As List(Of flight_schedule) = (From res In Me.sched.flight Where res.dep = aptICAO Order By res.dZulu).ToList

        For Each rec In recs
            If rec.dZulu >= Me.zulu Then
                ' The tail number comes from the tails lookup by aircraft ID.
                Dim tail As String = Global.utlSimulator.search.SearchRoutines.TailNumberByID(Me.tails, rec.acftID).tailNumber
                reportRecs.Add(New enroute_Information With {.arr = rec.arr, .aTime = rec.aZulu, .cCode = rec.cCode, .oCode = rec.oCode, .eCode = rec.eCode,
                                                      .fltnum = rec.fltnum, .icao = rec.dep, .dTime = rec.dZulu, .tailNumber = tail, .density = rec.pct})
                If reportRecs.Count > maxReport Then Exit For
            End If
        Next

        If reportRecs.Count > 0 Then write_report_aircraft(wtr, "departure", reportRecs)
    End Sub

    ''' <summary>
    ''' Mirrors the departing report, but filters and orders by arrival time at the airport. It
    ''' carries the same maxReport + 1 limit.
    ''' </summary>
    Private Sub generate_arriving_report(ByRef wtr As IO.StreamWriter, ByVal aptICAO As String, ByVal maxReport As Integer)
        Dim reportRecs As List(Of enroute_Information) = New List(Of enroute_Information)()
        Dim recs As List(Of flight_schedule) = (From res In Me.sched.flight Where res.arr = aptICAO Order By res.aZulu).ToList

        For Each rec In recs
            If rec.aZulu >= Me.zulu Then
                Dim tail As String = Global.utlSimulator.search.SearchRoutines.TailNumberByID(Me.tails, rec.acftID).tailNumber
                reportRecs.Add(New enroute_Information With {.arr = rec.arr, .aTime = rec.aZulu, .cCode = rec.cCode, .oCode = rec.oCode, .eCode = rec.eCode,
                                                      .fltnum = rec.fltnum, .icao = rec.dep, .dTime = rec.dZulu, .tailNumber = tail, .density = rec.pct})
                If reportRecs.Count > maxReport Then Exit For
            End If
        Next

        If reportRecs.Count > 0 Then write_report_aircraft(wtr, "arrival", reportRecs)
    End Sub

    ''' <summary>
    ''' Writes one line per aircraft as
    ''' type|tail|carrier|operator|flight|equipment|dep|depTime|arr|arrTime|density, with both times
    ''' turned to HH:mm by time_to_readable.
    ''' </summary>
    Private Sub write_report_aircraft(ByRef wtr As IO.StreamWriter, ByVal theType As String, ByRef theAircraft As List(Of onGround_Information))
        For Each rec In theAircraft
            Dim report As String = theType + "|"
            report += rec.tailNumber + "|" + rec.cCode.Trim + "|" + rec.oCode.Trim + "|" + rec.fltnum.ToString + "|"
            report += rec.eCode + "|" + rec.dep.Trim + "|" + time_to_readable(rec.dTime) + "|"
            report += rec.arr.Trim + "|" + time_to_readable(rec.aTime) + "|"
            report &= rec.density

            wtr.WriteLine(report)
        Next
    End Sub

    ''' <summary>
    ''' Same line layout for scheduled flights; the departure field is taken from icao, which the
    ''' report builders fill with the schedule's dep airport.
    ''' </summary>
    Private Sub write_report_aircraft(ByRef wtr As IO.StreamWriter, ByVal theType As String, ByRef theAircraft As List(Of enroute_Information))
        For Each rec In theAircraft
            Dim report As String = theType + "|"
            report += rec.tailNumber + "|" + rec.cCode.Trim + "|" + rec.oCode.Trim + "|" + rec.fltnum.ToString + "|"
            report += rec.eCode + "|" + rec.icao.Trim + "|" + time_to_readable(rec.dTime) + "|"
            report += rec.arr.Trim + "|" + time_to_readable(rec.aTime) + "|"
            report &= rec.density

            wtr.WriteLine(report)
        Next
    End Sub

    ''' <summary>
    ''' Reduces a minute count to a time of day by taking off whole days while the value exceeds
    ''' 1440. For example, 1500 becomes 60, which prints "01:00". Exactly 1440 is left as is and
    ''' prints "24:00".
    ''' </summary>
    Private Function time_to_readable(ByVal inTime As Integer) As String
        Dim theDay As Integer

        theDay = inTime
        Do While theDay > 1440
            theDay = theDay - 1440
        Loop
        Dim theHour As Integer = Fix(theDay / 60)
        Dim theMinute As Integer = theDay - (theHour * 60)

        Return theHour.ToString("00") + ":" + theMinute.ToString("00")
    End Function

#End Region

#Region "Weather Routines"

    ''' <summary>
    ''' Holds station-keyed METARs, replaced in full by each loadRealWorldWeather run.
    ''' </summary>
    Public Property metars As Dictionary(Of String, METAR)
        Get
            Return _metars
        End Get
        Set(value As Dictionary(Of String, METAR))
            _metars = value
        End Set
    End Property

    ''' <summary>
    ''' Weather is fetched only when weather delay is enabled and the internet is reachable. Any
    ''' failure here beeps instead of throwing.
    ''' </summary>
    Private Sub setup_weather_system()
        Try
            ' First get the various readers working.
            weatherSerializer = System.Xml.Serialization.XmlSerializer.FromTypes(New Type() {GetType(response)})(0)
            ' With the serializer in place, I can now start pulling weather...
            If Me.settings.doWeatherDelay = True AndAlso Me.internetAvailable() Then
                ' The stored paths are format templates filled with the product path. Download,
                ' decompression and deletion all depend on these formatted paths.
                _metarCompressed = String.Format(_metarCompressed, Me.productPath)
                _metarXML = String.Format(_metarXML, Me.productPath)
                loadRealWorldWeather()
            End If
        Catch ex As Exception
            Beep()
        End Try
    End Sub

    ''' <summary>
    ''' Clears old files, then blocks on the download task's Result until METARs are read, then
    ''' deletes the files again. Every airport is reset to VFR, so airports with no METAR stay VFR.
    ''' </summary>
    Private Sub loadRealWorldWeather()
        Me.deleteExistingMetars()
        Dim downloadTask As Task(Of Dictionary(Of String, METAR)) = Task(Of Dictionary(Of String, METAR)).Factory.StartNew(Function() getMETAR())
        Me.metars = downloadTask.Result
        Me.deleteExistingMetars()

        ' First, we need all our airports set to VFR (we assume anyhow)
        For Each apt In Me.info.airports
            apt.fltCategory = "VFR"
        Next
        ' Next, we set the airports status using the retrieved METAR if any METARs were actually retrieved...
        If metars.Count >= 1 Then
            For Each rec In metars
                ' A METAR without a flight category is treated as VFR before it is copied to the
                ' airport.
                If rec.Value.flight_category Is Nothing Then
                    rec.Value.flight_category = "VFR"
                End If
                Dim updateApt As airport_information = Global.utlSimulator.search.SearchRoutines.AirportByICAO(Me.info.airports, rec.Value.station_id)
                ' Stations that match no known airport are skipped.
                If updateApt IsNot Nothing Then
                    updateApt.fltCategory = rec.Value.flight_category
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The download must finish before reading, because ReadMETAR decompresses the file
    ''' DownloadMetar writes. Both steps run as tasks but are waited on in sequence.
    ''' </summary>
    Private Function getMETAR() As Dictionary(Of String, METAR)
        Dim download As Task = Task.Factory.StartNew(Sub() DownloadMetar())
        download.Wait()
        Dim readMetar As Task(Of Dictionary(Of String, METAR)) = Task(Of Dictionary(Of String, METAR)).Factory.StartNew(Function() Me.ReadMETAR())
        Return readMetar.Result
    End Function

    ''' <summary>
    ''' Decompresses the gzip file to XML and deserializes it with weatherSerializer into a
    ''' response. It then keys the METARs by station, keeping the first report for each station and
    ''' ignoring later duplicates.
    ''' </summary>
    Private Function ReadMETAR() As Dictionary(Of String, METAR)
        Decompress(New IO.FileInfo(_metarCompressed), _metarXML)
        Dim theResponse As response
        Using reader As New IO.StreamReader(_metarXML)
            theResponse = CType(weatherSerializer.Deserialize(reader), response)
        End Using
        Dim retWeather As New Dictionary(Of String, METAR)
        For Each rec In theResponse.data.METAR
            If retWeather.ContainsKey(rec.station_id) = False Then retWeather.Add(rec.station_id, rec)
        Next
        Return retWeather
    End Function

    ''' <summary>
    ''' Downloads the compressed METAR feed from settings.metarAddress to the compressed-file path
    ''' using network credentials.
    ''' </summary>
    Private Sub DownloadMetar()
        Dim pwd As String = "..."
        Dim lgn As String = "..."
        Using client As New System.Net.WebClient
            client.Credentials = New System.Net.NetworkCredential(lgn, pwd)
            client.DownloadFile(settings.metarAddress, _metarCompressed)
        End Using
    End Sub

    ''' <summary>
    ''' Removes any existing output file first, then streams the gzip input into a fresh file.
    ''' Errors are swallowed, so a failed decompression surfaces later when ReadMETAR opens the XML.
    ''' </summary>
    Private Sub Decompress(inName As IO.FileInfo, outName As String)
        Try
            Using inFile As IO.FileStream = inName.OpenRead()
                If My.Computer.FileSystem.FileExists(outName) Then My.Computer.FileSystem.DeleteFile(outName)
                Using outFile As IO.FileStream = IO.File.Create(outName)
                    Using decompressor As IO.Compression.GZipStream = New IO.Compression.GZipStream(inFile, IO.Compression.CompressionMode.Decompress)
                        decompressor.CopyTo(outFile)
                    End Using
                End Using
            End Using
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Deletes both the compressed and XML METAR files if present. It is called before the download
    ''' so stale data is never read, and afterwards to remove the temporary files.
    ''' </summary>
    Private Sub deleteExistingMetars()
        If My.Computer.FileSystem.FileExists(_metarCompressed) Then My.Computer.FileSystem.DeleteFile(_metarCompressed)
        If My.Computer.FileSystem.FileExists(_metarXML) Then My.Computer.FileSystem.DeleteFile(_metarXML)
    End Sub

#End Region


End Class
