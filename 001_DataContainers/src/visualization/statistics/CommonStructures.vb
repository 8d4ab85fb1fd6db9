' Holds the plain data passed between the statistics views and the status boards. The statistics
' classes are settable property bags. Map shapes nest as ShapeMapData, then its PartMapData parts,
' then their PointMapData points, and complete_statistics gathers counts alongside the lists
' behind them. StatisticsAirport copies an airport record and adds a destination list. The status
' board classes call OnPropertyChanged on every property write so bound views refresh, and their
' set_headers methods rebuild column captions, marking the sorted column with an up or down arrow.
Imports System.Windows
Imports AviationMath
Namespace visualization.statistics
''' <summary>
''' BASE LABEL DATA FOR ALL LOCALIZATION
''' </summary>
Public Class Labels
    ''' <summary>
    ''' Every member is a string, the values included, so counts and percentages must arrive already
    ''' formatted for display.
    ''' </summary>
    Public Property TitleLabel As String
    Public Property PctValue As String
    Public Property PctLabel As String
    Public Property AirportCode As String
    Public Property AirportName As String
    Public Property AirportLocation As String
    Public Property DomesticValue As String
    Public Property DomesticHeader As String
    Public Property DomesticLabel As String
    Public Property InternationalValue As String
    Public Property InternationalHeader As String
    Public Property InternationalLabel As String
    Public Property AirframeValue As String
    Public Property AirframeHeader As String
    Public Property AirframeLabel As String
    Public Property AirlineValue As String
    Public Property AirlineHeader As String
    Public Property AirlineLabel As String
    Public Property AirportValue As String
    Public Property AirportHeader As String
    Public Property AirportLabel As String
End Class
''' <summary>
''' DATA NEEDED FOR GLOBE MAP
''' </summary>
Public Class GlobeInternals
    ''' <summary>
    ''' These are plain settable values with no checks. Nothing here derives one from another, so
    ''' whoever fills the object keeps centre, size, zoom, radius and bounds in step.
    ''' </summary>
    Public Property MidX As Double
    Public Property MidY As Double
    Public Property Width As Double
    Public Property Height As Double
    Public Property IntZoom As Integer
    Public Property BoundsLeft As Rect
    Public Property BoundsRight As Rect
    Public Property Radius As Double
    Public Property CenterLat As Double
    Public Property CenterLon As Double
End Class
''' <summary>
''' Zoom is stored at three levels: the shape's info, each part and each point. Bounds are stored at
''' two: the shape's info and each part.
''' </summary>
Public Class ShapeMapData
    Public Property ID As Integer
    Public Property Info As SelectedCountryData
    ''' <summary>
    ''' Parts starts as an empty list, like every list property in this file. A new instance can be
    ''' appended to without a null check.
    ''' </summary>
    Public Property Parts As New List(Of PartMapData)
End Class
Public Class SelectedCountryData
    Public Property Code As String
    Public Property Name As String
    Public Property Abbrev As String
    Public Property Continent As String
    Public Property Zoom As Int16
    Public Property Bounds As Rect
End Class
Public Class PartMapData
    Public Property ID As Integer
    Public Property Zoom As Int16
    Public Property Bounds As Rect
    Public Property Points As New List(Of PointMapData)
End Class
Public Class PointMapData
    Public Property loc As Location
    Public Property Zoom As Int16
End Class
''' <summary>
''' The scalar counts and the lists are set independently. Nothing ties Domestic to ListDomestic, or
''' Airports to AirportList.Count.
''' </summary>
Public Class complete_statistics
    Public Property TotalDatabaseFlights As Integer
    Public Property Domestic As Integer
    Public Property International As Integer
    Public Property Airports As Integer
    Public Property Airlines As Integer
    Public Property Airframes As Integer
    Public Property ListDomestic As New List(Of Integer)
    Public Property ListInternational As New List(Of Integer)
    Public Property AirportList As New List(Of fltinfo.airport_information)
    Public Property AirlineList As New List(Of fltinfo.airline_selection_item)
    Public Property DestinationISO As New List(Of String)
    Public Property AirlineLocations As New List(Of fltinfo.airline_location_information)
    Public Property RoutesList As New List(Of fltinfo.route)

