Imports System.Collections.ObjectModel
Imports DataContainers.UI

Partial Public Class UI_ViewModel
    Inherits PropertyChange

#Region "Languages"
    Private _languageList As New ObservableCollection(Of language_settings)
    Private _selectedLanguage As language_settings

    ''' <summary>
    ''' The languages the program offers (Languages.load_language_list).
    ''' </summary>
    Public Property languageList As ObservableCollection(Of language_settings)
        Get
            Return _languageList
        End Get
        Set(value As ObservableCollection(Of language_settings))
            _languageList = value
            OnPropertyChanged("languageList")
        End Set
    End Property

    ''' <summary>
    ''' Choosing a language makes its texts the current ones, stores its name in
    ''' settings.currentLanguage, relabels the lists and tabs, and raises RefreshLanguage so the
    ''' other view models take the new texts.
    ''' </summary>
    Public Property selectedLanguage As language_settings
        Get
            Return _selectedLanguage
        End Get
        Set(value As language_settings)
            If value Is Nothing Then Return
            _selectedLanguage = value
            curLang = value
            settings.currentLanguage = value.header
            fill_label_combos()
            update_tab_labels()
            OnPropertyChanged("selectedLanguage")
            RaiseEvent RefreshLanguage()
        End Set
    End Property

    ''' <summary>
    ''' Fills the language list and chooses the one settings.currentLanguage names, else the first.
    ''' </summary>
    Public Sub load_languages()
        languageList = load_language_list(productPath)
        selectedLanguage = find_language(languageList, settings.currentLanguage)
    End Sub

    ''' <summary>
    ''' The main tabs' titles in the current language.
    ''' </summary>
    Private Sub update_tab_labels()
        dashboard_title = curLang.tabs_dashboard
        simulation_title = curLang.tabs_simulation
        statistics_title = curLang.tabs_statistics
        configuration_title = curLang.tabs_configuration
    End Sub
#End Region

End Class
