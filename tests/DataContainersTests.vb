Imports DataContainers
Imports DataContainers.fltinfo
Imports DataContainers.visualization.flightview
Imports Xunit

''' <summary>
''' Checks parts of DataContainers and the simulator-data layer with xUnit facts: the encrypted
''' schedule file and its pipe-separated flight lines, saved user settings, the simulation clock,
''' the sun and night-boundary math, the binary navigation data reader, and the decoding of
''' simulator weather strings and AI radio frequencies. Each fact builds its own input from a fresh
''' TestData.NewFolder, hand-written files or literal strings, so no fact reads another's files. The
''' settings fact resets the settings singleton through TestData before, between and after its
''' steps, so that each GetSingleton call after a reset gives a new instance, as Assert.NotSame
''' checks.
''' </summary>
Public Class ScheduleFileTests
    <Fact>
    Public Sub EncryptedScheduleRoundTripsAndParses()
        Dim dir = TestData.NewFolder()
        Dim plain = IO.Path.Combine(dir, "plain.txt")
        Dim enc = IO.Path.Combine(dir, "utl_airlines.utl")
        IO.File.WriteAllText(plain, ";Test|2" & vbCrLf & "US|US|1892|320|EWR|EWR|1100|1100|JFK|JFK|1224|1224|7" & vbCrLf)
        Dim fp As New UI.FileProtection
        fp.EncryptToFile(plain, enc)
        ' Only shows that the encrypted bytes differ from the plain ones; the content itself is
        ' checked by reading it back through DecryptFromFile.
        Assert.NotEqual(IO.File.ReadAllBytes(plain), IO.File.ReadAllBytes(enc))
        Dim lines As New List(Of String)
        Using rdr = fp.DecryptFromFile(enc)
            While Not rdr.EndOfStream
                lines.Add(rdr.ReadLine())
            End While
        End Using
        Assert.Equal(";Test|2", lines(0))
        ' Parsing the 13-field line gives cCode "US", fltnum 1892, arr "JFK", aZulu 1224 and
        ' acftID 7, so the parser takes those fields from the third, ninth, eleventh and
        ' thirteenth positions.
        Dim f As New flight_schedule(lines(1))
        Assert.Equal("US", f.cCode)
        Assert.Equal(1892, f.fltnum)
        Assert.Equal("JFK", f.arr)
        Assert.Equal(1224, f.aZulu)
        Assert.Equal(7, f.acftID)
        ' The raw layout carries the same ISO ident after each airport.
        Dim raw As New flight_schedule(lines(1), True)
        Assert.Equal({"EWR", "1100", "JFK", "1224", "7"}, {raw.dep_iso, raw.dZulu.ToString, raw.arr_iso, raw.aZulu.ToString, raw.acftID.ToString})
    End Sub
End Class

Public Class UserSettingsTests
    <Fact>
    Public Sub SettingsSurviveSaveAndLoadAndMissingFileGivesDefaults()
        Dim dir = TestData.NewFolder()
        ' The reset comes first so that GetSingleton reads the new empty folder: with no
        ' ui_settings.xml there, the density stays at its default of 100 and no file is written.
        TestData.ResetSingleton(GetType(UI.settings_information))
        Dim s = UI.settings_information.GetSingleton(dir)
        Assert.Equal(100, s.densityAirlines)
        Assert.False(IO.File.Exists(IO.Path.Combine(dir, "ui_settings.xml")))

        s.densityAirlines = 37
        s.currentLanguage = "Deutsch"
        s.save_settings(dir)
        ' A second reset makes the next GetSingleton load what save_settings wrote rather than
        ' hand back s.
        TestData.ResetSingleton(GetType(UI.settings_information))
        Dim loaded = UI.settings_information.GetSingleton(dir)
        Assert.NotSame(s, loaded)
        Assert.Equal(37, loaded.densityAirlines)
        Assert.Equal("Deutsch", loaded.currentLanguage)

        ' The GA exclusion list follows its text: a copy holds each entry once, and clearing the
        ' text clears the list.
        loaded.noga = "XAAA|XBBB"
        ' The list is read from a Clone, so the copy must carry the entries split from
        ' "XAAA|XBBB".
        Assert.Equal({"XAAA", "XBBB"}, CType(loaded.Clone, UI.settings_information).nogaList)
        loaded.noga = String.Empty
        Assert.Empty(loaded.nogaList)
        ' The singleton is reset again at the end so that no later test sees these changed
        ' settings.
        TestData.ResetSingleton(GetType(UI.settings_information))
    End Sub