End Class
Public Class StatisticsAirport
    Inherits fltinfo.airport_information
    ''' <summary>
    ''' Starts as an empty list, and the copy constructor leaves it empty. Destinations are never
    ''' taken from the source airport.
    ''' </summary>
    Private _dest As New List(Of fltinfo.airport_information)
    Public Property Dest As List(Of fltinfo.airport_information)
        Get
            Return _dest
        End Get
        Set(ByVal value As List(Of fltinfo.airport_information))
            ' Replacing the whole list raises a notice for "Dest". Adding to or removing from the
            ' current list raises none.
            _dest = value
            OnPropertyChanged("Dest")
        End Set
    End Property

    ''' <summary>
    ''' Builds an empty airport through the base constructor, with Dest empty.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Copies thirteen fields from apt one by one. apt is passed ByRef but never reassigned, so the
    ''' caller's variable is left unchanged.
    ''' </summary>
    Public Sub New(ByRef apt As fltinfo.airport_information)
        ' With apt Nothing, the new object keeps the base defaults, the same as the parameterless
        ' constructor gives.
        If apt IsNot Nothing Then
            Me.alt = apt.alt
            Me.city = apt.city
            Me.country = apt.country
            Me.iata = apt.iata
            Me.icao = apt.icao
            Me.iso = apt.iso
            Me.isoTZ = apt.isoTZ
            ' loc takes the result of apt.loc.Clone, not apt.loc itself. The other twelve fields
            ' are assigned directly.
            Me.loc = apt.loc.Clone
            Me.location_name = apt.location_name
            Me.name = apt.name
            Me.state = apt.state
            Me.hasIntl = apt.hasIntl
            Me.isLarge = apt.isLarge
        End If
    End Sub
End Class

End Namespace

Namespace visualization.statusboard
''' <summary>
''' Five counters, all starting at zero. Every write calls OnPropertyChanged with the property's own
''' name, even when the value is unchanged.
''' </summary>
Public Class flight_counts
    Inherits PropertyChange
    Public Property total() As Integer
        Get
            Return _total
        End Get
        Set(ByVal value As Integer)
            _total = value
            ' The string passed must match the property name exactly, or bindings listening on
            ' "total" miss the change.
            OnPropertyChanged("total")
        End Set
    End Property
    Private _total As Integer = 0
    Public Property ontime() As Integer
        Get
            Return _ontime
        End Get
        Set(ByVal value As Integer)
            _ontime = value
            OnPropertyChanged("ontime")
        End Set
    End Property
    Private _ontime As Integer = 0
    Public Property action() As Integer
        Get
            Return _action
        End Get
        Set(ByVal value As Integer)
            _action = value
            OnPropertyChanged("action")
        End Set
    End Property
    Private _action As Integer = 0
    Public Property arrdep() As Integer
        Get
            Return _arrdep
        End Get
        Set(ByVal value As Integer)
            _arrdep = value
            OnPropertyChanged("arrdep")
        End Set
    End Property
    Private _arrdep As Integer = 0
    Public Property delayed() As Integer
        Get
            Return _delayed
        End Get
        Set(ByVal value As Integer)
            _delayed = value
            OnPropertyChanged("delayed")
        End Set
    End Property
    Private _delayed As Integer = 0
End Class

