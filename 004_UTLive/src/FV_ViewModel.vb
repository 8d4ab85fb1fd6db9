Imports System.Windows.Input

''' <summary>
''' View model of the flight view (map and clock controls): the map's own view model, the engine
''' and the commands the map and the day/hour/minute selectors call.
''' </summary>
Public Class FV_ViewModel
    Inherits PropertyChange

    Private _map As FVmap_ViewModel
    Private _sim As utlSimulator.utlSimulator
    Private _productPath As String

    Public Sub New(thePath As String)
        productPath = thePath
        sim = utlSimulator.utlSimulator.GetSingleton(thePath, False)
        map = New FVmap_ViewModel

        Initialize_Commands()
    End Sub

#Region "Commands"
    Public Property setSelectedAircraft As ICommand
    Public Property setNewCenter As ICommand
    Public Property zoomInFlightViewMap As ICommand
    Public Property zoomOutFlightViewMap As ICommand
    Public Property adjustDay As ICommand
    Public Property adjustHour As ICommand
    Public Property adjustMinute As ICommand

    Private Sub Initialize_Commands()
        setSelectedAircraft = New RelayCommand(AddressOf execute_setSelectedAircraft)
        setNewCenter = New RelayCommand(AddressOf execute_setNewCenter)
        zoomInFlightViewMap = New RelayCommand(AddressOf execute_zoomInFlightViewMap)
        zoomOutFlightViewMap = New RelayCommand(AddressOf execute_zoomOutFlightViewMap)
        adjustDay = New RelayCommand(AddressOf execute_adjustDay)
        adjustHour = New RelayCommand(AddressOf execute_adjustHour)
        adjustMinute = New RelayCommand(AddressOf execute_adjustMinute)
    End Sub

    Private Sub execute_setSelectedAircraft(param As Object)
    End Sub
    Private Sub execute_setNewCenter(param As Object)
    End Sub
    Private Sub execute_zoomInFlightViewMap(param As Object)
    End Sub
    Private Sub execute_zoomOutFlightViewMap(param As Object)
    End Sub
    Private Sub execute_adjustDay(param As Object)
    End Sub
    Private Sub execute_adjustHour(param As Object)
    End Sub
    Private Sub execute_adjustMinute(param As Object)
    End Sub
#End Region

#Region "Properties"
    Public Property map As FVmap_ViewModel
        Get
            Return _map
        End Get
        Set(value As FVmap_ViewModel)
            _map = value
            OnPropertyChanged("map")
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

    Public Property productPath As String
        Get
            Return _productPath
        End Get
        Set(value As String)
            _productPath = value
            OnPropertyChanged("productPath")
        End Set
    End Property
#End Region
End Class
