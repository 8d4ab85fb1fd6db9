Imports DataContainers
Imports DataContainers.fltinfo

''' <summary>
''' Writes the product's data folder (ApplicationData\VelmeVik\utLive) that the engines read, by
''' serializing the project's own classes: Data\information.xml, the encrypted
''' Schedules\utl_airlines.utl, add-on schedules, Data\repaints.xml and ui_settings.xml. Airports
''' keep UTC, so a leg's local times are its zulu times (minutes of the week).
''' </summary>
Public Module DataFolder
    Public Const AddonName As String = "Test Addon"

    ''' <summary>
    ''' The schedule Write uses: three AAL aircraft between KAAA and KBBB (55 nm apart), all on
    ''' day 1 (Tuesday).
    ''' </summary>
    Public ReadOnly ScheduleLines As String() = {
        Leg("AAL", "AAL", 100, "B738", "KAAA", "USA", 2040, "KBBB", "USA", 2100, 1),
        Leg("AAL", "AAL", 101, "B738", "KBBB", "USA", 2160, "KAAA", "USA", 2220, 1),
        Leg("AAL", "AAL", 200, "B738", "KBBB", "USA", 1740, "KAAA", "USA", 1800, 2),
        Leg("AAL", "AAL", 201, "B738", "KAAA", "USA", 2100, "KBBB", "USA", 2160, 2),
        Leg("AAL", "AAL", 300, "B738", "KAAA", "USA", 2058, "KBBB", "USA", 2118, 3),
        Leg("AAL", "AAL", 301, "B738", "KBBB", "USA", 2220, "KAAA", "USA", 2280, 3)}

    ''' <summary>
    ''' A complete folder under appData, returned: airports KAAA, KBBB and KCCC (3.7 nm from KAAA,
    ''' in no schedule), aircraft B738, airlines AAL and XXX, country USA, the schedule above, the
    ''' add-on AddonName (airline BBB, one leg KBBB-KAAA 10:50-11:50 on day 1), repaints for
    ''' AAL/BBB B738 and XXX GL0. Without settings, ui_settings.xml turns the weather delay off and
    ''' points both network addresses at a closed port on this machine.
    ''' </summary>
    Public Function Write(appData As String, Optional settings As UI.settings_information = Nothing) As String
        Dim folder = Folders(appData)
        Dim info As New default_information
        info.airports.AddRange({Airport("KAAA", "USA", 40.0, -74.0), Airport("KBBB", "USA", 40.5, -73.0), Airport("KCCC", "USA", 40.05, -74.05)})
        info.airlines.AddRange({Airline("AAL", "USA"), Airline("XXX", "USA")})
        info.aircraft.Add(Aircraft("B738"))
        info.country_rules.Add(Country("USA", "N", "1-9", "0-9", "0-9", "A-Z", "A-Z"))
        WriteInformation(folder, info)
        WriteSchedule(folder, ScheduleLines)

        Dim addon As New addon_schedule With {.name = AddonName}
        addon.airlines.Add(Airline("BBB", "USA"))
        addon.schedule.Add(Leg("BBB", "BBB", 500, "B738", "KBBB", "USA", 2030, "KAAA", "USA", 2090, 1))
        WriteAddon(folder, addon)

        WriteRepaints(folder, New FltSim.repaints_information With {.repaints = New List(Of FltSim.repaint_fleet) From {
            Fleet("AAL", "AAL", "B738", "Test AAL B738"), Fleet("BBB", "BBB", "B738", "Test BBB B738"), Fleet("XXX", "XXX", "GL0", "Test XXX GL0")}})

        If settings Is Nothing Then
            settings = New UI.settings_information With {.doWeatherDelay = False,
                .connectivityAddress = "http://127.0.0.1:9/", .metarAddress = "http://127.0.0.1:9/metars.xml.gz"}
        End If
        WriteSettings(folder, settings)
        Return folder
    End Function

    ''' <summary>
    ''' Points ApplicationData at a new temporary folder and returns its empty product folder.
    ''' </summary>
    Public Function Prepare() As String
        Dim appData = TestData.NewFolder()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", appData)
        Return Folders(appData)
    End Function

    Private Function Folders(appData As String) As String
        Dim folder = IO.Path.Combine(appData, "VelmeVik", "utLive")
        IO.Directory.CreateDirectory(IO.Path.Combine(folder, "Data"))
        IO.Directory.CreateDirectory(IO.Path.Combine(folder, "Schedules"))
        Return folder
    End Function

    Public Sub WriteInformation(folder As String, info As default_information)
        Save(IO.Path.Combine(folder, "Data", "information.xml"), info)
    End Sub

    Public Sub WriteRepaints(folder As String, repaints As FltSim.repaints_information)
        Save(IO.Path.Combine(folder, "Data", "repaints.xml"), repaints)
    End Sub

    Public Sub WriteAddon(folder As String, addon As addon_schedule)
        Save(IO.Path.Combine(folder, "Schedules", addon.name & ".xml"), addon)
    End Sub

    Public Sub WriteSettings(folder As String, settings As UI.settings_information)
        Save(IO.Path.Combine(folder, "ui_settings.xml"), settings)
    End Sub

    ''' <summary>
    ''' Schedules\utl_airlines.utl: a header line and the legs, encrypted as the program keeps it.
    ''' </summary>
    Public Sub WriteSchedule(folder As String, legs As IEnumerable(Of String))
        Dim plain = IO.Path.Combine(folder, "Schedules", "utl_airlines.txt")
        IO.File.WriteAllLines(plain, {";Test schedule|1.0"}.Concat(legs))
        Call New UI.FileProtection().EncryptToFile(plain, IO.Path.Combine(folder, "Schedules", "utl_airlines.utl"))
        IO.File.Delete(plain)
    End Sub

    ''' <summary>
    ''' One schedule line: cCode|oCode|fltnum|eCode|dep|dep_iso|dLocal|dZulu|arr|arr_iso|aLocal|aZulu|acftID.
    ''' </summary>
    Public Function Leg(c As String, o As String, fltnum As Integer, e As String, dep As String, depIso As String, dTime As Integer,
                        arr As String, arrIso As String, aTime As Integer, acftID As Integer) As String
        Return String.Join("|", c, o, fltnum, e, dep, depIso, dTime, dTime, arr, arrIso, aTime, aTime, acftID)
    End Function

    Public Function Airport(icao As String, iso As String, lat As Double, lon As Double, Optional maxRwyLen As Integer = 8000) As airport_information
        Dim apt As New airport_information With {.icao = icao, .iata = icao.Substring(1), .name = icao & " Field", .city = icao,
            .country = iso, .iso = iso, .isoTZ = "UTC", .location_name = icao & " City",
            .loc = New AviationMath.Location(lat, lon), .defaultSet = True, .subMode = 1, .maxRwyLen = maxRwyLen}
        apt.parking.sml_ramp = 1
        Return apt
    End Function

    ''' <summary>
    ''' Without rules the airline's tail numbers are N, 1-9, a digit and two letters.
    ''' </summary>
    Public Function Airline(code As String, country As String, ParamArray rules As String()) As airline_information
        If rules.Length = 0 Then rules = {"N", "1-9", "0-9", "A-Z", "A-Z"}
        Return New airline_information With {.code = code, .name = code & " Air", .iata = code.Substring(0, 2), .callsign = code & "AIR",
            .country = country, .isDomestic = True, .rules = rules.ToList}
    End Function

    Public Function Aircraft(code As String) As aircraft_information
        Return New aircraft_information With {.code = code, .name = code & " jet", .useCode = code, .rwyType = "HARD",
            .crzSpd = 450, .crzAlt = 35000, .range = 2900, .minRunway = 5000, .radius = 20, .drawSize = 2}
    End Function

    Public Function Country(iso As String, ParamArray rules As String()) As utlGlobal.country_information
        Return New utlGlobal.country_information With {.code = iso, .name = iso, .iso = iso, .rules = rules.ToList}
    End Function

    Public Function Fleet(car As String, oper As String, equip As String, ParamArray titles As String()) As FltSim.repaint_fleet
        Return New FltSim.repaint_fleet With {.car = car, .oper = oper, .equip = equip,
            .vis = titles.Select(Function(t) New FltSim.repaint_visual With {.title = t, .val = 1}).ToList}
    End Function

    ''' <summary>
    ''' UTLive's engine, loaded afresh (its settings too) from a data folder.
    ''' </summary>
    Public Function LoadEngine(folder As String) As utlSimulator.utlSimulator
        TestData.ResetSingleton(GetType(UI.settings_information))
        TestData.ResetSingleton(GetType(utlSimulator.utlSimulator))
        Return utlSimulator.utlSimulator.GetSingleton(folder, False)
    End Function

    ''' <summary>
    ''' Stops the engine's clock and forgets the engine, the settings and the ApplicationData folder.
    ''' </summary>
    Public Sub Release(engine As utlSimulator.utlSimulator)
        If engine IsNot Nothing Then engine.simClock.stopClock()
        TestData.ResetSingleton(GetType(utlSimulator.utlSimulator))
        TestData.ResetSingleton(GetType(UI.settings_information))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Nothing)
    End Sub

    Public Sub Save(Of T)(path As String, value As T)
        Using w As New IO.StreamWriter(path)
            Call New Xml.Serialization.XmlSerializer(GetType(T)).Serialize(w, value)
        End Using
    End Sub
End Module