''' <summary>
''' Captions for a single status board's columns and status words. Each write calls
''' OnPropertyChanged with the property's name.
''' </summary>
Public Class header_labels
    Inherits PropertyChange
    ''' <summary>
    ''' Field initializers run before New, which then reassigns every property. The constructor's
    ''' values are the ones that stand.
    ''' </summary>
    Private _airline As String = "airline"
    Public Property airline() As String
        Get

            Return _airline
        End Get
        Set(ByVal value As String)
            _airline = value
            OnPropertyChanged("airline")
        End Set
    End Property
    Private _fltnum As String = "flight"
    Public Property fltnum() As String
        Get
            Return _fltnum
        End Get
        Set(ByVal value As String)
            _fltnum = value
            OnPropertyChanged("fltnum")
        End Set
    End Property
    Private _city As String = "destination"
    Public Property city() As String
        Get
            Return _city
        End Get
        Set(ByVal value As String)
            _city = value
            OnPropertyChanged("city")
        End Set
    End Property
    Private _aircraft As String = "aircraft"
    Public Property aircraft() As String
        Get
            Return _aircraft
        End Get
        Set(ByVal value As String)
            _aircraft = value
            OnPropertyChanged("aircraft")
        End Set
    End Property
    Private _time As String = "departing"
    Public Property time() As String
        Get
            Return _time
        End Get
        Set(ByVal value As String)
            _time = value
            OnPropertyChanged("time")
        End Set
    End Property
    Private _status As String = "status"
    Public Property status() As String
        Get
            Return _status
        End Get
        Set(ByVal value As String)
            _status = value
            OnPropertyChanged("status")
        End Set
    End Property
    Private _boardType As String = "Departures"
    Public Property boardType() As String
        Get
            Return _boardType
        End Get
        Set(ByVal value As String)
            _boardType = value
            OnPropertyChanged("boardType")
        End Set
    End Property
    ''' <summary>
    ''' Starts as "departing", but New overwrites it with "boarding", so a fresh instance reports
    ''' "boarding".
    ''' </summary>
    Private _action As String = "departing"
    Public Property action() As String
        Get
            Return _action
        End Get
        Set(ByVal value As String)
            _action = value
            OnPropertyChanged("action")
        End Set
    End Property
    Private _enroute As String = "departed"
    Public Property enroute() As String
        Get
            Return _enroute
        End Get
        Set(ByVal value As String)
            _enroute = value
            OnPropertyChanged("enroute")
        End Set
    End Property
    ''' <summary>
    ''' Assigning through the properties rather than the fields raises a change notice for each of
    ''' the nine captions.
    ''' </summary>
    Public Sub New()
        airline = "airline"
        fltnum = "flight"
        city = "destination"
        aircraft = "aircraft"
        time = "departing"
        status = "status"
        boardType = "Departures"
        action = "boarding"
        enroute = "departed"
    End Sub
    ''' <summary>
    ''' Rebuilds the captions from the language settings for the given board. Only the sortable
    ''' columns can take the arrow; status never does.
    ''' </summary>
    Public Sub set_headers(ByVal bType As StatusBoardType, ByVal sOrder As StatusBoardSortType, ByVal sDir As StatusBoardSortDirection, ByRef lang As UI.language_settings)
        ' ord is a space followed by an up arrow for ascending or a down arrow otherwise. For
        ' example, descending gives " ▼".
        Dim ord As String = " " & IIf(sDir = StatusBoardSortDirection.ascending, "▲"c, "▼"c)
        ' The airline column takes the arrow both for airline and for none. Because enum aliases
        ' share values, flightID and enrouteTime land here too, air_no, speed and cs count as
        ' fltnum, and dep and arr match no column at all.
        airline = lang.sim_board_airline & IIf(sOrder = StatusBoardSortType.airline Or sOrder = StatusBoardSortType.none, ord, String.Empty)
        fltnum = lang.sim_board_flight & IIf(sOrder = StatusBoardSortType.fltnum, ord, String.Empty)
        aircraft = lang.sim_board_aircraft & IIf(sOrder = StatusBoardSortType.aircraft, ord, String.Empty)
        status = lang.sim_board_status
        ' Example: a departure board sorted by time, descending, sets time to sim_board_departing
        ' & " ▼". Airline, flight, aircraft and destination stay bare.
        Select Case bType
            Case StatusBoardType.departure
                city = lang.sim_board_destination & IIf(sOrder = StatusBoardSortType.city, ord, String.Empty)
                time = lang.sim_board_departing & IIf(sOrder = StatusBoardSortType.time, ord, String.Empty)
                action = lang.sim_board_status_boarding
                enroute = lang.sim_board_status_departed
                boardType = lang.sim_setup_sb_dep
            ' Any value other than departure lands here, including arrival and its aliases. This
            ' branch names the city column origin.
            Case Else
                city = lang.sim_board_origin & IIf(sOrder = StatusBoardSortType.city, ord, String.Empty)
                time = lang.sim_board_arriving & IIf(sOrder = StatusBoardSortType.time, ord, String.Empty)
                action = lang.sim_board_status_gate
                ' On this board the arriving caption serves as both the time column and the
                ' en-route status.
                enroute = lang.sim_board_arriving
                boardType = lang.sim_setup_sb_arr
        End Select
    End Sub
End Class

