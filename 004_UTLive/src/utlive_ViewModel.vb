Imports DataContainers.UI
Imports DataContainers.visualization.statistics

''' <summary>
''' The root view model. The application creates it as the resource "utlvm" and the main window
''' takes it as its DataContext, so every view reaches the other view models through it.
''' </summary>
Public Class utlive_ViewModel
    Inherits PropertyChange

    Private _ui As UI_ViewModel
    Private _sb As SB_ViewModel
    Private _stats As Stats_ViewModel
    Private _fv As FV_ViewModel
    Private _sim As utlSimulator.utlSimulator
    Private _var As New variables
    Private _productPath As String

    ''' <summary>
    ''' productPath is the program's folder: the imagery, welcome_default.html and utl_client.exe
    ''' are read from beside UTLive.exe. UI_ViewModel creates the engine (utlSimulator.GetSingleton),
    ''' and the language it chooses is the one the other view models start with.
    ''' </summary>
    Public Sub New()
        productPath = My.Application.Info.DirectoryPath

        ui = New UI_ViewModel(productPath)
        sim = utlSimulator.utlSimulator.GetSingleton(productPath, False)

        sb = New SB_ViewModel(productPath, ui.curLang)
        stats = New Stats_ViewModel(sim.sched, ui.curLang)
        stats.TaskUpdateStatistics(sim.info)
        fv = New FV_ViewModel(productPath)

        AddHandler ui.RefreshLanguage, AddressOf ui_RefreshLanguage
    End Sub

    ''' <summary>
    ''' The status board, statistics and map keep their own copy of the texts: each gets the new
    ''' language's, and the statistics panels are drawn again with it.
    ''' </summary>
    Private Sub ui_RefreshLanguage()
        sb.curLang = CType(ui.curLang.Clone, language_settings)
        stats.curLang = CType(ui.curLang.Clone, language_settings)
        stats.SetStatisticsLabels()
        stats.TriggerUpdates()
        If fv.map IsNot Nothing Then fv.map.curLang = CType(ui.curLang.Clone, language_settings)
    End Sub

#Region "Statistics selection"
    ''' <summary>
    ''' A country clicked on the statistics map: the map and data modes come from the caller
    ''' (MapType, DataType values) and the figures are counted again for the country.
    ''' </summary>
    Public Sub SetSelectedCountry(info As SelectedCountryData, map As MapType, data As DataType)
        stats.SelectCountry(info, map, data, sim.info)
    End Sub

    ''' <summary>
    ''' An airport clicked on the statistics map; as SetSelectedCountry.
    ''' </summary>
    Public Sub SetSelectedAirport(icao As String, map As MapType, data As DataType)
        stats.SelectAirport(icao, map, data, sim.info)
    End Sub
#End Region

#Region "Properties"
    Public Property productPath As String
        Get
            Return _productPath
        End Get
        Set(value As String)
            _productPath = value
            OnPropertyChanged("productPath")
        End Set
    End Property

    Public Property ui As UI_ViewModel
        Get
            Return _ui
        End Get
        Set(value As UI_ViewModel)
            _ui = value
            OnPropertyChanged("ui")
        End Set
    End Property

    Public Property sb As SB_ViewModel
        Get
            Return _sb
        End Get
        Set(value As SB_ViewModel)
            _sb = value
            OnPropertyChanged("sb")
        End Set
    End Property

    Public Property stats As Stats_ViewModel
        Get
            Return _stats
        End Get
        Set(value As Stats_ViewModel)
            _stats = value
            OnPropertyChanged("stats")
        End Set
    End Property

    Public Property fv As FV_ViewModel
        Get
            Return _fv
        End Get
        Set(value As FV_ViewModel)
            _fv = value
            OnPropertyChanged("fv")
        End Set
    End Property

    Public Property sim As utlSimulator.utlSimulator
        Get
            Return _sim
        End Get
        Set(value As utlSimulator.utlSimulator)
            _sim = value
            OnPropertyChanged("sim")
        End Set
    End Property

    Public Property var As variables
        Get
            Return _var
        End Get
        Set(value As variables)
            _var = value
            OnPropertyChanged("var")
        End Set
    End Property
#End Region
End Class