End Class

Public Class SimulationClockTests
    <Fact>
    Public Sub ClockAdvancesAcrossTheWeekAndStopsWhilePaused()
        ' 30 simulated seconds a tick, a tick every millisecond, from day 6 23:59.
        Dim clk As New Clock(1, 30, 6, 23, 59)
        Dim ticks As Integer = 0
        AddHandler clk.intervalElapsed, Sub() Threading.Interlocked.Increment(ticks)
        Threading.Thread.Sleep(50)
        ' No ticks are counted before startClock, although the handler is already attached.
        Assert.Equal(0, ticks)
        clk.startClock()
        Dim until = Now.AddSeconds(5)
        ' Day 6 at 23:59 wraps to day 0 after 60 simulated seconds, which is two 30-second ticks;
        ' the five-second limit keeps the loop from running forever if it never wraps.
        While clk.days <> 0 AndAlso Now < until
            Threading.Thread.Sleep(1)
        End While
        clk.pauseClock()
        Assert.Equal(0, clk.days)
        Assert.Equal(0, clk.hours)
        Threading.Thread.Sleep(20)
        ' The count taken after pausing must stay unchanged over the next 100 ms, and the wrap
        ' needed at least the two ticks worked out above.
        Dim paused = ticks
        Threading.Thread.Sleep(100)
        Assert.Equal(paused, ticks)
        Assert.True(paused >= 2)
        clk.stopClock()
    End Sub
End Class

Public Class SunLineTests
    <Fact>
    Public Sub SunPositionAndNightBoundary()
        Dim sl As New SunLine
        ' The sun's longitude is 15 degrees a zulu hour away from 0 at noon: (12 - 6) * 15 gives
        ' 90 at hour 6 and (12 - 18) * 15 gives -90 at hour 18.
        Assert.Equal(0.0, sl.findSunLongitude(12), 6)
        Assert.Equal(90.0, sl.findSunLongitude(6), 6)
        Assert.Equal(-90.0, sl.findSunLongitude(18), 6)
        ' The declination is that of today's date (the simulation runs on a weekday clock):
        ' within a degree of the simple cosine approximation.
        Dim approx = -23.44 * Math.Cos(2 * Math.PI / 365 * (Now.DayOfYear + 9))
        Assert.InRange(CDbl(sl.findSunDeclination(12)), approx - 1.5, approx + 1.5)

        ' At the equinox the boundary is the meridian pair 90 degrees either side of the sun.
        Dim poly = sl.slPoly(0, 0)
        Assert.NotEmpty(poly)
        ' Only the boundary points within 0.01 degrees of the equator are checked, and each must
        ' lie at longitude 90 east or west.
        For Each p In poly.Where(Function(c) Math.Abs(c.loc.Lat) < 0.01)
            Assert.Equal(90.0, Math.Abs(p.loc.Lon), 3)
        Next
        Assert.Equal(90.0, poly.Max(Function(c) c.loc.Lat), 3)
    End Sub
End Class

