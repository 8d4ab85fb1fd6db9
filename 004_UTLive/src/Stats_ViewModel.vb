' Builds flight statistics from a schedule for three scopes: the whole world or one country, one
' carrier and operator pair, or one departure airport. The results are exposed as change-notifying
' properties for a view. The constructor copies the schedule's flights, loads country shapes from
' a binary file and starts on the World entry. Each refresh goes through TaskUpdateStatistics,
' which clears the lists in stats, then fills totals, airline and airport lists, optional
' time-slot graph counts with axis scaling, map airline locations and labels, all chosen by
' dataMode and graphMode. Callers set the selected country, airline or airport and the modes
' before calling it; isReady and the wrapping statsUpdated counter signal that a refresh has
' finished.
Imports System.IO
Imports System.Windows

Imports AviationMath
Imports UTLive.sort.ascending
Imports DataContainers
Imports DataContainers.fltinfo
Imports DataContainers.visualization.statistics
Imports DataContainers.UI


Partial Public Class Stats_ViewModel
    Inherits PropertyChange

    ''' <summary>
    ''' Holds the counts and lists of the last refresh; TaskUpdateStatistics clears and refills its
    ''' lists in place rather than replacing the object.
    ''' </summary>
    Private _stats As New complete_statistics
    ''' <summary>
    ''' This class's own list of the schedule's flights, filled once in the constructor; every count
    ''' and lookup below queries it.
    ''' </summary>
    Private _flights As New List(Of flight_schedule)
    ''' <summary>
    ''' Cache of known carrier and operator pairs, built on the first refresh only; get_airline and
    ''' the airline lists resolve code pairs against it.
    ''' </summary>
    Private _fleet As New List(Of stats_airline)
    ''' <summary>
    ''' Country shapes read from the polygon file, in file order; used to pick the selected country
    ''' and to place airline groups on the map.
    ''' </summary>
    Private _country_poly As New List(Of ShapeMapData)

    Private _mapMode As MapType
    Private _graphMode As GraphType
    Private _dataMode As DataType
    ''' <summary>
    ''' Axis range and step for the time graph, written by SetGraphParameters or
    ''' SetDailyGraphParameters; graphMax is always graphMin plus five steps.
    ''' </summary>
    Private _graphMax As Integer
    Private _graphMin As Integer
    Private _graphInterval As Integer

    ''' <summary>
    ''' Only one of these three selections is read on a refresh, the one that matches dataMode.
    ''' </summary>
    Private _selectedAirport As New StatisticsAirport
    Private _selectedCountry As New SelectedCountryData
    Private _selectedAirline As New stats_airline

    ''' <summary>
    ''' isReady starts False and becomes True at the end of the first completed refresh; isUpdating
    ''' is True only while TaskUpdateStatistics runs.
    ''' </summary>
    Private _isUpdating As Boolean
    Private _isReady As Boolean = False
    ''' <summary>
    ''' Counter that TriggerUpdates steps through 0 to 999, so each refresh produces a new value for
    ''' bindings to react to.
    ''' </summary>
    Private _statsUpdated As Integer
    Private _statLabels As New Labels
    Private _dailyPop As New DailyPopup
    Private _curLang As New language_settings


    ''' <summary>
    ''' The order here matters: flights must be filled before the total is counted, and the shapes
    ''' must be loaded before the World entry is looked up.
    ''' </summary>
    Public Sub New(ByRef sched As schedule_information, lang As language_settings)
        ' A clone is kept, so later changes to the caller's language object do not alter the
        ' labels built here.
        curLang = DirectCast(lang.Clone, language_settings)

        ' AddRange copies the schedule's flight references into this class's list; adding or
        ' removing flights in the schedule afterwards does not change the list here.
        flights.AddRange(sched.flight)
        ' Code "XXX" with CountType.Total takes the World branch of GetCount, which returns
        ' flights.Count; the label percentages use this value as their denominator.
        stats.TotalDatabaseFlights = GetCount(DataType.Countries, CountType.Total, "XXX", Nothing, Nothing, Nothing, Nothing)

        ' FindAndSetSelectedCountry searches country_poly; if no shape has code "XXX", it returns
        ' its own World entry, which has no bounds or zoom.
        load_country_polygon_data()
        ' Nothing is selected at the start, which is the World entry.
        selectedCountry = FindAndSetSelectedCountry("XXX")

        mapMode = MapType.World
        graphMode = GraphType.Current
        dataMode = DataType.Countries
    End Sub


#Region "Setup"
    ''' <summary>
    ''' Reads the nested binary layout: an Int16 shape count, then per shape an Int32 ID, four
    ''' length-prefixed strings, an Int16 zoom, four doubles of bounds and an Int16 part count. Each
    ''' part has an Int32 ID, an Int16 zoom, four doubles and an Int16 point count, and each point
    ''' has two doubles and an Int16 zoom. The reads must stay in exactly this order, or every later
    ''' field is misread.
    ''' </summary>
    Private Sub load_country_polygon_data()

        Dim base As String
        Dim filePath As String

        base = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive"
        filePath = base & "\Data\polygonMap.utd"

        ' The file is opened before the Try, so a missing file raises an exception out of this
        ' method and the constructor; only errors during reading are caught below.
        Dim reader As New FileStream(filePath, FileMode.Open, FileAccess.Read)
        Dim binReader As New BinaryReader(reader)


        ' If a read fails partway, the shapes finished so far stay in country_poly and the partly
        ' read shape is dropped, because a shape is added only after all of its parts are read.
        Try
            Dim shapeCount As Int16
            Dim mapPart As PartMapData
            Dim mapShape As ShapeMapData

            ' The counts are Int16, and the loops run from 1 to count, so a zero or negative count
            ' reads no items.
            shapeCount = binReader.ReadInt16
            For i As Integer = 1 To shapeCount
                mapShape = New ShapeMapData
                mapShape.ID = binReader.ReadInt32

                ' Object initializer values are evaluated in the order written, so the strings,
                ' zoom and bounds are read in file order.
                mapShape.Info = New SelectedCountryData With {
                    .Code = binReader.ReadString,
                    .Name = binReader.ReadString,
                    .Abbrev = binReader.ReadString,
                    .Continent = binReader.ReadString,
                    .Zoom = binReader.ReadInt16,
                    .Bounds = New Rect With {
                        .X = binReader.ReadDouble,
                        .Y = binReader.ReadDouble,
                        .Width = binReader.ReadDouble,
                        .Height = binReader.ReadDouble
                    }
                }

                With mapShape
                    ' A shape stored with code NOW is kept as NOR, so selection and flight
                    ' comparisons that use NOR match this shape.
                    If .Info.Code = "NOW" Then .Info.Code = "NOR"
                End With


                Dim partCount As Int16
                partCount = binReader.ReadInt16
                For j As Integer = 1 To partCount
                    mapPart = New PartMapData
                    mapPart.ID = binReader.ReadInt32
                    mapPart.Zoom = binReader.ReadInt16
                    mapPart.Bounds = New Rect With {
                        .X = binReader.ReadDouble,
                        .Y = binReader.ReadDouble,
                        .Width = binReader.ReadDouble,
                        .Height = binReader.ReadDouble
                    }

                    Dim pointCount As Int16
                    pointCount = binReader.ReadInt16
                    For k As Integer = 1 To pointCount
                        Dim pnt As New PointMapData

                        ' Arguments are evaluated left to right, so the first double read becomes
                        ' the first Location argument.
                        pnt.loc = New Location(binReader.ReadDouble, binReader.ReadDouble)
                        pnt.Zoom = binReader.ReadInt16

                        mapPart.Points.Add(pnt)

                    Next

                    mapShape.Parts.Add(mapPart)

                Next

                country_poly.Add(mapShape)

            Next

        Catch ex As Exception

        End Try

        ' Both readers are closed after the Try, so the file is released even when a read error
        ' was swallowed.
        binReader.Close()
        reader.Close()


    End Sub

