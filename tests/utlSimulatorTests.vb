Imports DataContainers
Imports DataContainers.fltinfo
Imports Xunit
Imports utlSimulator

''' <summary>
''' The jobs of UTLive's engine, through GetSingleton and the members UTLive calls, on the data
''' folder that DataFolder writes (every leg on day 1; 10:20 is minute 2060 of the week).
''' </summary>
Public Class utlSimulatorTests
    Implements IDisposable

    Private ReadOnly appData As String = TestData.NewFolder()
    Private engine As utlSimulator.utlSimulator

    ''' <summary>
    ''' Points ApplicationData at the test's folder, writes the data there (extra lets a test add
    ''' files first) and builds a fresh engine on it.
    ''' </summary>
    Private Function Load(Optional settings As UI.settings_information = Nothing, Optional extra As Action(Of String) = Nothing) As utlSimulator.utlSimulator
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", appData)
        Dim folder = DataFolder.Write(appData, settings)
        If extra IsNot Nothing Then extra(folder)
        TestData.ResetSingleton(GetType(UI.settings_information))
        TestData.ResetSingleton(GetType(utlSimulator.utlSimulator))
        engine = utlSimulator.utlSimulator.GetSingleton(folder, False)
        Return engine
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If engine IsNot Nothing Then engine.simClock.stopClock()
        TestData.ResetSingleton(GetType(utlSimulator.utlSimulator))
        TestData.ResetSingleton(GetType(UI.settings_information))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Nothing)
    End Sub

    Private Shared Function Nums(list As IEnumerable(Of simFlight)) As List(Of Integer)
        Return list.Select(Function(f) f.fltNum).OrderBy(Function(n) n).ToList
    End Function

    <Fact>
    Public Sub LoadFillsInformationScheduleAddonsRepaintsAndTails()
        Dim sim = Load()
        Assert.Equal({"KAAA", "KBBB", "KCCC"}, sim.info.airports.Select(Function(a) a.icao))
        Assert.Equal({"AAL", "BBB", "XXX"}, sim.info.airlines.Select(Function(a) a.code))
        Assert.Equal(DataFolder.AddonName, sim.addons.Single.name)
        ' six schedule legs, the add-on's leg (its aircraft after the schedule's last, 3) and the six GA placeholders
        Assert.Equal(13, sim.sched.flight.Count)
        Dim bbb = sim.sched.flight.Single(Function(f) f.cCode = "BBB")
        Assert.Equal(4, bbb.acftID)
        Assert.Equal(6, sim.sched.flight.Where(Function(f) f.cCode = "XXX").Count)
        Assert.True(sim.settings.addons.Single(Function(a) a.name = DataFolder.AddonName).IsSelected)
        Assert.Equal(3, sim.repaintsInfo.repaints.Count)
        Assert.Equal("Test AAL B738", sim.repaintsInfo.repaints.First.repaintBucket.Single)
        ' every aircraft has a tail number by its operator's or its country's rules (N, 1-9, digits, two letters)
        For Each id In {1, 2, 3, 4}
            Assert.Matches("^N[1-9][0-9]+[A-Z][A-Z]$", sim.tails.First(Function(t) t.acftID = id).tailNumber)
        Next
    End Sub
End Class
