Imports DataContainers.UI
Imports Xunit

''' <summary>
''' UTLive's start: the languages it offers and the one it chooses, by the two calls that
''' UI_ViewModel.load_languages makes (Languages.load_language_list and find_language). The view
''' model's own call cannot run here: choosing the language refills the label colour list, whose
''' items hold WPF colours (PresentationCore).
''' </summary>
Public Class UTLive_ShellTests
    <Fact>
    Public Sub LanguagesComeFromTheTranslationFileAndTheSavedNameChoosesOne()
        Dim appData = TestData.NewFolder()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", appData)
        Dim data = IO.Path.Combine(appData, "VelmeVik", "utLive", "Data")
        IO.Directory.CreateDirectory(data)
        Dim t As New translation
        t.languageList.Add(New language_settings("GBR", "English"))
        t.languageList.Add(New language_settings("DEU", "Deutsch") With {.tabs_dashboard = "Übersicht"})
        Using w As New IO.StreamWriter(IO.Path.Combine(data, "translation.xml"))
            Call New Xml.Serialization.XmlSerializer(GetType(translation)).Serialize(w, t)
        End Using

        Dim langs = UTLive.Languages.load_language_list(TestData.NewFolder())
        Assert.Equal({"English", "Deutsch"}, langs.Select(Function(l) l.header))
        Assert.Equal("Übersicht", UTLive.Languages.find_language(langs, "Deutsch").tabs_dashboard)
        ' A name the list lacks gives the first language.
        Assert.Same(langs(0), UTLive.Languages.find_language(langs, "Klingon"))
    End Sub
End Class