#End Region


#Region "Properties"
    ''' <summary>
    ''' Every setter stores the value and raises OnPropertyChanged with the property name, which
    ''' must match the property for bindings to refresh. Changing the contents of a held list raises
    ''' nothing, which is why TaskUpdateStatistics raises "stats" itself.
    ''' </summary>
    Public Property stats As complete_statistics
        Get
            Return _stats
        End Get
        Set(value As complete_statistics)
            _stats = value
            OnPropertyChanged("stats")
        End Set
    End Property

    Public Property flights As List(Of flight_schedule)
        Get
            Return _flights
        End Get
        Set(value As List(Of flight_schedule))
            _flights = value
            OnPropertyChanged("flights")
        End Set
    End Property

    Public Property fleet As List(Of stats_airline)
        Get
            Return _fleet
        End Get
        Set(value As List(Of stats_airline))
            _fleet = value
            OnPropertyChanged("fleet")
        End Set
    End Property

    Public Property country_poly As List(Of ShapeMapData)
        Get
            Return _country_poly
        End Get
        Set(value As List(Of ShapeMapData))
            _country_poly = value
            OnPropertyChanged("country_poly")
        End Set
    End Property

    Public Property mapMode As MapType
        Get
            Return _mapMode
        End Get
        Set(value As MapType)
            _mapMode = value
            OnPropertyChanged("mapMode")
        End Set
    End Property

    Public Property graphMode As GraphType
        Get
            Return _graphMode
        End Get
        Set(value As GraphType)
            _graphMode = value
            OnPropertyChanged("graphMode")
        End Set
    End Property

    Public Property dataMode As DataType
        Get
            Return _dataMode
        End Get
        Set(value As DataType)
            _dataMode = value
            OnPropertyChanged("dataMode")
        End Set
    End Property

    Public Property graphMax As Integer
        Get
            Return _graphMax
        End Get
        Set(value As Integer)
            _graphMax = value
            OnPropertyChanged("graphMax")
        End Set
    End Property

    Public Property graphMin As Integer
        Get
            Return _graphMin
        End Get
        Set(value As Integer)
            _graphMin = value
            OnPropertyChanged("graphMin")
        End Set
    End Property

    Public Property graphInterval As Integer
        Get
            Return _graphInterval
        End Get
        Set(value As Integer)
            _graphInterval = value
            OnPropertyChanged("graphInterval")
        End Set
    End Property

    Public Property selectedAirport As StatisticsAirport
        Get
            Return _selectedAirport
        End Get
        Set(value As StatisticsAirport)
            _selectedAirport = value
            OnPropertyChanged("selectedAirport")
        End Set
    End Property

    Public Property selectedCountry As SelectedCountryData
        Get
            Return _selectedCountry
        End Get
        Set(value As SelectedCountryData)
            _selectedCountry = value
            OnPropertyChanged("selectedCountry")
        End Set
    End Property

    Public Property selectedAirline As stats_airline
        Get
            Return _selectedAirline
        End Get
        Set(value As stats_airline)
            _selectedAirline = value
            OnPropertyChanged("selectedAirline")
        End Set
    End Property

    Public Property isUpdating As Boolean
        Get
            Return _isUpdating
        End Get
        Set(value As Boolean)
            _isUpdating = value
            OnPropertyChanged("isUpdating")
        End Set
    End Property

    Public Property isReady As Boolean
        Get
            Return _isReady
        End Get
        Set(value As Boolean)
            _isReady = value
            OnPropertyChanged("isReady")
        End Set
    End Property

    Public Property statsUpdated As Integer
        Get
            Return _statsUpdated
        End Get
        Set(value As Integer)
            _statsUpdated = value
            OnPropertyChanged("statsUpdated")
        End Set
    End Property

    Public Property statLabels As Labels
        Get
            Return _statLabels
        End Get
        Set(value As Labels)
            _statLabels = value
            OnPropertyChanged("statLabels")
        End Set
    End Property

    Public Property DailyPop As DailyPopup
        Get
            Return _dailyPop
        End Get
        Set(value As DailyPopup)
            _dailyPop = value
            OnPropertyChanged("DailyPop")
        End Set
    End Property

    Public Property curLang As language_settings
        Get
            Return _curLang
        End Get
        Set(value As language_settings)
            _curLang = value
            OnPropertyChanged("curLang")
        End Set
    End Property
#End Region


#Region "Data Collection & Setup"
    ''' <summary>
    ''' Runs a full refresh for the current dataMode, graphMode and mapMode. The selection that
    ''' dataMode uses must already be set, because every count reads it.
    ''' </summary>
    Public Sub TaskUpdateStatistics(ByRef info As default_information)
        isUpdating = True
        ' The fleet is built only while it is empty, so later refreshes reuse it.
        If fleet.Count = 0 Then fleet = Create_Fleet(info)

        ' These lists must be emptied first: Create_StatsAirportList and get_flight_counts append
        ' to them, so without this the slots and airports of earlier refreshes would pile up.
        stats.AirportList.Clear()
        stats.AirlineList.Clear()
        stats.ListDomestic.Clear()
        stats.ListInternational.Clear()

        ' Countries mode counts flights departing the selected country, or all flights when the
        ' World entry ("XXX") is selected. Airlines mode counts one carrier and operator pair, and
        ' Airports mode counts departures from one airport.
        Select Case dataMode
            Case DataType.Countries
                With stats
                    .Domestic = GetCount(DataType.Countries, CountType.Domestic, selectedCountry.Code, Nothing, Nothing, Nothing, Nothing)
                    .International = GetCount(DataType.Countries, CountType.International, selectedCountry.Code, Nothing,
                                  Nothing, Nothing, Nothing)
                    .Airlines = GetCount(DataType.Countries, CountType.Airlines, selectedCountry.Code, Nothing,
                                  Nothing, Nothing, Nothing)
                    .Airframes = GetCount(DataType.Countries, CountType.Airframes, selectedCountry.Code, Nothing,
                                 Nothing, Nothing, Nothing)
                    .Airports = GetCount(DataType.Countries, CountType.Airports, selectedCountry.Code, Nothing,
                                 Nothing, Nothing, Nothing)

                    ' For World there are no international destinations and the airline list is
                    ' the whole fleet; AirportList stays empty because it was just cleared.
                    If selectedCountry.Code = "XXX" Then
                        .DestinationISO = New List(Of String)
                        .AirlineList = Create_statsAirlineList()
                    Else
                        .DestinationISO = Get_isoInternationalDestinations(selectedCountry.Code)
                        .AirlineList = Create_statsAirlineList(selectedCountry.Code)
                        Create_StatsAirportList(selectedCountry.Code, info)
                    End If
                    .RoutesList = New List(Of route)

                End With
            ' The airline's iso is passed to the Domestic and International counts, but the
            ' Airlines branch of GetCount filters only on the carrier and operator codes.
            Case DataType.Airlines
                With stats
                    .Domestic = GetCount(DataType.Airlines, CountType.Domestic, selectedAirline.cCode, selectedAirline.oCode, selectedAirline.iso, Nothing, Nothing)
                    .International = GetCount(DataType.Airlines, CountType.International, selectedAirline.cCode, selectedAirline.oCode, selectedAirline.iso, Nothing, Nothing)
                    ' A single pair is selected, so the airline count is fixed at 1; in the same
                    ' way the Airports case fixes the airport count at 1.
                    .Airlines = 1
                    .Airframes = GetCount(DataType.Airlines, CountType.Airframes, selectedAirline.cCode, selectedAirline.oCode, Nothing, Nothing, Nothing)
                    .Airports = GetCount(DataType.Airlines, CountType.Airports, selectedAirline.cCode, selectedAirline.oCode, Nothing, Nothing, Nothing)
                    .DestinationISO = Get_isoInternationalDestinations(selectedAirline.iso, selectedAirline.cCode, selectedAirline.oCode)
                    .RoutesList = get_airlineRoutes(selectedAirline.cCode, selectedAirline.oCode, info)
                    .AirlineList = Create_statsAirlineList(selectedAirline.iso, selectedAirline.cCode, selectedAirline.oCode)
                End With

                ' Appends the distinct departure airports of this pair that exist in
                ' info.airports.
                Create_StatsAirportList(selectedAirline.cCode, selectedAirline.oCode, info)

            Case DataType.Airports

                With stats
                    .Domestic = GetCount(DataType.Airports, CountType.Domestic, selectedAirport.icao, selectedAirport.iso, Nothing, Nothing, Nothing)
                    .International = GetCount(DataType.Airports, CountType.International, selectedAirport.icao, selectedAirport.iso, Nothing, Nothing, Nothing)
                    .Airlines = GetCount(DataType.Airports, CountType.Airlines, selectedAirport.icao, selectedAirport.iso, Nothing, Nothing, Nothing)
                    .Airframes = GetCount(DataType.Airports, CountType.Airframes, selectedAirport.icao, selectedAirport.iso, Nothing, Nothing, Nothing)
                    .Airports = 1
                    .DestinationISO = Get_isoInternationalDestinations(selectedAirport.iso, selectedAirport.icao)
                    .AirlineList = Create_statsAirlineList(selectedAirport.iso, selectedAirport.icao)
                    .AirportList = New List(Of airport_information)
                    .RoutesList = New List(Of route)
                End With

        End Select

        Dim intMax As Integer
        Dim intMin As Integer
        Dim flightIsLocal As Boolean

        intMax = IIf(graphMode = GraphType.Daily, 8640, 10020)
        intMin = IIf(graphMode = GraphType.Daily, 1440, 60)

        ' GraphType.Current fills no slot lists, so the slot lists stay empty and the graph range
        ' keeps its previous values.
        If graphMode <> GraphType.Current Then

            ' Daily passes False, which gives seven wide slots; every other non-Current mode
            ' passes True, which gives 168 narrow slots. Domestic and international are filled
            ' into separate lists.
            flightIsLocal = IIf(graphMode = GraphType.Daily, False, True)

            Select Case dataMode
                Case DataType.Countries
                    get_flight_counts(DataType.Countries, CountType.Daily_Domestic, flightIsLocal, selectedCountry.Code, Nothing, Nothing)
                    get_flight_counts(DataType.Countries, CountType.Daily_Interntl, flightIsLocal, selectedCountry.Code, Nothing, Nothing)

                Case DataType.Airlines
                    get_flight_counts(DataType.Airlines, CountType.Daily_Domestic, flightIsLocal, selectedAirline.iso, selectedAirline.cCode, selectedAirline.oCode)
                    get_flight_counts(DataType.Airlines, CountType.Daily_Interntl, flightIsLocal, selectedAirline.iso, selectedAirline.cCode, selectedAirline.oCode)

                Case DataType.Airports
                    get_flight_counts(DataType.Airports, CountType.Daily_Domestic, flightIsLocal, selectedAirport.iso, selectedAirport.icao, Nothing)
                    get_flight_counts(DataType.Airports, CountType.Daily_Interntl, flightIsLocal, selectedAirport.iso, selectedAirport.icao, Nothing)

            End Select

            ' SetDailyGraphParameters reads slots 0 to 6 of both lists, which only the Daily fill
            ' provides.
            If graphMode = GraphType.Daily Then
                SetDailyGraphParameters()
            Else
                SetGraphParameters()
            End If

        End If

        ' Runs after the selection-based work, because Country map mode reads selectedCountry.
        Create_StatsAirlineLocations()
        SetStatisticsLabels()

        ' Needed because the stats object itself was not replaced, only its contents changed.
        OnPropertyChanged("stats")
        isUpdating = False
        isReady = True
        TriggerUpdates()
    End Sub

    'for generic airlines made up of all airlines
    Private Function Create_statsAirlineList() As List(Of airline_selection_item)
        ' get_airlineList already orders the fleet by cName, then oName, before Create_AirlineList
        ' sorts it again.
        Return Create_AirlineList(get_airlineList())
    End Function

    'for iso based airlines
    Private Function Create_statsAirlineList(iso As String) As List(Of airline_selection_item)
        Return Create_AirlineList(get_airlineList(iso))
    End Function

    'for icao based airlines
    Private Function Create_statsAirlineList(iso As String, icao As String) As List(Of airline_selection_item)
        Return Create_AirlineList(get_airlineList(iso, icao))
    End Function

    'for single airlines
    Private Function Create_statsAirlineList(iso As String, carrier As String, operating As String) As List(Of airline_selection_item)
        ' Wraps the single matching fleet entry in a list so that the shared formatter can be
        ' used; a one-item list always becomes a single "operator" row.
        Dim airlines As New List(Of stats_airline)

        airlines.Add(get_airline(carrier, operating))

        Return Create_AirlineList(airlines)
    End Function

    'this is mostly a helper function to the above 4 ... this is where the real work goes on .... but you have to pass a list through

    Private Function Create_AirlineList(ByRef airlines As List(Of stats_airline)) As List(Of airline_selection_item)
        ' Turns a list of airlines into display rows. A run of adjacent items with the same cName
        ' gets one "header" row followed by an "operator" row for each item. A lone item whose
        ' carrier and operator codes differ also gets a header and an operator row; otherwise it
        ' gets a single "carrier" row. For example, X/X1, X/Y1 and Z/Z give header X, operator,
        ' operator, carrier.
        Dim result As New List(Of airline_selection_item)

        ' The grouping below depends on items with the same cName being next to each other after
        ' this sort.
        If airlines.Count > 0 Then
            SortRoutines.AirlineSelectionName(0, airlines.Count - 1, airlines)
        End If

        ' An empty input returns an empty list, and a single item skips the grouping entirely.
        If airlines.Count = 0 Then Return New List(Of airline_selection_item)
        If airlines.Count = 1 Then
            result.Add(AddAirlineItem(airlines(0), "operator"))
            Return result
        End If

        Dim header As Boolean = False

        ' header is True when the current item has the same cName as the item before it; it
        ' decides that the item closing a run is an operator line. The last item has no
        ' successor, so it always closes its run.
        For i As Integer = 0 To airlines.Count - 1
            ' Only the next item is compared, so two items with the same cName that are not
            ' adjacent after the sort form separate groups.
            If i < airlines.Count - 1 AndAlso airlines(i).cName = airlines(i + 1).cName Then
                If header Then
                    header = True
                    result.Add(AddAirlineItem(airlines(i), "operator"))
                Else
                    header = True
                    Dim h As New airline_selection_item

                    h.callsign = airlines(i).callsign
                    h.cCode = airlines(i).cCode
                    h.oCode = airlines(i).oCode
                    h.iso = airlines(i).iso
                    h.cName = airlines(i).cName & " " & curLang.stats_operatedby & " "
                    h.DisplayType = "header"

                    result.Add(h)
                    result.Add(AddAirlineItem(airlines(i), "operator"))
                End If

            Else
                ' The current item ends a run that already has a header, so it is added as an
                ' operator and header resets for the next group.
                If header Then
                    header = False
                    result.Add(AddAirlineItem(airlines(i), "operator"))
                Else
                    header = False
                    ' A standalone pair in which one airline is flown by another still shows the
                    ' "operated by" header; only same-code pairs show as plain carriers.
                    If airlines(i).cCode <> airlines(i).oCode Then
                        Dim h As New airline_selection_item

                        h.callsign = airlines(i).callsign
                        h.cCode = airlines(i).cCode
                        h.oCode = airlines(i).oCode
                        h.iso = airlines(i).iso
                        h.cName = airlines(i).cName & " " & curLang.stats_operatedby & " "
                        h.DisplayType = "header"

                        result.Add(h)
                        result.Add(AddAirlineItem(airlines(i), "operator"))
                    Else
                        result.Add(AddAirlineItem(airlines(i), "carrier"))
                    End If
                End If
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Copies the display fields of a fleet entry into a new selection row, tagged with the given
    ''' display type ("operator" or "carrier").
    ''' </summary>
    Private Function AddAirlineItem(a As stats_airline, dType As String) As airline_selection_item
        Dim o As New airline_selection_item

        o.callsign = a.callsign
        o.cName = a.cName
        o.oName = a.oName
        o.cCode = a.cCode
        o.oCode = a.oCode
        o.iso = a.iso
        o.DisplayType = dType

        Return o
    End Function

    ''' <summary>
    ''' Rebuilds stats.AirlineLocations: one entry per shape in World mode, or only the selected
    ''' country's shape in Country modes. Each entry holds the shape's bounds, a centre point and
    ''' the airlines departing that country.
    ''' </summary>
    Private Sub Create_StatsAirlineLocations()
        stats.AirlineLocations.Clear()

        Select Case mapMode
            Case MapType.World

                For Each shp As ShapeMapData In country_poly
                    Dim mapBounds As Rect
                    Dim mapCenter As Point

                    Dim mapX As Double
                    Dim mapY As Double
                    Dim newLocation As airline_location_information


                    ' The bounds are shifted: the left edge by 180 and the top edge mirrored
                    ' around 90. For example, Left 200, Top 40, Width 20 and Height 10 give X 20
                    ' and Y 50, so the centre is (30, 45).
                    mapBounds = shp.Info.Bounds
                    mapX = -(180 - mapBounds.Left)
                    mapY = (90 - mapBounds.Top)

                    mapCenter = New Point(mapX + (mapBounds.Width / 2), mapY - (mapBounds.Height / 2))

                    newLocation = New airline_location_information With {
                        .CPoint = mapCenter,
                        .OwnBounds = shp.Info.Bounds,
                        .Airline = get_airlineList(shp.Info.Code)
                    }

                    ' get_airlineList(iso) always returns a list, even an empty one, so every
                    ' shape gets an entry here.
                    If newLocation.Airline IsNot Nothing Then
                        stats.AirlineLocations.Add(newLocation)
                    End If
                Next


            ' Only the shape whose code matches selectedCountry.Code is used; with the World entry
            ' selected, none matches unless a shape has code "XXX".
            Case MapType.Country_Region_State, MapType.Country
                For Each shp As ShapeMapData In country_poly
                    If shp.Info.Code = selectedCountry.Code Then
                        Dim mapBounds As Rect
                        Dim mapCenter As Point

                        Dim mapX As Double
                        Dim mapY As Double
                        Dim newLocation As airline_location_information


                        mapBounds = shp.Info.Bounds
                        mapX = -(180 - mapBounds.Left)
                        mapY = (90 - mapBounds.Top)

                        mapCenter = New Point(mapX + (mapBounds.Width / 2), mapY - (mapBounds.Height / 2))

                        newLocation = New airline_location_information With {
                            .CPoint = mapCenter,
                            .OwnBounds = shp.Info.Bounds,
                            .Airline = get_airlineList(shp.Info.Code)
                        }

                        If newLocation.Airline IsNot Nothing Then
                            stats.AirlineLocations.Add(newLocation)
                        End If
                    End If
                Next

        End Select
    End Sub


    Public Sub TaskGetInformationAirport(icao As String, ByRef info As default_information)
    End Sub

    ''' <summary>
    ''' Adds to stats.AirportList each distinct airport that departs from the country and exists in
    ''' info.airports; codes that are not found are skipped.
    ''' </summary>
    Private Sub Create_StatsAirportList(iso As String, ByRef info As default_information)
        Dim st = get_isoAirportStrings(iso)

        If st IsNot Nothing Then
            For Each s In st
                Dim a = get_statisticsAirportBase(s, info)

                If a IsNot Nothing Then
                    stats.AirportList.Add(a)
                End If
            Next
        Else
            stats.AirportList = New List(Of airport_information)
        End If
    End Sub

    Private Sub Create_StatsAirportList(car As String, oper As String, ByRef info As default_information)
        Dim st = get_airlineAirportStrings(car, oper)

        If st IsNot Nothing Then
            For Each s In st
                Dim a = get_statisticsAirportBase(s, info)

                If a IsNot Nothing Then
                    stats.AirportList.Add(a)
                End If
            Next
        Else
            stats.AirportList = New List(Of airport_information)
        End If
    End Sub

    ''' <summary>
    ''' Returns a copy of the matching shape's info, so edits to the result do not touch
    ''' country_poly. It does not set selectedCountry; the caller assigns the result.
    ''' </summary>
    Public Function FindAndSetSelectedCountry(iso As String) As SelectedCountryData

        For Each cnt As ShapeMapData In country_poly
            If cnt.Info.Code = iso Then
                Return New SelectedCountryData With {.Code = cnt.Info.Code,
                                                     .Abbrev = cnt.Info.Abbrev,
                                                     .Bounds = cnt.Info.Bounds,
                                                     .Continent = cnt.Info.Continent,
                                                     .Name = cnt.Info.Name,
                                                     .Zoom = cnt.Info.Zoom}
            End If
        Next

        ' An unknown code falls back to the World entry, whose bounds and zoom keep their default
        ' values.
        Return New SelectedCountryData With {.Code = "XXX",
                                             .Name = "World",
                                             .Abbrev = "World",
                                             .Continent = "All Countries"}

    End Function


