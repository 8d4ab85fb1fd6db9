Imports System.Windows.Input

''' <summary>
''' View model of the flight view (map and clock controls): the map's own view model, the engine
''' and the commands the map and the day/hour/minute selectors call.
''' </summary>
Public Class FV_ViewModel
    Inherits PropertyChange

    Private _map As FVmap_ViewModel
    Private WithEvents _sim As utlSimulator.utlSimulator
    Private _productPath As String

    Public Sub New(thePath As String)
        productPath = thePath
        sim = utlSimulator.utlSimulator.GetSingleton(thePath, False)
        map = New FVmap_ViewModel(thePath, sim)
        AddHandler map.settings.PropertyChanged, AddressOf settings_PropertyChanged

        ' The start time offered is the engine's clock, which starts at the current UTC time.
        setupDay = sim.simClock.days
        setupHour = sim.simClock.hours
        setupMinute = sim.simClock.minutes
        ' The map's tiles, corner and night outline exist before its first drawing.
        map.TaskBuildFlightViewMaps(sim.zHr, sim.zMin, sim)

        Initialize_Commands()
    End Sub

    ''' <summary>
    ''' Choosing a preset (fvSetup_Location) moves the map to its place and zoom.
    ''' </summary>
    Private Sub settings_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Select Case e.PropertyName.ToLower.Trim
            Case "selectedpreset"
                Dim preset As DataContainers.visualization.flightview.map_location = map.settings.selectedPreset
                If preset IsNot Nothing AndAlso preset.loc IsNot Nothing Then
                    map.zoom = preset.zoom
                    map.mapCenter = preset.loc.Clone
                    map.forceRedraw = True
                    rebuild_map()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' The engine raises this each simulated second on its clock's thread. The aircraft are drawn
    ''' again each second; at second 0 the night shading is computed again for the new minute.
    ''' </summary>
    Private Sub _sim_fv_intervalElapsed() Handles _sim.fv_intervalElapsed
        Try
            Dim zSec As Integer = sim.zSec
            Windows.Application.Current.Dispatcher.BeginInvoke(
                Sub()
                    If zSec = 0 Then
                        map.TaskBuildFlightViewMaps(sim.zHr, sim.zMin, sim)
                        map.redrawNight = True
                        map.triggerRedraw(False)
                    Else
                        map.triggerAircraftRedraw()
                    End If
                End Sub)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Works out the tiles, corner, time zone and night outline for the current centre and zoom,
    ''' then has the map drawn again.
    ''' </summary>
    Private Sub rebuild_map()
        map.triggerUpdatingAdorner(True)
        map.TaskBuildFlightViewMaps(sim.zHr, sim.zMin, sim)
        map.triggerRedraw(True)
    End Sub

    ''' <summary>
    ''' One wheel notch (a signed delta) steps a field by one, wrapping within its range.
    ''' </summary>
    Private Shared Function step_value(value As Integer, delta As Object, range As Integer) As Integer
        Dim newValue As Integer = value + Math.Sign(CInt(delta))
        If newValue < 0 Then newValue += range
        If newValue >= range Then newValue -= range
        Return newValue
    End Function

