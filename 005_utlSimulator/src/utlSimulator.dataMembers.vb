' Holds the simulator's shared state and builds its single instance. The constructor first creates
' the XML serializers and loads settings for the product path. It then loads external data, sets
' up the maintenance list and its maximum, and reads the current UTC time into the zulu clock
' fields. Only then does it create the simulation clock from those fields, start it and mark it
' paused. GetSingleton runs that constructor once under a lock and hands the same instance to
' every caller.
Imports System.Collections.ObjectModel
Imports DataContainers
Imports DataContainers.fltinfo
Imports DataContainers.simulation
Imports DataContainers.visualization.flightview
Imports DataContainers.UI

Partial Public Class utlSimulator
    Inherits PropertyChange

#Region "Data Members"

    Private _productPath As String = String.Empty
    Private _sched As New DataContainers.FltInfo.schedule_information()
    Private _repaintsInfo As New DataContainers.FltSim.repaints_information
    Private _tails As New List(Of DataContainers.fltinfo.tail_number_values)
    Private _maintenanceList As New List(Of Integer)
    Private _curMaintenance As Integer = 0
    ''' <summary>
    ''' -1 lies outside any real second (0–59), so it cannot match the first second that is compared
    ''' against it.
    ''' </summary>
    Private _curUpdateSecond As Integer = -1
    Private _maintenanceMax As Integer = 5
    ''' <summary>
    ''' Seeding from the tick count gives each run a different random sequence.
    ''' </summary>
    Private simRandom As New Random(My.Computer.Clock.TickCount)
    Private _flights As New List(Of simFlight)
    Private _plansDictionary As New Dictionary(Of String, Dictionary(Of String, DataContainers.fltinfo.flight_plan_offset))
    Private _isRunning As Boolean = False
    Private _drawFlights As New ObservableCollection(Of DataContainers.fltinfo.aircraft_drawing_information)   'collection or array of flights in flight
    Private _sbFlights As New List(Of DataContainers.simulation.sb_flight_info)
    Private _boardType As DataContainers.StatusBoardType = DataContainers.StatusBoardType.Departure
    Private _boardAirport As New DataContainers.fltinfo.airport_information
    Private _sbDepFlights As New List(Of DataContainers.simulation.sb_fs_flight)
    Private _sbArrFlights As New List(Of DataContainers.simulation.sb_fs_flight)
    Private _fsBoard As Boolean = False
    Private _addons As New List(Of DataContainers.fltinfo.addon_schedule)    'used to read addon schedules.
    Private _use24Hour As Boolean = False
    Private _fsRunning As Boolean = False
    Private _userAltitude As Double = 0.0
    Private _doLoadGA As Boolean = False
    Private _limits As New limiting_lists
    ''' <summary>
    ''' -1 lies outside 0–59, so it cannot equal any real minute.
    ''' </summary>
    Private _prevMinute As Integer = -1
    ''' <summary>
    ''' Composite format strings whose {0} placeholder must be filled in before either path is used.
    ''' </summary>
    Private _metarCompressed As String = "{0}\Data\metars.xml.gz"
    Private _metarXML As String = "{0}\Data\metars.xml"


#Region "Clock Variables"
    Private foundRoundRobin As Boolean = False
    Private _zHr As Integer = 12
    Private _zMin As Integer = 0
    Private _zSec As Integer = 0
    Private _zDay As Integer = 0
    ''' <summary>
    ''' 720 equals 12 × 60, which matches the 12:00 defaults in _zHr and _zMin expressed as minutes;
    ''' _local mirrors this for the local fields.
    ''' </summary>
    Private _zulu As Integer = 720
    Private _lHr As Integer = 12
    Private _lMin As Integer = 0
    Private _lDay As Integer = 0
    Private _local As Integer = 720
#End Region

#End Region

#Region "Properties"



#End Region

    Protected Sub New(thePath As String, createGA As Boolean)
        _doLoadGA = createGA
        ' FromTypes returns one serializer per type in the array, so index 0 is the serializer for
        ' the single type passed.
        DefaultInformation_Serializer = System.Xml.Serialization.XmlSerializer.FromTypes(New Type() {GetType(DataContainers.fltinfo.default_information)})(0)

        AddonInformation_Serializer = System.Xml.Serialization.XmlSerializer.FromTypes(New Type() {GetType(DataContainers.fltinfo.addon_schedule)})(0)
        RepaintInformation_Serializer = System.Xml.Serialization.XmlSerializer.FromTypes(New Type() {GetType(DataContainers.FltSim.repaints_information)})(0)
        productPath = thePath
        settings = DataContainers.UI.settings_information.GetSingleton(thePath)

        ''initialize settings and such
        load_external_data()
        setup_maintenance_list()
        ' This must follow the settings assignment above, because it reads the maintenance
        ' percentage from settings.
        maintenanceMax = settings.maintenancePercentage
        ' The clock below is built from zDay, zHr and zMin, so this call must come before it.
        initialize_with_current_time()
        simClock = New Clock(1000, 1, zDay, zHr, zMin)
        simClock.startClock()
        simClock.isPaused = True
    End Sub

    ''' <summary>
    ''' Later calls return the existing instance and ignore their arguments, so the first caller's
    ''' path and createGA decide the configuration.
    ''' </summary>
    Public Shared Function GetSingleton(thePath As String, createGA As Boolean) As utlSimulator
        ' The lock stops two threads from each seeing Nothing and building separate instances.
        SyncLock PadLock
            If _thisInstance Is Nothing Then
                _thisInstance = New utlSimulator(thePath, createGA)
            End If
            Return _thisInstance
        End SyncLock
    End Function

    'grab the current UTC/Z time and set the simulation clock
    Private Sub initialize_with_current_time()
        Dim currentServerTimeZone As TimeZone = TimeZone.CurrentTimeZone
        Dim serverDateTime As Date = Date.Now
        Dim simYear As Integer = serverDateTime.Year
        Dim simUtcTime = currentServerTimeZone.ToUniversalTime(serverDateTime)
        zHr = simUtcTime.Hour
        zMin = simUtcTime.Minute
        ' DayOfWeek counts Sunday as 0. Shifting by one makes Monday 0: for Sunday, 0 − 1 = −1,
        ' and adding 7 gives 6.
        Dim jDay As Integer = simUtcTime.DayOfWeek
        jDay -= 1
        If jDay < 0 Then jDay += 7
        zDay = jDay

    End Sub

End Class