#End Region

#Region "Daily & Graph Setup"
    ''' <summary>
    ''' Scales the hourly graph from both slot lists. The range is split into four, and the step is
    ''' that quarter rounded at its power of ten. For example, a minimum of 3 and a maximum of 43
    ''' give a range of 40, a quarter of 10, a power of 10 and a multiplier of 1.0, so the step is
    ''' 10, graphMin is 0 and graphMax is 50.
    ''' </summary>
    Public Sub SetGraphParameters()

        'graph stuff
        Dim max As Integer = 0

        Dim min As Integer = 999999
        Dim range As Integer
        Dim order As Double


        ' The minimum starts at 999999 and the maximum at 0, so with both lists empty the range is
        ' negative, the log is NaN and the step falls back to 2.
        For Each r In stats.ListDomestic
            min = Math.Min(min, r)
            max = Math.Max(max, r)

        Next

        For Each int As Integer In stats.ListInternational
            min = Math.Min(min, int)
            max = Math.Max(max, int)
        Next

        If NumberValid(max) AndAlso NumberValid(min) Then

            ' A range of 0 makes Log10 return negative infinity; its floor is not finite, so the
            ' step falls back to 2.
            range = max - min
            order = Math.Log10(range / 4)

            Dim thisPow As Double

            thisPow = Math.Floor(order)

            Dim power As Double = Math.Pow(10, thisPow)
            Dim multiplier As Double

            If NumberValid(thisPow) AndAlso NumberValid(thisPow) Then

                multiplier = (range / 4) / power

                If power > 0 Then
                    multiplier = Math.Round(multiplier, 1)
                Else
                    multiplier = Math.Round(multiplier, MidpointRounding.AwayFromZero)
                End If

                ' Rounding the multiplier to one decimal keeps steps such as 2.5 × 10 = 25; any
                ' result below 1 is raised to 1 so the divisions below never divide by zero.
                graphInterval = CInt(multiplier * power)

                If graphInterval < 1 Then graphInterval = 1
            Else
                graphInterval = 2
            End If


            ' graphMin snaps down to a multiple of the step, e.g. a minimum of 37 with step 10
            ' gives 30.
            Dim temp As Double = (Math.Floor(min / graphInterval)) * graphInterval
            If Not NumberValid(temp) Then temp = 0

            graphMin = CInt(temp)
            graphMax = graphMin + (graphInterval * 5)


        End If
    End Sub

    ''' <summary>
    ''' Scales the daily graph from the seven daily totals (domestic plus international). The
    ''' minimum is fixed at 0, and the range is split into five. For example, a maximum of 230 gives
    ''' 46, a power of 10 and a multiplier of 4.6, so the step is 46 and the axis runs 0 to 230.
    ''' </summary>
    Public Sub SetDailyGraphParameters()
        Dim max As Integer = 0
        Dim min As Integer = 0
        Dim range As Integer
        Dim order As Double

        ' Requires both lists to hold at least seven entries, as the Daily fill of
        ' get_flight_counts provides.
        For i As Integer = 0 To 6
            Dim t As Integer = stats.ListDomestic(i) + stats.ListInternational(i)

            max = Math.Max(max, t)
        Next

        ' A maximum of 0 makes the log negative infinity, so the step falls back to 2 and the axis
        ' runs 0 to 10.
        If NumberValid(max) AndAlso NumberValid(min) Then

            range = max - min
            order = Math.Log10(range / 5)

            Dim thisPow As Double = Math.Floor(order)
            Dim power As Double = Math.Pow(10, thisPow)
            Dim multiplier As Double

            If NumberValid(thisPow) AndAlso NumberValid(thisPow) Then
                multiplier = (range / 5) / power

                ' For steps under 10 the multiplier is rounded up to a whole number, e.g. a
                ' maximum of 12 gives 2.4, which becomes 3, so the axis runs 0 to 15.
                If power > 1 Then
                    multiplier = Math.Round(multiplier, 1)
                Else
                    multiplier = Math.Ceiling(multiplier)
                End If

                graphInterval = CInt(multiplier * power)
            Else
                graphInterval = 2
            End If

            If graphInterval < 1 Then graphInterval = 1

            ' min is always 0 here, so graphMin ends up 0.
            Dim temp As Double = (Math.Floor(CDbl(min) / graphInterval)) * graphInterval
            graphMin = CInt(temp)

            graphMax = graphMin + (graphInterval * 5)
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Steps 998 to 999, and 999 back to 0, so the value changes on every call.
    ''' </summary>
    Public Sub TriggerUpdates()
        If statsUpdated < 999 Then
            statsUpdated += 1
        Else
            statsUpdated = 0
        End If
    End Sub