#Region "Commands"
    Public Property setSelectedAircraft As ICommand
    Public Property setNewCenter As ICommand
    Public Property zoomInFlightViewMap As ICommand
    Public Property zoomOutFlightViewMap As ICommand
    Public Property adjustDay As ICommand
    Public Property adjustHour As ICommand
    Public Property adjustMinute As ICommand
    Public Property startSimulation As ICommand
    Public Property pauseSimulation As ICommand
    Public Property resumeSimulation As ICommand
    Public Property resetSimulation As ICommand

    Private Sub Initialize_Commands()
        setSelectedAircraft = New RelayCommand(AddressOf execute_setSelectedAircraft)
        setNewCenter = New RelayCommand(AddressOf execute_setNewCenter)
        zoomInFlightViewMap = New RelayCommand(AddressOf execute_zoomInFlightViewMap, Function(p) map.zoom < 3)
        zoomOutFlightViewMap = New RelayCommand(AddressOf execute_zoomOutFlightViewMap, Function(p) map.zoom > 0)
        adjustDay = New RelayCommand(AddressOf execute_adjustDay)
        adjustHour = New RelayCommand(AddressOf execute_adjustHour)
        adjustMinute = New RelayCommand(AddressOf execute_adjustMinute)
        startSimulation = New RelayCommand(AddressOf execute_startSimulation, Function(p) Not sim.isRunning)
        pauseSimulation = New RelayCommand(AddressOf execute_pauseSimulation, Function(p) sim.isRunning AndAlso Not isPaused)
        resumeSimulation = New RelayCommand(AddressOf execute_resumeSimulation, Function(p) sim.isRunning AndAlso isPaused)
        resetSimulation = New RelayCommand(AddressOf execute_resetSimulation, Function(p) sim.isRunning)
    End Sub

    ''' <summary>
    ''' fvAircraft hands on the clicked aircraft's acID, or an empty string when the click selected
    ''' none; the flight is looked up among the engine's flights.
    ''' </summary>
    Private Sub execute_setSelectedAircraft(param As Object)
        Dim acID As String = CStr(param)
        Dim found As utlSimulator.simFlight = Nothing
        If Not String.IsNullOrEmpty(acID) Then
            found = sim.flights.ToArray.FirstOrDefault(Function(f) f IsNot Nothing AndAlso f.acID = acID)
        End If
        map.selectedSimFlight = found
        map.fvAircraftSelected = If(found Is Nothing, Visibility.Collapsed, Visibility.Visible)
        map.triggerAircraftRedraw()
    End Sub
    Private Sub execute_setNewCenter(param As Object)
        map.mapCenter = CType(param, AviationMath.Location)
        rebuild_map()
    End Sub
    Private Sub execute_zoomInFlightViewMap(param As Object)
        map.zoom += 1
        rebuild_map()
    End Sub
    Private Sub execute_zoomOutFlightViewMap(param As Object)
        map.zoom -= 1
        rebuild_map()
    End Sub

    ''' <summary>
    ''' The selectors set the start time; while the simulation runs they move the engine's clock
    ''' from its current time, one field at a time (values below -1 leave a field unchanged).
    ''' </summary>
    Private Sub execute_adjustDay(param As Object)
        If sim.isRunning Then
            setupDay = step_value(sim.simClock.days, param, 7)
            sim.fv_adjust_simClock(setupDay, -2, -2)
        Else
            setupDay = step_value(setupDay, param, 7)
        End If
    End Sub
    Private Sub execute_adjustHour(param As Object)
        If sim.isRunning Then
            setupHour = step_value(sim.simClock.hours, param, 24)
            sim.fv_adjust_simClock(-2, setupHour, -2)
        Else
            setupHour = step_value(setupHour, param, 24)
        End If
    End Sub
    Private Sub execute_adjustMinute(param As Object)
        If sim.isRunning Then
            setupMinute = step_value(sim.simClock.minutes, param, 60)
            sim.fv_adjust_simClock(-2, -2, setupMinute)
        Else
            setupMinute = step_value(setupMinute, param, 60)
        End If
    End Sub

    ''' <summary>
    ''' fv_start_simulation leaves a field that is 0 unchanged, so the clock is first set to the
    ''' chosen time (which takes 0) and then started from it.
    ''' </summary>
    Private Sub execute_startSimulation(param As Object)
        sim.fv_adjust_simClock(setupDay, setupHour, setupMinute)
        sim.fv_start_simulation(setupDay, setupHour, setupMinute)
        isPaused = False
    End Sub
    Private Sub execute_pauseSimulation(param As Object)
        sim.fv_pause_simClock()
        isPaused = True
    End Sub
    Private Sub execute_resumeSimulation(param As Object)
        sim.fv_unpause_simClock()
        isPaused = False
    End Sub
    Private Sub execute_resetSimulation(param As Object)
        sim.fv_reset_simulation()
        isPaused = False
        map.selectedSimFlight = Nothing
        map.fvAircraftSelected = Visibility.Collapsed
        map.triggerAircraftRedraw()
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

    ''' <summary>
    ''' The start time chosen with the day / hour / minute selectors (day 0 is Monday).
    ''' </summary>
    Public Property setupDay As Integer
        Get
            Return _setupDay
        End Get
        Set(value As Integer)
            _setupDay = value
            OnPropertyChanged("setupDay")
        End Set
    End Property
    Private _setupDay As Integer

    Public Property setupHour As Integer
        Get
            Return _setupHour
        End Get
        Set(value As Integer)
            _setupHour = value
            OnPropertyChanged("setupHour")
        End Set
    End Property
    Private _setupHour As Integer

    Public Property setupMinute As Integer
        Get
            Return _setupMinute
        End Get
        Set(value As Integer)
            _setupMinute = value
            OnPropertyChanged("setupMinute")
        End Set
    End Property
    Private _setupMinute As Integer

    Public Property isPaused As Boolean
        Get
            Return _isPaused
        End Get
        Set(value As Boolean)
            _isPaused = value
            OnPropertyChanged("isPaused")
        End Set
    End Property
    Private _isPaused As Boolean
#End Region
End Class