''' <summary>
''' Captions for a departures board and an arrivals board shown together, with separate flight and
''' equipment captions for each side. The fields have no initializers, so New gives them their first
''' values.
''' </summary>
Public Class fs_header_labels
    Inherits PropertyChange
    Private _flightDep As String
    Public Property flightDep() As String
        Get
            Return _flightDep
        End Get
        Set(ByVal value As String)
            _flightDep = value
            OnPropertyChanged("flightDep")
        End Set
    End Property
    Private _flightArr As String
    Public Property flightArr() As String
        Get
            Return _flightArr
        End Get
        Set(ByVal value As String)
            _flightArr = value
            OnPropertyChanged("flightArr")
        End Set
    End Property
    Private _destination As String
    Public Property destination() As String
        Get
            Return _destination
        End Get
        Set(ByVal value As String)
            _destination = value
            OnPropertyChanged("destination")
        End Set
    End Property
    Private _origin As String
    Public Property origin() As String
        Get
            Return _origin
        End Get
        Set(ByVal value As String)
            _origin = value
            OnPropertyChanged("origin")
        End Set
    End Property
    Private _equipmentDep As String
    Public Property equipmentDep() As String
        Get
            Return _equipmentDep
        End Get
        Set(ByVal value As String)
            _equipmentDep = value
            OnPropertyChanged("equipmentDep")
        End Set
    End Property
    Private _equipmentArr As String
    Public Property equipmentArr() As String
        Get
            Return _equipmentArr
        End Get
        Set(ByVal value As String)
            _equipmentArr = value
            OnPropertyChanged("equipmentArr")
        End Set
    End Property
    Private _departing As String
    Public Property departing() As String
        Get
            Return _departing
        End Get
        Set(ByVal value As String)
            _departing = value
            OnPropertyChanged("departing")
        End Set
    End Property
    Private _arriving As String
    Public Property arriving() As String
        Get
            Return _arriving
        End Get
        Set(ByVal value As String)
            _arriving = value
            OnPropertyChanged("arriving")
        End Set
    End Property
    Private _remarks As String
    Public Property remarks() As String
        Get
            Return _remarks
        End Get
        Set(ByVal value As String)
            _remarks = value
            OnPropertyChanged("remarks")
        End Set
    End Property
    Private _gate As String
    Public Property gate() As String
        Get
            Return _gate
        End Get
        Set(ByVal value As String)
            _gate = value
            OnPropertyChanged("gate")
        End Set
    End Property
    Private _runway As String
    Public Property runway() As String
        Get
            Return _runway
        End Get
        Set(ByVal value As String)
            _runway = value
            OnPropertyChanged("runway")
        End Set
    End Property
    Private _tail As String
    Public Property tail() As String
        Get
            Return _tail
        End Get
        Set(ByVal value As String)
            _tail = value
            OnPropertyChanged("tail")
        End Set
    End Property
    Private _altitude As String
    Public Property altitude() As String
        Get
            Return _altitude
        End Get
        Set(ByVal value As String)
            _altitude = value
            OnPropertyChanged("altitude")
        End Set
    End Property
    Private _speed As String
    Public Property speed() As String
        Get
            Return _speed
        End Get
        Set(ByVal value As String)
            _speed = value
            OnPropertyChanged("speed")
        End Set
    End Property
    Private _course As String
    Public Property course() As String
        Get
            Return _course
        End Get
        Set(ByVal value As String)
            _course = value
            OnPropertyChanged("course")
        End Set
    End Property
    ''' <summary>
    ''' These defaults are fixed English words. Afterwards only set_headers changes any of them, and
    ''' it touches just eight.
    ''' </summary>
    Public Sub New()
        flightDep = "flight"
        flightArr = "flight"
        destination = "destination"
        origin = "origin"
        equipmentDep = "equip"
        equipmentArr = "equip"
        departing = "depart"
        arriving = "arrive"
        remarks = "remarks"
        gate = "gate"
        runway = "runway"
        tail = "tail"
        altitude = "alt"
        speed = "ias"
        course = "hdg"
    End Sub
    ''' <summary>
    ''' Unlike header_labels.set_headers, this reads no language settings and uses fixed English
    ''' texts. Remarks, gate, runway, tail, altitude, speed and course never take an arrow and keep
    ''' their constructor values.
    ''' </summary>
    Public Sub set_headers(ByVal sOrderDep As StatusBoardSortType, ByVal sDirDep As StatusBoardSortDirection, ByVal sOrderArr As StatusBoardSortType, ByVal sDirArr As StatusBoardSortDirection)
        ' ord marks the departure side and ordArr the arrival side, so each board shows its own
        ' sort direction.
        Dim ord As String = " " & IIf(sDirDep = StatusBoardSortDirection.ascending, "▲"c, "▼"c)
        Dim ordArr As String = " " & IIf(sDirArr = StatusBoardSortDirection.ascending, "▲"c, "▼"c)
        ' As on the single board, none puts the arrow on the flight column. Example: departures
        ' sorted by city ascending and arrivals unsorted descending give destination "destination
        ' ▲" and flightArr "flight ▼".
        flightDep = "flight" & IIf(sOrderDep = StatusBoardSortType.airline Or sOrderDep = StatusBoardSortType.none, ord, String.Empty)
        equipmentDep = "equip" & IIf(sOrderDep = StatusBoardSortType.aircraft, ord, String.Empty)
        flightArr = "flight" & IIf(sOrderArr = StatusBoardSortType.airline Or sOrderArr = StatusBoardSortType.none, ordArr, String.Empty)
        equipmentArr = "equip" & IIf(sOrderArr = StatusBoardSortType.aircraft, ordArr, String.Empty)
        ' destination and departing follow the departure sort. origin and arriving follow the
        ' arrival sort.
        destination = "destination" & IIf(sOrderDep = StatusBoardSortType.city, ord, String.Empty)
        departing = "depart" & IIf(sOrderDep = StatusBoardSortType.time, ord, String.Empty)
        origin = "origin" & IIf(sOrderArr = StatusBoardSortType.city, ordArr, String.Empty)
        arriving = "arrive" & IIf(sOrderArr = StatusBoardSortType.time, ordArr, String.Empty)

    End Sub
End Class

End Namespace