#Region "Collecting Data"
    ''' <summary>
    ''' The parameter is untyped and converted with CDbl; it returns True only for finite numbers,
    ''' so any Integer passes.
    ''' </summary>
    Private Function NumberValid(val) As Boolean
        If Not Double.IsNaN(CDbl(val)) AndAlso Not Double.IsInfinity(CDbl(val)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Fills the text labels for the current dataMode from stats and curLang; if statLabels is
    ''' Nothing it does nothing.
    ''' </summary>
    Public Sub SetStatisticsLabels()
        If statLabels Is Nothing Then Exit Sub

        Select Case dataMode
            Case DataType.Airports
                With statLabels
                    .AirportCode = selectedAirport.icao
                    .AirportName = " " & selectedAirport.name
                    ' Shows the city with the state when a state is set, otherwise the city with
                    ' the country.
                    If selectedAirport.state <> String.Empty Then
                        .AirportLocation = selectedAirport.city & ", " & selectedAirport.state
                    Else
                        .AirportLocation = selectedAirport.city & ", " & selectedAirport.country
                    End If

                    .DomesticValue = stats.Domestic.ToString("N0")
                    .DomesticHeader = curLang.stats_domestic
                    .DomesticLabel = curLang.stats_number_of_domestic

                    .InternationalValue = stats.International.ToString("N0")
                    .InternationalHeader = curLang.stats_international
                    .InternationalLabel = curLang.stats_number_of_international

                    .AirlineValue = stats.Airlines.ToString("N0")
                    .AirlineHeader = curLang.sim_board_airline & "s"
                    .AirlineLabel = curLang.stats_number_of_airline

                    .AirframeValue = stats.Airframes.ToString("N0")
                    .AirframeHeader = curLang.sim_board_aircraft
                    .AirframeLabel = curLang.stats_number_of_aircraft

                End With


            Case DataType.Countries
                With statLabels
                    Dim pct As Double

                    ' The share of all flights in the schedule, e.g. 1800 of 60000 gives 3, shown
                    ' as "3%"; 400 of 60000 gives about 0.67, shown as "less than 1%".
                    pct = CDbl(stats.Domestic + stats.International) / CDbl(stats.TotalDatabaseFlights) * 100
                    Dim t As String = IIf(pct < 1, "less than 1%", pct.ToString("0") & "%")

                    .TitleLabel = selectedCountry.Name

                    .PctValue = t
                    .PctLabel = " " & curLang.stats_worldwide_flights


                    .DomesticValue = stats.Domestic.ToString("N0")
                    .DomesticHeader = curLang.stats_domestic
                    .DomesticLabel = curLang.stats_number_of_domestic

                    .InternationalValue = stats.International.ToString("N0")
                    .InternationalHeader = curLang.stats_international
                    .InternationalLabel = curLang.stats_number_of_international

                    .AirportValue = stats.Airports.ToString("N0")
                    .AirportHeader = curLang.dash_simsetting_airport & "s"
                    .AirportLabel = curLang.stats_number_of_airport

                    .AirlineValue = stats.Airlines.ToString("N0")
                    .AirlineHeader = curLang.sim_board_airline & "s"
                    .AirlineLabel = curLang.stats_number_of_airline

                    .AirframeValue = stats.Airframes.ToString("N0")
                    .AirframeHeader = curLang.sim_board_aircraft
                    .AirframeLabel = curLang.stats_number_of_aircraft

                End With

            Case DataType.Airlines
                With statLabels
                    Dim pct As Double

                    pct = CDbl(stats.Domestic + stats.International) / CDbl(stats.TotalDatabaseFlights) * 100
                    Dim t As String = IIf(pct < 1, "less than 1%", pct.ToString("0") & "%")


                    ' In Airlines mode the airline slot shows the operator code and name, and its
                    ' label carries the worldwide share.
                    .AirlineValue = selectedAirline.oCode
                    .AirlineHeader = selectedAirline.oName
                    .AirlineLabel = t & " " & curLang.stats_worldwide_flights

                    .DomesticValue = stats.Domestic.ToString("N0")
                    .DomesticHeader = curLang.stats_domestic
                    .DomesticLabel = curLang.stats_number_of_domestic

                    .InternationalValue = stats.International.ToString("N0")
                    .InternationalHeader = curLang.stats_international
                    .InternationalLabel = curLang.stats_number_of_international

                    .AirportValue = stats.Airports.ToString("N0")
                    .AirportHeader = curLang.dash_simsetting_airport & "s"
                    .AirportLabel = curLang.stats_number_of_airport

                    .AirframeValue = stats.Airframes.ToString("N0")
                    .AirframeHeader = curLang.sim_board_aircraft
                    .AirframeLabel = curLang.stats_number_of_aircraft

                End With

        End Select
    End Sub
#End Region

#Region "Get Counts"
    ''' <summary>
    ''' Answers one count for a scope and a request, using late-bound comparisons on the Object
    ''' parameters. The meaning of param1 to param5 depends on the scope; see each branch.
    ''' Combinations with no branch, such as Total outside World or Airlines for the Airlines scope,
    ''' return 0.
    ''' </summary>
    Public Function GetCount(dType As DataType, cRequest As CountType, param1 As Object, param2 As Object, param3 As Object, param4 As Object, param5 As Object) As Integer
        Select Case dType
            Case DataType.Countries
                ' param1 is the country code; "XXX" selects the World branches, which count every
                ' flight.
                If param1 <> "XXX" Then

                    Select Case cRequest
                        Case CountType.Domestic
                            ' Domestic means the flight departs and arrives in the same country;
                            ' International means it departs from the country and arrives
                            ' elsewhere.
                            Return (From fs In flights Where fs.dep_iso = param1 And fs.arr_iso = param1 Select fs).Count

                        Case CountType.International
                            Return (From fs In flights Where fs.dep_iso = param1 And fs.arr_iso <> param1 Select fs).Count

                        Case CountType.Airlines
                            ' Airlines are counted as distinct carrier and operator pairs, so one
                            ' carrier flown by two operators counts twice.
                            Return (From fs In flights Where fs.dep_iso = param1 Select cCode = fs.cCode, oCode = fs.oCode).Distinct.Count

                        Case CountType.Airframes
                            Return (From fs In flights Where fs.dep_iso = param1 Select fs.eCode).Distinct.Count

                        Case CountType.Airports
                            Return (From fs In flights Where fs.dep_iso = param1 Select fs.dep).Distinct.Count

                        Case CountType.Daily_Domestic
                            ' Time windows are half-open: param2 is included and param3 is
                            ' excluded, so adjacent windows never count a flight twice.
                            Return (From fs In flights Where fs.dep_iso = param1 And fs.arr_iso = param1 And (fs.dLocal >= param2 And fs.dLocal < param3) Select fs).Count

                        Case CountType.Daily_Interntl
                            Return (From fs In flights Where fs.dep_iso = param1 And fs.arr_iso <> param1 And (fs.dLocal >= param2 And fs.dLocal < param3) Select fs).Count
                    End Select

                Else

                    Select Case cRequest
                        Case CountType.Total
                            Return flights.Count

                        Case CountType.Domestic
                            Return (From fs In flights Where fs.dep_iso = fs.arr_iso Select fs).Count

                        Case CountType.International
                            Return (From fs In flights Where fs.dep_iso <> fs.arr_iso Select fs).Count

                        Case CountType.Airlines
                            Return (From fs In flights Select cCode = fs.cCode, oCode = fs.oCode).Distinct.Count

                        Case CountType.Airframes
                            Return (From fs In flights Select fs.eCode).Distinct.Count

                        Case CountType.Airports
                            Return (From fs In flights Select fs.dep).Distinct.Count

                        Case CountType.Daily_Domestic
                            Return (From fs In flights Where fs.dep_iso = fs.arr_iso And (fs.dLocal >= param2 And fs.dLocal < param3) Select fs).Count

                        Case CountType.Daily_Interntl
                            Return (From fs In flights Where fs.dep_iso <> fs.arr_iso And (fs.dLocal >= param2 And fs.dLocal < param3) Select fs).Count

                    End Select
                End If

            ' param1 is the airport code and param2 its country for the totals; the Daily branches
            ' instead take the country as param1, the window as param2 and param3, and the airport
            ' as param4.
            Case DataType.Airports
                Select Case cRequest
                    Case CountType.Domestic
                        Return (From fs In flights Where fs.dep = param1 And (fs.dep_iso = param2 And fs.arr_iso = param2) Select fs).Count

                    Case CountType.International
                        Return (From fs In flights Where fs.dep = param1 And (fs.dep_iso = param2 And fs.arr_iso <> param2) Select fs).Count

                    Case CountType.Airlines
                        Return (From fs In flights Where fs.dep = param1 Select cCode = fs.cCode, oCode = fs.oCode).Distinct.Count

                    Case CountType.Airframes
                        Return (From fs In flights Where fs.dep = param1 Select fs.eCode).Distinct.Count

                    Case CountType.Daily_Domestic
                        ' Only departures from the airport count; arrivals at it are not included.
                        Return (From fs In flights Where fs.dep_iso = param1 And fs.arr_iso = param1 And (fs.dLocal >= param2 And fs.dLocal < param3) And fs.dep = param4 Select fs).Count

                    Case CountType.Daily_Interntl
                        Return (From fs In flights Where fs.dep_iso = param1 And fs.arr_iso <> param1 And (fs.dLocal >= param2 And fs.dLocal < param3) And fs.dep = param4 Select fs).Count

                End Select

            ' param1 and param2 are the carrier and operator codes; the Daily branches take the
            ' country as param1, the window as param2 and param3, and the codes as param4 and
            ' param5.
            Case DataType.Airlines
                Select Case cRequest

                    Case CountType.Domestic
                        Return (From fs In flights Where fs.cCode = param1 And fs.oCode = param2 And fs.dep_iso = fs.arr_iso Select fs).Count

                    Case CountType.International
                        Return (From fs In flights Where fs.cCode = param1 And fs.oCode = param2 And fs.dep_iso <> fs.arr_iso Select fs).Count

                    Case CountType.Airports
                        Return (From fs In flights Where fs.cCode = param1 And fs.oCode = param2 Select fs.dep).Distinct.Count

                    Case CountType.Airframes
                        Return (From fs In flights Where fs.cCode = param1 And fs.oCode = param2 Select fs.eCode).Distinct.Count

                    Case CountType.Daily_Domestic
                        Return (From fs In flights Where fs.dep_iso = param1 And fs.arr_iso = param1 And (fs.dLocal >= param2 And fs.dLocal < param3) And (fs.cCode = param4 And fs.oCode = param5) Select fs).Count

                    Case CountType.Daily_Interntl
                        Return (From fs In flights Where fs.dep_iso = param1 And fs.arr_iso <> param1 And (fs.dLocal >= param2 And fs.dLocal < param3) And (fs.cCode = param4 And fs.oCode = param5) Select fs).Count

                End Select

        End Select

        Return 0
    End Function
#End Region

#Region "ISO-Based Airport and Airline Strings"
    ''' <summary>
    ''' Distinct arrival countries of flights leaving the country for abroad; the overloads below
    ''' also restrict the flights by departure airport or by carrier and operator pair.
    ''' </summary>
    Private Function Get_isoInternationalDestinations(isoCode As String) As List(Of String)
        Dim results As New List(Of String)

        results = (From fs In flights Where fs.dep_iso = isoCode And fs.arr_iso <> isoCode Select fs.arr_iso).Distinct.ToList

        Return results
    End Function

    Private Function Get_isoInternationalDestinations(isoCode As String, aptCode As String) As List(Of String)
        Dim results As New List(Of String)

        results = (From fs In flights Where fs.dep_iso = isoCode And fs.arr_iso <> isoCode And fs.dep = aptCode Select fs.arr_iso).Distinct.ToList

        Return results
    End Function

    Private Function Get_isoInternationalDestinations(isoCode As String, carrierCode As String, operatorCode As String) As List(Of String)
        Dim results As New List(Of String)

        results = (From fs In flights Where fs.dep_iso = isoCode And fs.arr_iso <> isoCode And fs.cCode = carrierCode And fs.oCode = operatorCode Select fs.arr_iso).Distinct.ToList

        Return results
    End Function

#End Region

#Region "Airport String Functions"

    'needed for airport lookups ... should be used for iso lookups
    Public Function get_statisticsAirport(icao As String, getDestinations As Boolean, ByRef info As default_information) As StatisticsAirport

        ' Builds a StatisticsAirport for a code. When getDestinations is True it also adds one
        ' entry per distinct arrival airport of flights departing it. Those entries are built with
        ' getDestinations False, so the recursion stops after one level.
        Dim apt As airport_information

        apt = (From a In info.airports
                   Where a.icao = icao Select a).FirstOrDefault

        Dim thisAPT As New StatisticsAirport(apt)

        If getDestinations Then
            Dim dest As List(Of String)

            dest = (From fs In flights Where fs.dep = icao Select fs.arr).Distinct.ToList

            If dest IsNot Nothing Then
                For Each d In dest
                    thisAPT.Dest.Add(get_statisticsAirport(d, False, info))
                Next
            End If
        End If

        Return thisAPT
    End Function


    ''' <summary>
    ''' Returns the first airport in info.airports with the code, or Nothing when none matches.
    ''' </summary>
    Private Function get_statisticsAirportBase(icao As String, ByRef info As default_information) As airport_information
        Return (From ai In info.airports Where ai.icao = icao Select ai).FirstOrDefault
    End Function

    ''' <summary>
    ''' Distinct departure airports of flights leaving the country; the next function does the same
    ''' for one carrier and operator pair.
    ''' </summary>
    Private Function get_isoAirportStrings(isoCode As String) As List(Of String)
        Dim results As New List(Of String)

        results = (From fs In flights Where fs.dep_iso = isoCode Select fs.dep).Distinct.ToList

        Return results
    End Function

    Private Function get_airlineAirportStrings(cCode As String, oCode As String) As List(Of String)
        Dim results As New List(Of String)

        results = (From fs In flights Where fs.cCode = cCode And fs.oCode = oCode Select fs.dep).Distinct.ToList

        Return results
    End Function

#End Region

#Region "Airline Functions"
    'especially for the generic "all airlines = world"
    Private Function get_airlineList() As List(Of stats_airline)
        ' Every fleet entry, ordered by carrier name and then operator name.
        Return (From sa In fleet Select sa Order By sa.cName, sa.oName).ToList
    End Function

    ''' <summary>
    ''' Resolves each distinct carrier and operator pair departing the country against the fleet;
    ''' pairs that are not in the fleet are dropped. An empty list is returned when nothing matches.
    ''' </summary>
    Private Function get_airlineList(iso As String) As List(Of stats_airline)
        Dim results As New List(Of stats_airline)
        Dim codePairs = (From fs In flights Where fs.dep_iso = iso Select fs.cCode, fs.oCode).Distinct.ToList

        Dim r As stats_airline

        If codePairs IsNot Nothing Then
            For Each c In codePairs
                r = get_airline(c.cCode, c.oCode)
                If r IsNot Nothing Then
                    results.Add(r)
                End If
            Next

        End If


        Return results
    End Function

    Private Function get_airlineList(iso As String, icao As String) As List(Of stats_airline)
        Dim results As New List(Of stats_airline)
        ' Only the airport code filters the flights here; iso is not used in the query.
        Dim codePairs = (From fs In flights Where fs.dep = icao Select fs.cCode, fs.oCode).Distinct.ToList

        Dim r As stats_airline

        If codePairs IsNot Nothing Then
            For Each c In codePairs
                r = get_airline(c.cCode, c.oCode)
                If r IsNot Nothing Then
                    results.Add(r)
                End If
            Next

        End If

        Return results
    End Function


    ''' <summary>
    ''' The first fleet entry matching both codes, or Nothing.
    ''' </summary>
    Private Function get_airline(cCode As String, oCode As String) As stats_airline
        Return (From sa In fleet Where sa.cCode = cCode And sa.oCode = oCode Select sa).FirstOrDefault
    End Function

    ''' <summary>
    ''' Builds routes from the pair's distinct departure and arrival airport pairs. A to B and B to
    ''' A are separate routes. A pair is skipped when either airport is missing from info.airports.
    ''' </summary>
    Private Function get_airlineRoutes(cCode As String, oCode As String, ByRef info As default_information) As List(Of route)
        Dim result As New List(Of route)

        Dim g = (From fs In flights Where fs.cCode = cCode And fs.oCode = oCode Select fs.dep, fs.arr).Distinct.ToList

        Dim o As airport_information
        Dim d As airport_information

        If g IsNot Nothing Then
            For Each i In g
                o = (From ai In info.airports Where ai.icao = i.dep Select ai).FirstOrDefault
                d = (From ai In info.airports Where ai.icao = i.arr Select ai).FirstOrDefault
                If (o IsNot Nothing AndAlso d IsNot Nothing) Then
                    result.Add(New route(o, d))
                End If
            Next
        End If

        Return result
    End Function
#End Region

#Region "Flight Counts based on time of day"
    ''' <summary>
    ''' Appends zeroed slots to one slot list, then counts matching flights into them by dLocal.
    ''' Here param1 is always the country code; for Airports param2 is the airport, and for Airlines
    ''' param2 and param3 are the carrier and operator codes. The list must have been cleared first,
    ''' or the new slots land after the old ones.
    ''' </summary>
    Private Sub get_flight_counts(dType As DataType, cRequest As CountType, doHourly As Boolean, param1 As Object, param2 As Object, param3 As Object)
        Dim flightList As New List(Of flight_schedule)

        ' 168 slots of width 60 or 7 slots of width 1440 both cover dLocal from 0 up to 10080; a
        ' flight outside that span would index past the end of the list.
        If doHourly Then
            For i As Integer = 0 To 167
                If cRequest = CountType.Daily_Domestic Then
                    stats.ListDomestic.Add(0)
                Else
                    stats.ListInternational.Add(0)
                End If
            Next
        Else
            For i As Integer = 0 To 6
                If cRequest = CountType.Daily_Domestic Then
                    stats.ListDomestic.Add(0)
                Else
                    stats.ListInternational.Add(0)
                End If
            Next
        End If


        Select Case dType
            Case DataType.Countries
                ' "XXX" selects all domestic or all international flights, matching the World
                ' branches of GetCount.
                If param1 <> "XXX" Then
                    Select Case cRequest
                        Case CountType.Daily_Domestic
                            flightList = (From fs In flights Where fs.dep_iso = param1 And fs.arr_iso = param1 Select fs).ToList

                        Case CountType.Daily_Interntl
                            flightList = (From fs In flights Where fs.dep_iso = param1 And fs.arr_iso <> param1 Select fs).ToList

                    End Select
                Else
                    Select Case cRequest
                        Case CountType.Daily_Domestic
                            flightList = (From fs In flights Where fs.dep_iso = fs.arr_iso Select fs).ToList

                        Case CountType.Daily_Interntl
                            flightList = (From fs In flights Where fs.dep_iso <> fs.arr_iso Select fs).ToList

                    End Select

                End If

            Case DataType.Airports
                Select Case cRequest
                    Case CountType.Daily_Domestic
                        flightList = (From fs In flights Where fs.dep_iso = param1 And fs.arr_iso = param1 And fs.dep = param2 Select fs).ToList

                    Case CountType.Daily_Interntl
                        flightList = (From fs In flights Where fs.dep_iso = param1 And fs.arr_iso <> param1 And fs.dep = param2 Select fs).ToList

                End Select

            Case DataType.Airlines
                Select Case cRequest
                    Case CountType.Daily_Domestic
                        flightList = (From fs In flights Where fs.dep_iso = param1 And fs.arr_iso = param1 And (fs.cCode = param2 And fs.oCode = param3) Select fs).ToList

                    Case CountType.Daily_Interntl
                        flightList = (From fs In flights Where fs.dep_iso = param1 And fs.arr_iso <> param1 And (fs.cCode = param2 And fs.oCode = param3) Select fs).ToList

                End Select
        End Select

        If flightList.Count > 0 Then
            ' The counts that follow do not depend on this ordering.
            SortRoutines.FlightByLocal(0, flightList.Count - 1, flightList)

            Dim multiplier As Integer = IIf(doHourly, 60, 1440)

            For Each fs In flightList
                ' The slot is dLocal divided by the slot width, truncated: dLocal 1500 falls in
                ' slot 25 with width 60, or slot 1 with width 1440.
                Dim pos As Integer = Fix(fs.dLocal / multiplier)

                Select Case cRequest
                    Case CountType.Daily_Domestic
                        stats.ListDomestic(pos) += 1

                    Case CountType.Daily_Interntl
                        stats.ListInternational(pos) += 1

                End Select

            Next
        End If
    End Sub
#End Region


End Class
