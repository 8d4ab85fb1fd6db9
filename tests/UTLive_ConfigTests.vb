Imports System.Collections.ObjectModel
Imports System.Reflection
Imports DataContainers
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' UTLive's configuration jobs that end in files: the simulator search (registry keys and folders
''' the test makes), the [AContain] labels in the simulator's cfg, the installed aircraft and the
''' fleets they fill, repaints.xml and the engine's reload. UI_ViewModel's constructor builds WPF
''' colour lists, so the view model is taken without it and given the fields the constructor sets
''' (path, settings, engine, repaints serializer, commands); the rest runs as the program runs it.
''' </summary>
Public Class UTLive_ConfigTests
    Implements IDisposable

    Private Const FsxKey As String = "Software\Microsoft\Microsoft Games\Flight Simulator\10.0"
    Private Const SteamKey As String = "Software\Microsoft\Microsoft Games\Flight Simulator - Steam Edition\10.0"

    Private ReadOnly appData As String = TestData.NewFolder()
    Private engine As utlSimulator.utlSimulator

    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", appData)
        TestData.ResetSingleton(GetType(UI.settings_information))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.CurrentUser.DeleteSubKeyTree(FsxKey, False)
        Registry.CurrentUser.DeleteSubKeyTree(SteamKey, False)
        DataFolder.Release(engine)
    End Sub

    Private Shared Sub SetField(vm As Object, name As String, value As Object)
        GetType(UTLive.UI_ViewModel).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(vm, value)
    End Sub

    Private Shared Function Run(vm As Object, name As String, ParamArray args As Object()) As Object
        Return GetType(UTLive.UI_ViewModel).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(vm, args)
    End Function

    ''' <summary>
    ''' The view model on productPath with what its constructor sets apart from the WPF lists.
    ''' </summary>
    Private Function ViewModel(productPath As String, Optional sim As utlSimulator.utlSimulator = Nothing) As UTLive.UI_ViewModel
        Dim vm = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(UTLive.UI_ViewModel)), UTLive.UI_ViewModel)
        SetField(vm, "productPath", productPath)
        SetField(vm, "RepaintInformation_Serializer", New Xml.Serialization.XmlSerializer(GetType(FltSim.repaints_information)))
        SetField(vm, "_origRepaints", New ObservableCollection(Of FltSim.repaint_visual))
        vm.settings = UI.settings_information.GetSingleton(productPath)
        vm.sim = sim
        vm.repaintsInfo = New FltSim.repaints_information
        vm.fs_installed_aircraft = New List(Of FltSim.fs_aircraft_information)
        vm.assignedRepaints = New ObservableCollection(Of FltSim.repaint_visual)
        vm.simulatorList = New ObservableCollection(Of UI.fltsimulator_info)
        Run(vm, "Initialize_Commands")
        Return vm
    End Function

    ''' <summary>
    ''' The engine on a data folder (DataFolder) whose information also names the fallbacks of B738.
    ''' </summary>
    Private Function LoadEngine(folder As String) As utlSimulator.utlSimulator
        Dim infoFile = IO.Path.Combine(folder, "Data", "information.xml")
        Dim info As fltinfo.default_information
        Using r As New IO.StreamReader(infoFile)
            info = CType(New Xml.Serialization.XmlSerializer(GetType(fltinfo.default_information)).Deserialize(r), fltinfo.default_information)
        End Using
        info.fallbacks.Add(New utlGlobal.fallback_information With {.code = "B738", .fallback = New List(Of String) From {"B737"}})
        DataFolder.WriteInformation(folder, info)
        engine = DataFolder.LoadEngine(folder)
        Return engine
    End Function

    <Runtime.InteropServices.DllImport("libc")>
    Private Shared Function symlink(target As String, linkPath As String) As Integer
    End Function

    ''' <summary>
    ''' The code writes exe.xml to the cfg folder spelt in lower case, which Windows finds whatever the
    ''' case: here the lower-case names (microsoft\fsx) are links to the folder.
    ''' </summary>
    Private Sub LowerCaseAlias(parent As String, child As String)
        symlink(parent, IO.Path.Combine(appData, parent.ToLower))
        symlink(child, IO.Path.Combine(appData, parent, child.ToLower))
    End Sub

    Private Shared Function Folder(ParamArray parts As String()) As String
        Dim dir = IO.Path.Combine(parts)
        IO.Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>
    ''' An FSX folder (fsx.exe, SimObjects\Airplanes) whose fsx.cfg in ApplicationData lists it: a
    ''' utLive repaint of the BBB fleet, a plain utLive B738, an entry without ui_type and, in a
    ''' folder with a panel, another maker's aircraft.
    ''' </summary>
    Private Function FsxInstall() As String
        Dim fsx = Folder(appData, "fsx")
        IO.File.WriteAllText(IO.Path.Combine(fsx, "fsx.exe"), "")
        IO.File.WriteAllLines(IO.Path.Combine(Folder(appData, "Microsoft", "FSX"), "fsx.cfg"), {"[Main]", "SimObjectPaths.0=SimObjects\Airplanes"})
        LowerCaseAlias("Microsoft", "FSX")
        IO.File.WriteAllLines(IO.Path.Combine(Folder(fsx, "SimObjects", "Airplanes", "UTL_B738"), "aircraft.cfg"), {
            "[General]", "category=airplane",
            "[fltsim.0]", "title=UTLive_B738.BBB.BBB", "sim=B738", "ui_manufacturer=Ultimate Traffic Live", "ui_type=B738 jet", "ui_variation=BBB Air",
            "[fltsim.1]", "title=UTLive_B738", "sim=B738", "ui_manufacturer=Ultimate Traffic Live", "ui_type=B738 jet", "ui_variation=Plain",
            "[fltsim.2]", "title=Ground power", "sim=GPU", "ui_manufacturer=Acme"})
        Folder(fsx, "SimObjects", "Airplanes", "Acme_X1", "panel")
        IO.File.WriteAllLines(IO.Path.Combine(fsx, "SimObjects", "Airplanes", "Acme_X1", "aircraft.cfg"), {
            "[General]", "category=airplane",
            "[fltsim.0]", "title=Acme X1", "sim=X1", "ui_manufacturer=Acme", "ui_type=X1", "ui_variation=House"})
        Return fsx
    End Function

    <Fact>
    Public Sub SimulatorSearchFindsFsxSavesAndRegistersTheClient()
        Dim product = Folder(appData, "VelmeVik", "utLive")
        Dim fsx = FsxInstall()
        Registry.CurrentUser.CreateSubKey(FsxKey).SetValue("AppPath", fsx)
        Dim vm = ViewModel(product)
        Dim changed As New List(Of String)
        AddHandler vm.settings.PropertyChanged, Sub(s, e) changed.Add(e.PropertyName)

        vm.validate_fs_installations()
        vm.count_aircraft_installed_sims()
        vm.build_available_simulators()

        Dim cfg = appData & "\Microsoft\FSX\fsx.cfg"
        Assert.Equal(fsx, vm.settings.fsx_info.path)
        Assert.Equal(cfg, vm.settings.fsx_info.cfgPath)
        Assert.True(vm.settings.fsx_info.available)
        Assert.False(vm.settings.steam_info.available)
        ' The client is launched through exe.xml beside fsx.cfg.
        Assert.Contains("<Path>" & (product & "\utl_client.exe").Replace("/", "\") & "</Path>", IO.File.ReadAllText(IO.Path.Combine(appData, "Microsoft", "FSX", "exe.xml")))
        ' Counting added the utLive aircraft folder to fsx.cfg and found the four fltsim entries.
        Assert.Equal(4, vm.settings.fsx_info.numAircraft)
        Assert.Equal((product & "\utLive Aircraft").Replace("/", "\"), New FltSim.IniFile(cfg).GetString("Main", "SimObjectPaths.1", ""))
        Assert.Equal({"Microsoft® FSX"}, vm.simulatorList.Select(Function(s) s.desc))
        Assert.Equal("Microsoft® FSX", vm.settings.fsInfo.desc)
        ' Only the choice of the simulator found (not the save after the search) starts loading one.
        Assert.Equal(1, changed.Where(Function(n) n = "fsInfo").Count)
        ' The texts, taken again when the simulator changes, name it and break their lines.
        vm.curLang = New UI.language_settings
        vm.displayHelp.Execute("help_dash_fs")
        Assert.StartsWith("Dashboard Microsoft® FSX Settings" & vbCrLf & vbCrLf & "An overview", vm.helpText)
        ' The search saved what it found.
        TestData.ResetSingleton(GetType(UI.settings_information))
        Assert.Equal(fsx, UI.settings_information.GetSingleton(product).fsx_info.path)
    End Sub

    <Fact>
    Public Sub HandChosenFolderAndCfgAreSavedAndKeptAtTheNextStart()
        Dim product = Folder(appData, "VelmeVik", "utLive")
        Dim fsx = FsxInstall()
        Dim cfg = Folder(appData, "elsewhere") & "\fsx.cfg"
        IO.File.Copy(IO.Path.Combine(appData, "Microsoft", "FSX", "fsx.cfg"), cfg)
        Dim vm = ViewModel(product)
        SetField(vm, "_prevSettings", vm.settings.Clone)

        ' install_fsx: the main folder, then the cfg folder.
        vm.setSimulatorInformation.Execute(New UI.fltsimulator_info With {.desc = "Microsoft® FSX", .path = fsx & "\", .fsType = fltsim_type.fsx})
        Assert.True(vm.saveSettings.CanExecute(Nothing))
        vm.settings.fsx_info.objPath = cfg
        vm.settings.fsx_info.cfgPath = cfg
        vm.build_available_simulators()
        vm.saveSettings.Execute(Nothing)

        TestData.ResetSingleton(GetType(UI.settings_information))
        Dim restarted = ViewModel(product)
        restarted.validate_fs_installations()
        Assert.Equal(fsx & "\", restarted.settings.fsx_info.path)
        Assert.Equal(cfg, restarted.settings.fsx_info.cfgPath)
    End Sub

    <Fact>
    Public Sub SteamEditionGetsExeXmlAndItsCfgIsLeftAlone()
        Dim product = Folder(appData, "VelmeVik", "utLive")
        Dim steam = Folder(appData, "steam")
        IO.File.WriteAllText(IO.Path.Combine(steam, "fsx.exe"), "")
        Dim cfgFile = IO.Path.Combine(Folder(appData, "Microsoft", "FSX-SE"), "fsx_se.cfg")
        LowerCaseAlias("Microsoft", "FSX-SE")
        IO.File.WriteAllLines(cfgFile, {"[Main]", "SimObjectPaths.0=SimObjects\Airplanes"})
        Registry.CurrentUser.CreateSubKey(SteamKey).SetValue("AppPath", steam)
        Dim vm = ViewModel(product)

        vm.validate_fs_installations()

        Assert.True(vm.settings.steam_info.available)
        Assert.False(vm.settings.fsx_info.available)
        Assert.DoesNotContain("Launch.Addon", IO.File.ReadAllText(cfgFile))
        Assert.Equal("SimObjects\Airplanes", New FltSim.IniFile(cfgFile).GetString("Main", "SimObjectPaths.0", ""))
        Assert.Contains("utLive fs client", IO.File.ReadAllText(IO.Path.Combine(appData, "Microsoft", "FSX-SE", "exe.xml")))
    End Sub

    <Fact>
    Public Sub LabelsAreWrittenToTheActiveSimulatorsCfgAndReadBack()
        Dim product = Folder(appData, "VelmeVik", "utLive")
        Dim cfg = IO.Path.Combine(Folder(appData, "p3d4"), "prepar3d.cfg")
        IO.File.WriteAllLines(cfg, {"[Display]", "Fullscreen=0"})
        Dim vm = ViewModel(product)
        vm.labelDelay = Enumerable.Range(1, 5).Select(Function(i) New UI.label_time_information With {.val = i}).ToList
        vm.settings.p3d4_info.cfgPath = cfg
        vm.settings.fsInfo = vm.settings.p3d4_info
        With vm.settings.labelSelect
            .manufacturer = True
            .tail = True
            .plan = False
        End With
        vm.settings.labelColor = "green"
        vm.settings.labelDelay = vm.labelDelay(2)

        vm.saveSettings.Execute(Nothing)

        Dim ini As New FltSim.IniFile(cfg)
        Assert.Equal("0", ini.GetString("Display", "Fullscreen", ""))
        Assert.Equal("1", ini.GetString("AContain", "ShowLabelManufacturer", ""))
        Assert.Equal("1", ini.GetString("AContain", "ShowLabelTailNumber", ""))
        Assert.Equal("0", ini.GetString("AContain", "ShowLabelFlightPlan", ""))
        Assert.Equal("FF008000", ini.GetString("AContain", "LabelColor", ""))
        Assert.Equal("3000", ini.GetString("AContain", "LabelDelay", ""))
        Assert.True(IO.File.Exists(IO.Path.Combine(product, "ui_settings.xml")))

        ' Loading the simulator reads them back; a colour the cfg spells otherwise becomes red.
        vm.settings.labelSelect.manufacturer = False
        vm.settings.labelSelect.plan = True
        ini.WriteString("AContain", "LabelDelay", "4500")
        Run(vm, "update_settings_with_cfg_labels")
        Assert.True(vm.settings.labelSelect.manufacturer)
        Assert.False(vm.settings.labelSelect.plan)
        Assert.Equal("green", vm.settings.labelColor)
        Assert.Equal(4, vm.settings.labelDelay.val)
        ' The delay combo's items keep their values.
        Assert.Equal({1, 2, 3, 4, 5}, vm.labelDelay.Select(Function(d) d.val))
        ini.WriteString("AContain", "LabelColor", "ff008000")
        Run(vm, "update_settings_with_cfg_labels")
        Assert.Equal("red", vm.settings.labelColor)
    End Sub

    <Fact>
    Public Sub InstalledAircraftAreReadAndFillTheFleetsWithoutRepaints()
        Dim product = DataFolder.Write(appData)
        DataFolder.WriteRepaints(product, New FltSim.repaints_information With {.repaints = New List(Of FltSim.repaint_fleet) From {
            DataFolder.Fleet("XXX", "XXX", "GL0", "Test XXX GL0")}})
        Dim fsx = FsxInstall()
        Dim vm = ViewModel(product, LoadEngine(product))
        vm.settings.fsx_info.path = fsx & "\"
        vm.settings.fsx_info.cfgPath = appData & "\Microsoft\FSX\fsx.cfg"
        vm.settings.fsx_info.objPath = appData & "\Microsoft\FSX\fsx.cfg"

        Run(vm, "read_fs_aircraft", vm.settings.fsx_info)

        Dim acft = vm.fs_installed_aircraft
        Assert.Equal({"UTLive_B738.BBB.BBB", "UTLive_B738", "Acme X1"}, acft.Select(Function(a) a.title).OrderByDescending(Function(t) t.StartsWith("UTL")))
        Dim bbb = acft.First(Function(a) a.title = "UTLive_B738.BBB.BBB")
        Assert.True(bbb.isUTL)
        Assert.Equal({"B738", "BBB", "BBB"}, {bbb.repaintInfo.eCode, bbb.repaintInfo.cCode, bbb.repaintInfo.oCode})
        Assert.False(acft.First(Function(a) a.title = "Acme X1").isAI)

        Run(vm, "load_repaints")
        Run(vm, "update_repaints_for_missing")

        ' The schedule flies AAL and BBB B738: BBB gets its own repaint, AAL the plain one.
        Dim saved As FltSim.repaints_information
        Using r As New IO.StreamReader(IO.Path.Combine(product, "Data", "repaints.xml"))
            saved = CType(New Xml.Serialization.XmlSerializer(GetType(FltSim.repaints_information)).Deserialize(r), FltSim.repaints_information)
        End Using
        Dim titles = Function(car As String) saved.repaints.Single(Function(f) f.car = car AndAlso f.equip = "B738").vis.Select(Function(v) v.title).ToList
        Assert.Equal({"UTLive_B738.BBB.BBB"}, titles("BBB"))
        Assert.Equal({"UTLive_B738"}, titles("AAL"))
        ' Every fleet the schedule flies but the file lacked was added (the general aviation ones too).
        Assert.Equal("utLive added " & (saved.repaints.Count - 1) & " new repaints", vm.infoMessage)
    End Sub

    <Fact>
    Public Sub ChosenFleetShowsItsRepaintsAndSavingReachesTheEngine()
        Dim product = DataFolder.Write(appData)
        Dim sim = LoadEngine(product)
        Dim vm = ViewModel(product, sim)
        Run(vm, "load_repaints")

        ' Equipment order: the equipment lists the carriers flying it, the carrier its operators.
        vm.utSelectedEquipment = sim.info.aircraft.Single(Function(a) a.code = "B738")
        Assert.Equal({"AAL", "BBB"}, vm.utCarrierList.Select(Function(a) a.code).OrderBy(Function(c) c))
        vm.utSelectedCarrier = vm.utCarrierList.Single(Function(a) a.code = "AAL")
        vm.utSelectedOperator = vm.utOperatorList.Single
        Assert.Equal({"Test AAL B738"}, vm.assignedRepaints.Select(Function(v) v.title))

        vm.assignedRepaints(0).val = 100
        vm.selectedPossibleAssign = New FltSim.fs_aircraft_information With {.title = "New AAL paint", .ui_manufacturer = "Ultimate Traffic Live", .ui_type = "B738 jet", .ui_variation = "AAL Air"}
        Assert.True(vm.assignAircraft.CanExecute(Nothing))
        vm.assignAircraft.Execute(Nothing)
        Assert.Equal({50, 50}, vm.assignedRepaints.Select(Function(v) v.val))
        Assert.True(vm.saveAircraftRepaints.CanExecute(Nothing))
        vm.saveAircraftRepaints.Execute(Nothing)
        Assert.False(vm.saveAircraftRepaints.CanExecute(Nothing))

        Dim fleet = sim.repaintsInfo.repaints.Single(Function(f) f.car = "AAL" AndAlso f.equip = "B738")
        Assert.Equal({"Test AAL B738", "New AAL paint"}, fleet.vis.Select(Function(v) v.title))
        Assert.Equal({50, 50}, fleet.vis.Select(Function(v) v.val))

        ' A fleet left incomplete shows nothing, so nothing can be saved for it.
        vm.utSelectedCarrier = Nothing
        Assert.Empty(vm.assignedRepaints)
        Assert.False(vm.saveAircraftRepaints.CanExecute(Nothing))
    End Sub

    <Fact>
    Public Sub TailRuleIsPreviewedEditedAndSavedWhereTheEngineReadsIt()
        Dim product = DataFolder.Write(appData)
        Dim sim = LoadEngine(product)
        Dim vm = ViewModel(product, sim)

        ' Choosing the airline (rules N, 1-9, 0-9, A-Z, A-Z) shows its flag and a tail it would give.
        vm.tailAirline = sim.info.airlines.Single(Function(a) a.code = "AAL")
        Assert.Equal(product & "\Imagery\Flags\USA.png", vm.tailFlag)
        Assert.Matches("^N[1-9][0-9][A-Z][A-Z]$", vm.previewTail)
        Assert.False(vm.saveRule.CanExecute(Nothing))

        ' A rule box edits the chosen airline's rule; the engine reads the saved rule on its next load.
        vm.tailAirline.rules(1) = "7"
        vm.previewRule.Execute(Nothing)
        Assert.Matches("^N7[0-9][A-Z][A-Z]$", vm.previewTail)
        Assert.True(vm.saveRule.CanExecute(Nothing))
        vm.saveRule.Execute(vm.tailAirline)
        Assert.False(vm.saveRule.CanExecute(Nothing))

        ' A second save on the same airline writes its rules again.
        vm.tailAirline.rules(2) = "5"
        vm.saveRule.Execute(vm.tailAirline)
        Assert.Equal(5, sim.info.airlines.Single(Function(a) a.code = "AAL").rules.Count)

        sim.simClock.stopClock()
        Assert.Equal({"N", "7", "5", "A-Z", "A-Z"}, LoadEngine(product).info.airlines.Single(Function(a) a.code = "AAL").rules)
    End Sub
End Class