Public Class NavigationDataTests
    <Fact>
    Public Sub ReadsTheUtlFilesAndAMissingFileLeavesOnlyItsList()
        Dim dir = TestData.NewFolder()
        Using w As New IO.BinaryWriter(IO.File.Create(IO.Path.Combine(dir, "airways.utl")))
            ' Each record is written in the order the reader expects: a count, then per airway its
            ' ident, type byte, latitude and longitude, then its connections, each with ident,
            ' type, position, airway name and an integer and two doubles.
            w.Write(1) : w.Write("ALPHA") : w.Write(CByte(airway_type.high)) : w.Write(47.5) : w.Write(-122.3) : w.Write(1)
            w.Write("BRAVO") : w.Write(CByte(airway_type.high)) : w.Write(48.0) : w.Write(-122.0) : w.Write(" J1 ") : w.Write(4) : w.Write(20.5) : w.Write(32.1)
        End Using
        Using w As New IO.BinaryWriter(IO.File.Create(IO.Path.Combine(dir, "navaids.utl")))
            w.Write(1) : w.Write("SEA") : w.Write("SEATTLE") : w.Write("116.80") : w.Write("K1") : w.Write(47.43) : w.Write(-122.3)
        End Using
        Using w As New IO.BinaryWriter(IO.File.Create(IO.Path.Combine(dir, "procedures.utl")))
            w.Write(1) : w.Write("KSEA") : w.Write(CByte(0)) : w.Write("HAROB6") : w.Write(True) : w.Write(1) : w.Write(0) : w.Write(0)
            w.Write("ALL") : w.Write(CByte(transition_type.common)) : w.Write(340.0) : w.Write(1)
            w.Write("TF") : w.Write("HAROB") : w.Write(48.1) : w.Write(-122.5) : w.Write(CByte(0))
        End Using

        Dim nav As New NavDataPro(dir)
        Assert.Equal("BRAVO", nav.airways.Single().connections.Single().ident)
        ' The name is written as " J1 " and read back as "J1", so the reader trims it.
        Assert.Equal("J1", nav.airways(0).connections(0).airway)
        ' The distance is the last of the two doubles written for the connection.
        Assert.Equal(32.1, nav.airways(0).connections(0).distance)
        Assert.Equal("116.80", nav.navaids.Single().freq)
        Assert.Equal(-122.3, nav.navaids(0).loc.Lon)
        Assert.Equal("HAROB", nav.procedures.Single().commonTransition.legs.Single().ident)
        ' No fixes file is written, so fixes stays Nothing while the other three lists still load.
        Assert.Null(nav.fixes)
    End Sub
End Class

Public Class SimulatorDataTests
    <Fact>
    Public Sub SimulatorWeatherGivesFlightCategoryAndNilReportIsNotDecoded()
        Dim wx As New FltSim.wx_information("KSEA&A0 METAR 151853Z 18010KT&D975NG 9999&B-1500&D3047 BKN020&BKN000&C1&000&N", 42)
        Assert.Equal("KSEA", wx.icao)
        Assert.Equal("18:53Z", wx.observation_time)
        ' The broken layer at 2,000 feet is the ceiling, which gives MVFR.
        Assert.Equal("MVFR", wx.cond)
        Assert.Equal(42, wx.lastMinute)
        ' A few clouds below a broken layer are no ceiling; the time may come without its day.
        Dim fewBelow As New FltSim.wx_information("KSEA&A0 METAR 1853Z 18010KT&D975NG 9999&B-1500&D3047 FEW005&FEW000&C1&000&N BKN040&BKN000&C1&000&N", 42)
        Assert.Equal("18:53Z", fewBelow.observation_time)
        ' The few clouds at 500 feet are skipped and the broken layer at 4,000 feet is the
        ' ceiling, so the category is VFR.
        Assert.Equal("VFR", fewBelow.cond)

        Dim nil As New FltSim.wx_information("KSEA&A0 METAR NIL ", 42)
        Assert.Equal(String.Empty, nil.cond)
        ' A NIL report is not decoded: cond stays empty and lastMinute does not take the 42 handed
        ' in.
        Assert.NotEqual(42, nil.lastMinute)
    End Sub

    <Fact>
    Public Sub AiRadioFrequencyIsDecodedFromBcdAndANonDecimalNibbleIsRejected()
        Dim ai As New FltSim.aiAircaft_Information("N1", "CS1", "sleep", "", "KSEA", "KPDX", "", New Byte() {&H27, &H18}, "T", 0, 0, 0, 0, 0, 0)
        Assert.Equal("118.275", ai.comm1)
        ' The nibble A in &H2A is not a decimal digit, so building the aircraft throws.
        Assert.ThrowsAny(Of Exception)(Function() New FltSim.aiAircaft_Information("N1", "CS1", "sleep", "", "KSEA", "KPDX", "", New Byte() {&H2A, &H18}, "T", 0, 0, 0, 0, 0, 0))
    End Sub
End Class
