Imports DataContainers
Imports DataContainers.fltinfo
Imports DataContainers.visualization.statistics
Imports Xunit

''' <summary>
''' The statistics tab's figures (UTLive Stats_ViewModel) from a schedule and reference data the
''' test makes: two countries AAA and BBB, airports KAAA and KAAB in AAA and KBBB in BBB, airlines
''' XA (AAA) and XB (BBB). Departure times are minutes from Monday 0000 local.
''' </summary>
Public Class UTLive_StatisticsTests
    ' cCode|oCode|fltnum|eCode|dep|dep_iso|dLocal|dZulu|arr|arr_iso|aLocal|aZulu|acftID
    Private ReadOnly scheduleLines As String() = {
        "XA|XA|1|738|KAAA|AAA|600|600|KAAB|AAA|660|660|-1",        ' Mon 10:00 domestic
        "XA|XA|2|738|KAAA|AAA|630|630|KBBB|BBB|800|800|-1",        ' Mon 10:30 international
        "XA|XA|3|320|KAAB|AAA|1500|1500|KAAA|AAA|1560|1560|-1",    ' Tue 01:00 domestic
        "XB|XB|4|320|KBBB|BBB|2000|2000|KAAA|AAA|2150|2150|-1",    ' Tue 09:20 international from BBB
        "XA|XB|5|E75|KAAA|AAA|10079|10079|KAAB|AAA|60|60|-1"}      ' Sun 23:59 domestic, XA flown by XB

    Private Function MakeInfo() As default_information
        Dim info As New default_information
        info.airports.Add(New airport_information With {.icao = "KAAA", .name = "Alpha Intl", .city = "Alpha", .iso = "AAA", .country = "Aland", .hasIntl = True, .loc = New AviationMath.Location(10, 20)})
        info.airports.Add(New airport_information With {.icao = "KAAB", .name = "Alpha South", .city = "Beta", .iso = "AAA", .country = "Aland", .loc = New AviationMath.Location(8, 21)})
        info.airports.Add(New airport_information With {.icao = "KBBB", .name = "Bravo", .city = "Bravo", .iso = "BBB", .country = "Bland", .loc = New AviationMath.Location(-5, 40)})
        info.airlines.Add(New airline_information With {.code = "XA", .name = "Alpha Air", .country = "AAA", .callsign = "ALPHA"})
        info.airlines.Add(New airline_information With {.code = "XB", .name = "Bravo Air", .country = "BBB", .callsign = "BRAVO"})
        Return info
    End Function

    ''' <summary>
    ''' ApplicationData points at a new folder; the country outlines are written there in the
    ''' layout load_country_polygon_data reads.
    ''' </summary>
    Private Function MakeViewModel() As UTLive.Stats_ViewModel
        Dim appData = TestData.NewFolder()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", appData)
        WritePolygons(IO.Path.Combine(appData, "VelmeVik", "utLive", "Data"))

        Dim sched As New schedule_information
        For Each line In scheduleLines
            sched.flight.Add(New flight_schedule(line))
        Next
        Return New UTLive.Stats_ViewModel(sched, New UI.language_settings)
    End Function

    Private Sub WritePolygons(dataDir As String)
        IO.Directory.CreateDirectory(dataDir)
        Using w As New IO.BinaryWriter(IO.File.Create(IO.Path.Combine(dataDir, "polygonMap.utd")))
            w.Write(CShort(2))
            WriteShape(w, 1, "AAA", "Aland", 190, 75, 10, 10)
            WriteShape(w, 2, "BBB", "Bland", 210, 90, 20, 10)
        End Using
    End Sub

    ''' <summary>
    ''' One shape with one square part; bounds are in the map's frame (lon + 180, 90 - lat).
    ''' </summary>
    Private Sub WriteShape(w As IO.BinaryWriter, id As Integer, code As String, name As String, left As Double, top As Double, width As Double, height As Double)
        w.Write(id)
        w.Write(code) : w.Write(name) : w.Write(code) : w.Write("Test")
        w.Write(CShort(0))
        w.Write(left) : w.Write(top) : w.Write(width) : w.Write(height)
        w.Write(CShort(1))
        w.Write(id * 10)
        w.Write(CShort(0))
        w.Write(left) : w.Write(top) : w.Write(width) : w.Write(height)
        w.Write(CShort(4))
        For Each p In {(90 - top, left - 180), (90 - top, left - 180 + width), (90 - top - height, left - 180 + width), (90 - top - height, left - 180)}
            w.Write(p.Item1) : w.Write(p.Item2) : w.Write(CShort(0))
        Next
    End Sub

    <Fact>
    Public Sub HourlyCountsWholeWorld()
        Dim vm = MakeViewModel()
        Assert.Equal("XXX", vm.selectedCountry.Code)

        vm.SelectGraphMode(GraphType.hourly, MakeInfo())

        With vm.stats
            Assert.Equal(3, .Domestic)
            Assert.Equal(2, .International)
            Assert.Equal(168, .ListDomestic.Count)
            Assert.Equal(168, .ListInternational.Count)
            ' Monday 10:00 and 10:30 share hour 10; Tuesday 01:00 is hour 25; Sunday 23:59 hour 167.
            Assert.Equal(1, .ListDomestic(10))
            Assert.Equal(1, .ListDomestic(25))
            Assert.Equal(1, .ListDomestic(167))
            Assert.Equal(1, .ListInternational(10))
            Assert.Equal(1, .ListInternational(33))
            Assert.Equal(3, .ListDomestic.Sum)
            Assert.Equal(2, .ListInternational.Sum)
        End With
        ' Buckets 0 to 1: the step rounds below 1 and becomes 1, an axis from 0 to 5.
        Assert.Equal(1, vm.graphInterval)
        Assert.Equal(0, vm.graphMin)
        Assert.Equal(5, vm.graphMax)
        Assert.True(vm.isReady)
        Assert.False(vm.isUpdating)
    End Sub

    <Fact>
    Public Sub DailyThenWeeklyCountsAndWorldShare()
        Dim vm = MakeViewModel()
        Dim info = MakeInfo()

        vm.SelectGraphMode(GraphType.daily, info)
        Assert.Equal({1, 1, 0, 0, 0, 0, 1}, vm.stats.ListDomestic.ToArray)
        Assert.Equal({1, 1, 0, 0, 0, 0, 0}, vm.stats.ListInternational.ToArray)
        Assert.Equal(0, vm.graphMin)
        Assert.Equal(5, vm.graphMax)

        ' Weekly is the totals ring: the day buckets of the last update are dropped.
        vm.SelectGraphMode(GraphType.weekly, info)
        Assert.Equal(GraphType.Current, vm.graphMode)
        Assert.Empty(vm.stats.ListDomestic)
        Assert.Empty(vm.stats.ListInternational)
        Assert.Equal(5, vm.stats.TotalDatabaseFlights)
        Assert.Equal("100%", vm.statLabels.PctValue)
        Assert.Equal("World", vm.statLabels.TitleLabel)
        ' Every pair flown, grouped by carrier name: Alpha Air has two operators, so it gets a header.
        Assert.Equal({"header", "operator", "operator", "carrier"}, vm.stats.AirlineList.Select(Function(a) a.DisplayType).ToArray)
    End Sub

    <Fact>
    Public Sub ClickedCountryShowsItsFiguresAndAirports()
        Dim vm = MakeViewModel()
        Assert.Equal(2, vm.country_poly.Count)

        vm.SelectCountry(New SelectedCountryData With {.Code = "AAA"}, MapType.Country, DataType.Countries, MakeInfo())

        Assert.Equal("Aland", vm.selectedCountry.Name)
        With vm.stats
            Assert.Equal(3, .Domestic)
            Assert.Equal(1, .International)
            Assert.Equal(2, .Airports)
            Assert.Equal(2, .Airlines)
            Assert.Equal(3, .Airframes)
            Assert.Equal({"KAAA", "KAAB"}, .AirportList.Select(Function(a) a.icao).OrderBy(Function(c) c).ToArray)
            Assert.Equal({"BBB"}, .DestinationISO.ToArray)
            ' The balloon of the selected country: its two carrier/operator pairs.
            Assert.Single(.AirlineLocations)
            Assert.Equal(2, .AirlineLocations(0).Airline.Count)
        End With
        Assert.Equal("80%", vm.statLabels.PctValue)

        ' A code the outlines lack falls back to the World entry.
        vm.SelectCountry(New SelectedCountryData With {.Code = "ZZZ"}, MapType.World, DataType.Countries, MakeInfo())
        Assert.Equal("XXX", vm.selectedCountry.Code)
        Assert.Equal(5, vm.stats.Domestic + vm.stats.International)
        Assert.Empty(vm.stats.AirportList)
    End Sub

    <Fact>
    Public Sub ClickedAirportShowsItsRoutesAndHourlyCounts()
        Dim vm = MakeViewModel()
        Dim info = MakeInfo()
        vm.SelectGraphMode(GraphType.hourly, info)

        vm.SelectAirport("KAAA", MapType.Airport, DataType.Airports, info)

        Assert.Equal(DataType.airport_route, vm.dataMode)
        Assert.Equal({"KAAB", "KBBB"}, vm.selectedAirport.Dest.Select(Function(a) a.icao).OrderBy(Function(c) c).ToArray)
        With vm.stats
            Assert.Equal(2, .Domestic)
            Assert.Equal(1, .International)
            Assert.Equal(2, .Airlines)
            Assert.Equal(2, .Airframes)
            Assert.Equal(1, .ListDomestic(10))
            Assert.Equal(1, .ListDomestic(167))
            Assert.Equal(0, .ListDomestic(25))
            Assert.Equal(1, .ListInternational(10))
            Assert.Equal(1, .ListInternational.Sum)
        End With
        Assert.Equal("KAAA", vm.statLabels.AirportCode)
        Assert.Equal("Alpha, Aland", vm.statLabels.AirportLocation)
    End Sub

    <Fact>
    Public Sub ChosenAirlineShowsItsRoutesAndCounts()
        Dim vm = MakeViewModel()
        Dim info = MakeInfo()
        vm.SelectGraphMode(GraphType.daily, info)
        Dim item = vm.stats.AirlineList.First(Function(a) a.cCode = "XA" AndAlso a.oCode = "XA")

        vm.SelectAirline(item, info)

        Assert.Equal(DataType.airline_route, vm.dataMode)
        Assert.Equal("Alpha Air", vm.selectedAirline.oName)
        Assert.Equal("AAA", vm.selectedAirline.iso)
        With vm.stats
            Assert.Equal(2, .Domestic)
            Assert.Equal(1, .International)
            Assert.Equal(2, .Airports)
            Assert.Equal(3, .RoutesList.Count)
            Assert.Equal({1, 1, 0, 0, 0, 0, 0}, .ListDomestic.ToArray)
            Assert.Equal({1, 0, 0, 0, 0, 0, 0}, .ListInternational.ToArray)
            Assert.Single(.AirlineList)
        End With
        Assert.Equal("XA", vm.statLabels.AirlineValue)

        ' The list rebuilt by the update clears the combo's choice: no item changes nothing.
        vm.SelectAirline(Nothing, info)
        Assert.Equal("XA", vm.selectedAirline.cCode)
    End Sub
End Class
