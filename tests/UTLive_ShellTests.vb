Imports DataContainers.UI
Imports Xunit

''' <summary>
''' UTLive's start: the languages it offers and the one it chooses at start (UI_ViewModel.load_languages
''' through Languages.load_language_list and find_language). UI_ViewModel itself holds WPF values
''' (Media.Color), so it cannot be created under Mono; the rest of the shell jobs are read through.
''' </summary>
Public Class UTLive_ShellTests
    <Fact>
    Public Sub LanguagesComeFromTheTranslationFileAndTheSavedNameChoosesOne()
        Dim appData = TestData.NewFolder()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", appData)
        Assert.Equal(appData, Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData))
        Dim data = IO.Path.Combine(appData, "VelmeVik", "utLive", "Data")
        IO.Directory.CreateDirectory(data)
        Dim t As New translation
        t.languageList.Add(New language_settings("GBR", "English"))
        t.languageList.Add(New language_settings("DEU", "Deutsch") With {.tabs_dashboard = "Übersicht"})
        Using w As New IO.StreamWriter(IO.Path.Combine(data, "translation.xml"))
            Call New Xml.Serialization.XmlSerializer(GetType(translation)).Serialize(w, t)
        End Using

        ' The program's folder holds ui_settings.xml with the language chosen last time.
        Dim productPath = TestData.NewFolder()
        TestData.ResetSingleton(GetType(settings_information))
        Dim s = settings_information.GetSingleton(productPath)
        s.currentLanguage = "Deutsch"
        s.save_settings(productPath)
        TestData.ResetSingleton(GetType(settings_information))
        Dim saved = settings_information.GetSingleton(productPath)

        Dim langs = UTLive.Languages.load_language_list(productPath)
        Assert.Equal({"English", "Deutsch"}, langs.Select(Function(l) l.header))
        Assert.Equal("Übersicht", UTLive.Languages.find_language(langs, saved.currentLanguage).tabs_dashboard)
        ' A name the list lacks gives the first language; a language without a flag image clones.
        Assert.Same(langs(0), UTLive.Languages.find_language(langs, "Klingon"))
        Assert.Equal("Deutsch", CType(langs(1).Clone, language_settings).header)
        TestData.ResetSingleton(GetType(settings_information))
    End Sub

    <Fact>
    Public Sub WithoutTheTranslationFileEnglishAloneIsOffered()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", TestData.NewFolder())
        Dim langs = UTLive.Languages.load_language_list(TestData.NewFolder())
        Assert.Equal("English", Assert.Single(langs).header)
        Assert.Equal("Dashboard", langs(0).tabs_dashboard)
    End Sub
End Class
