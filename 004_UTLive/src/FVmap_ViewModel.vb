' Backs a zoomable world flight map: the constructor reads borders, the flight-view XML data and
' the schedule's departure airports, then restores the saved map centre and zoom.
' TaskBuildFlightViewMaps uses displaySize, zoom and mapCenter, which must be set first, to work
' out which tiles of a per-zoom image mosaic cover the view. It also finds the pixel offset of the
' centre, looks up the time zone under the centre in a raw colour grid, and turns the day/night
' terminator into screen points in sunPoints. Redraws are signalled by bumping the wrapping
' counters fvUpdated and fvAircraftUpdated, whose setters raise change notices. PointInPoly relies
' on sunLoc, which only build_nightShadow sets.
Imports System.Xml.Serialization
Imports DataContainers
Imports DataContainers.UI

Public Class FVmap_ViewModel
    Inherits PropertyChange


#Region "Variables"
    ''' <summary>
    ''' Built once in the constructor for flightview_data and reused by load_flightview_data.
    ''' </summary>
    Private fvdInformation_Serializer As XmlSerializer

#End Region

#Region "Constructor"
    ''' <summary>
    ''' The map opens on the saved preset (else the whole world at zoom 0) and reads its data files:
    ''' borders, fv_information.xml (presets, time zones, labels) and the airports of the schedule.
    ''' </summary>
    Public Sub New(thePath As String, ByRef sim As utlSimulator.utlSimulator)
        ' productPath is set before anything else because the same path also locates the settings
        ' singleton.
        productPath = thePath
        fvdInformation_Serializer = New XmlSerializer(GetType(visualization.flightview.flightview_data))

        settings = settings_information.GetSingleton(thePath)
        ' Any later change to the four draw flags in the settings triggers a redraw through
        ' settings_PropertyChanged.
        AddHandler settings.PropertyChanged, AddressOf settings_PropertyChanged

        mapLimits = New visualization.flightview.map_image_information
        mapCoordinates = New visualization.flightview.map_coordinates
        sunPoints = New List(Of System.Windows.Point)
        fvData = New visualization.flightview.flightview_data
        fvAircraftSelected = System.Windows.Visibility.Collapsed

        ' Both the preset and its location are checked; if either is missing, the map falls back
        ' to latitude 0, longitude 0 at zoom 0. The preset location is cloned so later pans do not
        ' alter the saved preset.
        If settings.selectedPreset IsNot Nothing AndAlso settings.selectedPreset.loc IsNot Nothing Then
            mapCenter = settings.selectedPreset.loc.Clone
            zoom = settings.selectedPreset.zoom
        Else
            mapCenter = New AviationMath.Location(0, 0)
            zoom = 0
        End If

        ' Runs last, so that fvData already holds an empty default if the XML file cannot be read.
        load_data_files(sim)
    End Sub
#End Region

#Region "Properties"

    Private _settings As settings_information
    Public Property settings As settings_information
        Get
            Return _settings
        End Get
        Set(value As settings_information)

            _settings = value
            OnPropertyChanged("settings")
        End Set
    End Property
    Private _productPath As String
    Public Property productPath As String
        Get
            Return _productPath
        End Get
        Set(value As String)
            _productPath = value
            OnPropertyChanged("productPath")
        End Set

    End Property
    Private _nightCreated As Boolean
    Public Property nightCreated As Boolean
        Get
            Return _nightCreated
        End Get
        Set(value As Boolean)
            _nightCreated = value
            OnPropertyChanged("nightCreated")
        End Set
    End Property
    Private _sunLoc As AviationMath.Location
    Public Property sunLoc As AviationMath.Location
        Get
            Return _sunLoc
        End Get
        Set(value As AviationMath.Location)
            _sunLoc = value
            OnPropertyChanged("sunLoc")
        End Set
    End Property
    Private _sunPoints As List(Of System.Windows.Point)
    Public Property sunPoints As List(Of System.Windows.Point)
        Get
            Return _sunPoints
        End Get
        Set(value As List(Of System.Windows.Point))
            _sunPoints = value
            OnPropertyChanged("sunPoints")
        End Set
    End Property
    Private _mapCenter As AviationMath.Location
    Public Property mapCenter As AviationMath.Location
        Get
            Return _mapCenter
        End Get
        Set(value As AviationMath.Location)
            _mapCenter = value
            OnPropertyChanged("mapCenter")
        End Set
    End Property
    ''' <summary>
    ''' Pixel offset of mapCenter from the top-left corner of the tile mosaic, set by
    ''' set_map_corner; X is horizontal and Y is vertical.
    ''' </summary>
    Private _mapCorner As System.Windows.Point
    Public Property mapCorner As System.Windows.Point
        Get
            Return _mapCorner
        End Get
        Set(value As System.Windows.Point)
            _mapCorner = value
            OnPropertyChanged("mapCorner")
        End Set
    End Property
    Private _mapCoordinates As visualization.flightview.map_coordinates
    Public Property mapCoordinates As visualization.flightview.map_coordinates
        Get
            Return _mapCoordinates
        End Get
        Set(value As visualization.flightview.map_coordinates)
            _mapCoordinates = value
            OnPropertyChanged("mapCoordinates")
        End Set
    End Property
    Private _mapLimits As visualization.flightview.map_image_information
    Public Property mapLimits As visualization.flightview.map_image_information
        Get
            Return _mapLimits
        End Get
        Set(value As visualization.flightview.map_image_information)
            _mapLimits = value
            OnPropertyChanged("mapLimits")
        End Set
    End Property
    Private _minLat As Double
    Private _maxLat As Double
    Private _zoom As Integer
    ''' <summary>
    ''' Zoom 0 to 4 have their own cases in every size table. Any other value takes the Case Else
    ''' sizes (the zoom 5 sizes) in most tables, but it leaves the pixel counts at 0 in
    ''' convertPointToScreen and build_nightShadow.
    ''' </summary>
    Public Property zoom As Integer
        Get
            Return _zoom
        End Get
        Set(value As Integer)

            _zoom = value
            OnPropertyChanged("zoom")
        End Set
    End Property
    Private _bmpMap As System.Drawing.Bitmap
    Public Property bmpMap As System.Drawing.Bitmap
        Get
            Return _bmpMap
        End Get
        Set(value As System.Drawing.Bitmap)
            _bmpMap = value
            OnPropertyChanged("bmpMap")
        End Set
    End Property
    Private _bmpNight As System.Drawing.Bitmap
    Public Property bmpNight As System.Drawing.Bitmap
        Get
            Return _bmpNight
        End Get
        Set(value As System.Drawing.Bitmap)
            _bmpNight = value
            OnPropertyChanged("bmpNight")
        End Set
    End Property
    Private _srcMap As System.Windows.Media.Imaging.BitmapSource
    Public Property srcMap As System.Windows.Media.Imaging.BitmapSource
        Get
            Return _srcMap
        End Get

        Set(value As System.Windows.Media.Imaging.BitmapSource)
            _srcMap = value
            OnPropertyChanged("srcMap")
        End Set

    End Property
    Private _srcNight As System.Windows.Media.Imaging.BitmapSource
    Public Property srcNight As System.Windows.Media.Imaging.BitmapSource
        Get
            Return _srcNight
        End Get

        Set(value As System.Windows.Media.Imaging.BitmapSource)
            _srcNight = value
            OnPropertyChanged("srcNight")
        End Set
    End Property
    Private _displaySize As System.Drawing.Size
    Public Property displaySize As System.Drawing.Size
        Get
            Return _displaySize
        End Get
        Set(value As System.Drawing.Size)

            _displaySize = value
            OnPropertyChanged("displaySize")
        End Set
    End Property

    Private _degreesPerPixel As Double

    Private _isUpdating As Boolean
    Public Property isUpdating As Boolean
        Get
            Return _isUpdating
        End Get
        Set(value As Boolean)
            _isUpdating = value
            OnPropertyChanged("isUpdating")
        End Set
    End Property
    ''' <summary>
    ''' Redraw counter bumped by triggerRedraw. Its value only runs 0 to 999 and then wraps; only
    ''' the change notice matters.
    ''' </summary>
    Private _fvUpdated As Integer
    Public Property fvUpdated As Integer
        Get

            Return _fvUpdated
        End Get
        Set(value As Integer)
            _fvUpdated = value
            OnPropertyChanged("fvUpdated")
        End Set

    End Property
    ''' <summary>
    ''' Separate counter so aircraft can be redrawn without redrawing the map, which
    ''' triggerAircraftRedraw does.
    ''' </summary>
    Private _fvAircraftUpdated As Integer
    Public Property fvAircraftUpdated As Integer
        Get
            Return _fvAircraftUpdated
        End Get
        Set(value As Integer)
            _fvAircraftUpdated = value
            OnPropertyChanged("fvAircraftUpdated")
        End Set
    End Property
    Private _borders As List(Of visualization.flightview.border_information)
    Public Property borders As List(Of visualization.flightview.border_information)
        Get
            Return _borders
        End Get
        Set(value As List(Of visualization.flightview.border_information))
            _borders = value
            OnPropertyChanged("borders")
        End Set
    End Property
    Private _redrawNight As Boolean
    Public Property redrawNight As Boolean
        Get
            Return _redrawNight
        End Get
        Set(value As Boolean)
            _redrawNight = value
            OnPropertyChanged("redrawNight")
        End Set
    End Property
    Private _forceRedraw As Boolean
    Public Property forceRedraw As Boolean
        Get
            Return _forceRedraw
        End Get
        Set(value As Boolean)
            _forceRedraw = value
            OnPropertyChanged("forceRedraw")
        End Set
    End Property
    Private _fvData As visualization.flightview.flightview_data
    Public Property fvData As visualization.flightview.flightview_data
        Get
            Return _fvData
        End Get
        Set(value As visualization.flightview.flightview_data)
            _fvData = value
            OnPropertyChanged("fvData")
        End Set
    End Property
    ''' <summary>
    ''' Time zone found under mapCenter by find_current_timezone on each background build.
    ''' </summary>
    Private _curTZ As visualization.flightview.tz_information
    Public Property curTZ As visualization.flightview.tz_information
        Get
            Return _curTZ
        End Get
        Set(value As visualization.flightview.tz_information)
            _curTZ = value
            OnPropertyChanged("curTZ")
        End Set
    End Property
    Private _airports As List(Of fltinfo.airport_information)
    Public Property airports As List(Of fltinfo.airport_information)
        Get
            Return _airports
        End Get
        Set(value As List(Of fltinfo.airport_information))
            _airports = value
            OnPropertyChanged("airports")
        End Set
    End Property
    Private _selectedSimFlight As utlSimulator.simFlight
    Public Property selectedSimFlight As utlSimulator.simFlight
        Get
            Return _selectedSimFlight
        End Get
        Set(value As utlSimulator.simFlight)
            _selectedSimFlight = value
            OnPropertyChanged("selectedSimFlight")
        End Set
    End Property
    Private _fvAircraftSelected As System.Windows.Visibility
    Public Property fvAircraftSelected As System.Windows.Visibility
        Get
            Return _fvAircraftSelected
        End Get
        Set(value As System.Windows.Visibility)
            _fvAircraftSelected = value
            OnPropertyChanged("fvAircraftSelected")
        End Set
    End Property
    Private _curLang As language_settings
    Public Property curLang As language_settings
        Get
            Return _curLang
        End Get
        Set(value As language_settings)
            _curLang = value
            OnPropertyChanged("curLang")
        End Set

    End Property

    Private Sub settings_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        ' The name is lowercased and trimmed, so the match does not depend on case or stray
        ' spaces. triggerRedraw(False) leaves the adorner as it is.
        Select Case e.PropertyName.ToLower.Trim
            Case "drawnight", "drawairport", "drawborders", "drawlabels"
                triggerRedraw(False)
        End Select
    End Sub

#End Region

#Region "ReadOnly Functions"

#Region "Image Coordinates"

    ''' <summary>
    ''' Degrees of latitude or longitude covered by one tile, halving per zoom step. Zoom 0 is 360,
    ''' zoom 3 is 45, and any zoom above 4 (or below 0) gives 11.25.
    ''' </summary>
    Default ReadOnly Property imgDegrees(ByVal theZoom As Integer) As Double

        Get
            Select Case theZoom
                Case 0
                    Return 360
                Case 1
                    Return 180
                Case 2
                    Return 90
                Case 3
                    Return 45
                Case 4
                    Return 22.5
                Case Else
                    Return 11.25
            End Select
        End Get

    End Property

    ''' <summary>
    ''' Tile side in pixels: 1600 for the single world image at zoom 0, 800 otherwise.
    ''' </summary>
    ReadOnly Property imgPixels As Integer
        Get
            If zoom = 0 Then
                Return 1600
            Else
                Return 800
            End If
        End Get
    End Property

    ReadOnly Property imgLatIndex(ByVal inLat As Double) As Integer

        Get
            ' The latitude is clamped just inside the poles so that -90 cannot give a row one past
            ' the last. Row 0 starts at 90 north and rows count southward.
            Dim checkLat As Double = Math.Min(Math.Max(inLat, -89.9999), 89.9999)
            ' Row = truncate((90 - lat) / tile degrees). At zoom 2 (90 degrees), lat 45 gives
            ' 45/90 = 0.5, so row 0; lat -10 gives 100/90 = 1.11, so row 1.
            Return CInt(Math.Max(Fix((-checkLat + 90) / imgDegrees(zoom)), 0))
        End Get

    End Property

    ReadOnly Property imgLonIndex(ByVal inLon As Double) As Integer

        Get
            ' Clamped so that +180 stays in the last column rather than one past it.
            Dim checkLon As Double = Math.Min(Math.Max(inLon, -179.9999), 179.9999)
            ' Column = truncate((lon + 180) / tile degrees). At zoom 3 (45 degrees), lon -75 gives
            ' 105/45 = 2.33, so column 2.
            Return CInt(Fix((checkLon + 180) / imgDegrees(zoom)))

        End Get

    End Property

    ReadOnly Property imgCornerLatitude(ByVal index As Integer) As Double

        Get
            ' At zoom 0 the row height is taken as 180 rather than imgDegrees(0) = 360, so index 0
            ' gives 90 and index 1 gives -90.
            If zoom = 0 Then
                Return 90 - index * 180
            Else
                Return 90 - index * imgDegrees(zoom)
            End If

        End Get

    End Property

    ReadOnly Property imgCornerLongitude(ByVal index As Integer) As Double

        Get
            If zoom = 0 Then
                ' Zoom 0 uses whole-world steps, so index -1, 0, 1 give -540, -180, 180. These are
                ' the wrapped columns build_backgroundImage may choose at zoom 0.
                Return index * 360 - 180
            Else
                Return index * imgDegrees(zoom) - 180
            End If

        End Get

    End Property
    ''' <summary>
    ''' Zoom 0 gives 360/1600 = 0.225, zoom 1 gives 180/800 = 0.225, and zoom 2 gives 90/800 =
    ''' 0.1125.
    ''' </summary>
    ReadOnly Property degreesPerPixel As Double
        Get
            Return imgDegrees(zoom) / imgPixels
        End Get

    End Property
    ''' <summary>
    ''' Highest column index, 360 / tile degrees - 1. For example, zoom 2 gives 4 - 1 = 3, and zoom
    ''' 0 has the single column 0.
    ''' </summary>
    ReadOnly Property maxImagesLon As Integer
        Get
            Select Case zoom
                Case 0
                    Return 0
                Case 1
                    Return 1
                Case 2
                    Return 3
                Case 3
                    Return 7
                Case 4
                    Return 15
                Case Else
                    Return 31
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Highest row index, 180 / tile degrees - 1. Zoom 1 gives 1 - 1 = 0 and zoom 3 gives 4 - 1 =
    ''' 3.
    ''' </summary>
    ReadOnly Property maxImagesLat As Integer
        Get
            Select Case zoom
                Case 0, 1
                    Return 0
                Case 2
                    Return 1
                Case 3
                    Return 3
                Case 4
                    Return 7
                Case Else
                    Return 15
            End Select
        End Get
    End Property
#End Region

#End Region

#Region "Load Files and Data at Start"
    ''' <summary>
    ''' Borders are read first, then the flight-view data, then the airports.
    ''' gather_flightview_airports depends only on sim, not on the earlier steps.
    ''' </summary>
    Private Sub load_data_files(ByRef sim As utlSimulator.utlSimulator)
        Me.borders = read_border_data()
        Call load_flightview_data()
        Me.airports = gather_flightview_airports(sim)

    End Sub

    Private Function read_border_data() As List(Of visualization.flightview.border_information)
        Dim borderList As New List(Of visualization.flightview.border_information)
        Dim curFilename As String
        Dim curFolder As String

        ' Data files sit under the user's roaming application-data folder, in the Data subfolder.
        curFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive"
        curFilename = curFolder & "\Data\Borders.utd"

        ' The file is opened outside the Try, so a missing or locked file raises out of this
        ' method and out of the constructor.
        Dim curReader As New System.IO.BinaryReader(System.IO.File.Open(curFilename, System.IO.FileMode.Open, System.IO.FileAccess.Read))
        Try
            curReader.BaseStream.Seek(0, System.IO.SeekOrigin.Begin)
            ' The file begins with an Int32 record count. Each border_information then reads its
            ' own record from the same reader, in sequence.
            Dim numBorders As Int32 = curReader.ReadInt32

            For i As Integer = 0 To numBorders - 1
                borderList.Add(New visualization.flightview.border_information(curReader))
            Next

        Catch ex As Exception

        Finally
            ' An error while reading is not reported; the list still holds every border read
            ' before the error and is returned as is.
            curReader.Close()

        End Try

        Return borderList

    End Function


    Private Sub load_flightview_data()

        Dim curFilename As String
        Dim curFolder As String

        Try
            curFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive"
            curFilename = curFolder & "\Data\fv_information.xml"

            ' If the file is missing, a message is shown and fvData keeps the empty default from
            ' the constructor. A deserialisation error also leaves that default, without any
            ' message.
            If My.Computer.FileSystem.FileExists(curFilename) Then
                Using streamFVInfo As New System.IO.StreamReader(curFilename)
                    Me.fvData = CType(fvdInformation_Serializer.Deserialize(streamFVInfo), visualization.flightview.flightview_data)
                End Using
            Else
                MsgBox("Failure to load default data for airports, airlines, and aircraft", MsgBoxStyle.OkOnly)
            End If

        Catch Ex As Exception
            Exit Sub

        End Try

    End Sub

    Private Function gather_flightview_airports(ByRef sim As utlSimulator.utlSimulator) As List(Of fltinfo.airport_information)
        Dim curAptList As New List(Of fltinfo.airport_information)
        ' Only departure codes are collected, with duplicates removed, so an airport that only
        ' appears as an arrival is not in the list.
        Dim uniqueAptList As List(Of String) = (From fs In sim.sched.flight
                                              Let n = fs.dep
                                              Select n).Distinct.ToList

        For Each curApt As String In uniqueAptList

            ' Each code must exist in sim.info.airports. If it does not, Find_AirportByICAO
            ' returns Nothing and the Clone call raises an exception.
            curAptList.Add(Find_AirportByICAO(sim.info.airports, curApt).Clone)

        Next

        Return curAptList

    End Function

    ''' <summary>
    ''' Binary search that assumes aptList is sorted by icao in the same order StrComp uses. An
    ''' empty list returns Nothing at once. With duplicate codes, whichever duplicate the search
    ''' lands on first is returned.
    ''' </summary>
    Function Find_AirportByICAO(ByRef aptList As List(Of fltinfo.airport_information), ByVal key As String) As fltinfo.airport_information

        Dim lowBound As Integer = 0
        Dim highBound As Integer = aptList.Count - 1
        Dim midPoint As Integer

        'use iterative version of binary search to quickly find key
        While lowBound <= highBound
            ' With 7 entries the first probe is (0 + 6) \ 2 = 3. A key that sorts before entry 3
            ' narrows the range to 0 through 2.
            midPoint = CInt((lowBound + highBound) \ 2)

            If StrComp(key, aptList(midPoint).icao) = 0 Then
                Return aptList(midPoint)
            ElseIf StrComp(key, aptList(midPoint).icao) = -1 Then
                highBound = midPoint - 1
            Else
                lowBound = midPoint + 1
            End If
        End While

        'key not found
        Return Nothing
    End Function

#End Region

#Region "Public Triggers"

    Public Sub triggerUpdatingAdorner(ByVal showAdorner As Boolean)

        ' The setter raises isUpdating, which the view can bind to show or hide an updating
        ' overlay.
        Me.isUpdating = showAdorner

    End Sub
    Public Sub triggerRedraw(ByVal doAdorner As Boolean)

        ' The counter wraps from 999 to 0 and is never negative, so every call still changes the
        ' value and raises a notice.
        If Me.fvUpdated < 999 Then
            Me.fvUpdated += 1
        Else
            Me.fvUpdated = 0
        End If
        ' True hides the updating overlay once the redraw is requested. False leaves it as it is.
        If doAdorner = True Then
            triggerUpdatingAdorner(False)
        End If
        ' A full redraw always redraws the aircraft as well.
        triggerAircraftRedraw()

    End Sub
    Public Sub triggerAircraftRedraw()

        ' IIf evaluates both branches and returns Object, which is converted back to Integer on
        ' assignment. 999 becomes 0, and anything lower goes up by one.
        Me.fvAircraftUpdated = IIf(Me.fvAircraftUpdated < 999, Me.fvAircraftUpdated + 1, 0)

    End Sub

#End Region

#Region "Build Backgound and Sun Shadow images"


    Public Sub TaskBuildFlightViewMaps(ByVal zHr As Integer, ByVal zMin As Integer, ByRef sim As utlSimulator.utlSimulator)

        ' The background is built first because it fixes the tile limits, corner and time zone.
        ' The night shadow then uses the same mapCenter and displaySize to place its points.
        build_backgroundImage()
        build_nightShadow(zHr, zMin)

    End Sub
    Private Sub build_backgroundImage()

        Try
            'Find image index intersecting center of displaySize
            Dim midX As Integer
            Dim midY As Integer
            Dim imgIndexMidRow = imgLatIndex(mapCenter.Lat)
            Dim imgIndexMidCol = imgLonIndex(mapCenter.Lon)
            midX = CInt(displaySize.Width / 2)
            midY = CInt(displaySize.Height / 2)
            ''Get maximum displayable latitudes and longitudes
            Dim maxLat As Double = get_difference_latitude()
            Dim maxLon As Double = get_difference_longitude()


            ' At zoom 0 the world is one column. A view wider than the world extends to column -1
            ' or 1 instead of wrapping, so the image can be repeated on either side.
            If zoom = 0 Then
                If mapCenter.Lon - maxLon < -180 Then
                    mapLimits.minColumn = -1
                ElseIf mapCenter.Lon - maxLon > 180 Then
                    mapLimits.minColumn = 1
                Else
                    mapLimits.minColumn = imgLonIndex(bound_longitude(mapCenter.Lon - maxLon))
                End If
                If mapCenter.Lon + maxLon > 180 Then
                    mapLimits.maxColumn = 1
                ElseIf mapCenter.Lon + maxLon < -180 Then
                    mapLimits.maxColumn = -1
                Else
                    mapLimits.maxColumn = imgLonIndex(bound_longitude(mapCenter.Lon + maxLon))

                End If
            Else
                ' bound_longitude wraps across the antimeridian, so minColumn can exceed
                ' maxColumn. At zoom 3, a centre of 170 with a half-span of 20 gives 150, so
                ' column 7, and 190 wraps to -170, so column 0.
                mapLimits.minColumn = imgLonIndex(bound_longitude(mapCenter.Lon - maxLon))
                mapLimits.maxColumn = imgLonIndex(bound_longitude(mapCenter.Lon + maxLon))

            End If

            ' Rows count southward, so the top edge (centre + half-span) gives minRow and the
            ' bottom edge gives maxRow.
            mapLimits.minRow = imgLatIndex(bound_latitude(mapCenter.Lat + maxLat))
            mapLimits.maxRow = imgLatIndex(bound_latitude(mapCenter.Lat - maxLat))
            ' The corners need the new limits, and the corner offset needs the top-left corner, so
            ' these three calls must stay in this order.
            set_map_coordinates()
            set_map_corner()
            Me.curTZ = find_current_timezone()

        Catch Ex As Exception
            Return

        End Try

    End Sub
    Private Sub set_map_corner()
        Dim totalWidth As Double = 0
        ' This local shadows the imgPixels property and holds the world height in pixels;
        ' totalWidth is the world width, which is twice the height.
        Dim imgPixels As Double = 0
        Dim deltaX As Double
        Dim deltaY As Double

        Select Case zoom
            Case 0
                imgPixels = 800
                totalWidth = 1600

            Case 1
                imgPixels = 800
                totalWidth = 1600

            Case 2
                imgPixels = 1600
                totalWidth = 3200

            Case 3
                imgPixels = 3200
                totalWidth = 6400

            Case 4
                imgPixels = 6400
                totalWidth = 12800
            Case Else
                imgPixels = 12800
                totalWidth = 25600

        End Select
        ' If the top-left longitude is east of the centre, the mosaic has wrapped, so 360 is taken
        ' off the corner longitude to measure eastward from it.
        deltaX = IIf(mapCoordinates.tlc.Lon > mapCenter.Lon, (mapCenter.Lon - (mapCoordinates.tlc.Lon - 360)), mapCenter.Lon - mapCoordinates.tlc.Lon)
        deltaY = mapCoordinates.tlc.Lat - mapCenter.Lat
        Dim pixelsX As Integer = CInt(deltaX * totalWidth / 360)
        ' Example: zoom 2, a 1000 by 600 view and centre (30, 10) give top-left (90, -90). deltaX
        ' = 100, so X = 100 × 3200/360 = 889; deltaY = 60, so Y = 60 × 1600/180 = 533.
        Dim pixelsY As Integer = CInt(deltaY * imgPixels / 180)
        Me.mapCorner = New System.Windows.Point(pixelsX, pixelsY)

    End Sub
    ''' <summary>
    ''' The world width in pixels per zoom is 1600 and then doubles from zoom 2. The result is half
    ''' the view width in degrees of longitude.
    ''' </summary>
    Private Function get_difference_longitude() As Double
        Dim imgPixels As Integer = 0
        Dim maxX As Integer
        Select Case zoom
            Case 0
                imgPixels = 1600
            Case 1
                imgPixels = 1600
            Case 2
                imgPixels = 3200
            Case 3
                imgPixels = 6400
            Case 4
                imgPixels = 12800
            Case Else
                imgPixels = 25600

        End Select
        maxX = Me.displaySize.Width \ 2
        ' Example: a width of 1000 at zoom 2 gives 500 × 360 / 3200 = 56.25 degrees either side of
        ' the centre.
        Return maxX * 360 / imgPixels
    End Function
    ''' <summary>
    ''' Uses the world height, which is half the width per zoom. A height of 600 at zoom 2 gives 300
    ''' × 180 / 1600 = 33.75 degrees.
    ''' </summary>
    Private Function get_difference_latitude() As Double
        Dim imgPixels As Integer = 0
        Dim maxY As Integer
        Select Case zoom
            Case 0
                imgPixels = 800
            Case 1
                imgPixels = 800
            Case 2
                imgPixels = 1600
            Case 3
                imgPixels = 3200
            Case 4
                imgPixels = 6400
            Case Else
                imgPixels = 12800
        End Select

        maxY = Me.displaySize.Height \ 2
        Return maxY * 180 / imgPixels
    End Function
    ''' <summary>
    ''' Only values past the poles are changed. Exactly 90 passes through, and imgLatIndex clamps it
    ''' anyway.
    ''' </summary>
    Private Function bound_latitude(ByVal inLat As Double) As Double
        Dim retLat As Double = inLat

        If inLat > 90 Then
            retLat = 89.9999
        End If

        If inLat <= -90 Then
            retLat = -89.9999
        End If
        bound_latitude = retLat

    End Function
    ''' <summary>
    ''' Wraps only once by 360, so inputs between -540 and 540 end up in range; exactly ±180 is
    ''' unchanged.
    ''' </summary>
    Private Function bound_longitude(ByVal inLon As Double) As Double
        Dim retLon As Double = inLon

        If retLon > 180 Then
            retLon = retLon - 360
        End If

        If retLon < -180 Then
            retLon = retLon + 360
        End If

        bound_longitude = retLon

    End Function
    ''' <summary>
    ''' The bottom and right edges use index + 1, the far side of the last row and column. With
    ''' wrapped columns, trc and brc are computed from maxColumn as it stands.
    ''' </summary>
    Private Sub set_map_coordinates()
        mapCoordinates.tlc = New AviationMath.Location(imgCornerLatitude(mapLimits.minRow), imgCornerLongitude(mapLimits.minColumn))
        mapCoordinates.blc = New AviationMath.Location(imgCornerLatitude(mapLimits.maxRow + 1), imgCornerLongitude(mapLimits.minColumn))
        mapCoordinates.trc = New AviationMath.Location(imgCornerLatitude(mapLimits.minRow), imgCornerLongitude(mapLimits.maxColumn + 1))
        mapCoordinates.brc = New AviationMath.Location(imgCornerLatitude(mapLimits.maxRow + 1), imgCornerLongitude(mapLimits.maxColumn + 1))

    End Sub

    ''' <summary>
    ''' Pixels per degree is totalPixels/360 on both axes, because the world height is half the
    ''' width and spans 180 degrees. North is up and east is right.
    ''' </summary>
    Private Function convertPointToScreen(ByVal pt As visualization.flightview.sunLineCoordinates) As visualization.flightview.sunLineCoordinates
        Dim deltaX As Integer
        Dim deltaY As Integer
        Dim midX As Integer = displaySize.Width \ 2
        Dim midY As Integer = displaySize.Height \ 2
        Dim totalPixels As Integer = 0
        Select Case zoom


            Case 0
                totalPixels = 1600
            Case 1
                totalPixels = 1600
            Case 2
                totalPixels = 3200
            Case 3
                totalPixels = 6400
            Case 4
                totalPixels = 12800
            Case 5
                totalPixels = 25600

        End Select

        Dim pixelDeltaY As Double = pt.loc.Lat - mapCenter.Lat
        Dim pixelDeltaX As Double = mapCenter.Lon - pt.loc.Lon

        ' Example: zoom 2 (about 8.89 px per degree), a 1000 by 600 view, centre (30, 10) and
        ' point (40, 55). deltaX = CInt(-45 × 8.89) = -400, so x = 900; deltaY = 89, so y = 211.
        deltaX = CInt(pixelDeltaX * totalPixels / 360)
        deltaY = CInt(pixelDeltaY * totalPixels / 360)

        ' The screen point is written into the pt passed in, and that same object is returned.
        With pt
            .pt = New System.Windows.Point(midX - deltaX, midY - deltaY)
        End With

        Return pt
    End Function

    Private Sub build_nightShadow(ByVal zHr As Integer, ByVal zMin As Integer)
        Dim imgTotalPixels As Integer = 0
        Dim worldPixels As Integer = 0
        Dim colWidth As Integer = 0
        Dim rowWidth As Integer = 0
        Dim curLon As Double
        Dim curLat As Double
        Dim starLon As Double
        Dim starLat As Double
        Dim pixelDeltaX As Integer
        Dim pixelDeltaY As Integer

        ''Find pixel map
        Select Case zoom

            Case Is = 0
                imgTotalPixels = 1600
                worldPixels = 800
                colWidth = 800
                rowWidth = 400
            Case Is = 1
                imgTotalPixels = 1600
                worldPixels = 800
                colWidth = 800
                rowWidth = 400
            Case Is = 2
                imgTotalPixels = 3200
                worldPixels = 1600
                colWidth = 1600
                rowWidth = 800
            Case Is = 3
                imgTotalPixels = 6400
                worldPixels = 3200
                colWidth = 3200
                rowWidth = 1600
            Case Is = 4
                imgTotalPixels = 12800
                worldPixels = 6400
                colWidth = 6400
                rowWidth = 3200
            Case 5
                imgTotalPixels = 25600
                worldPixels = 12800
                colWidth = 12800
                rowWidth = 6400

        End Select

        curLat = -mapCenter.Lat
        curLon = mapCenter.Lon
        pixelDeltaX = CInt(curLon * imgPixels / imgDegrees(zoom))
        pixelDeltaY = CInt(curLat * imgPixels / imgDegrees(zoom))
        Dim curSunLine As New visualization.flightview.SunLine
        ' Both values come from the UTC time as decimal hours. For example, 13:30 is passed as
        ' 13.5.
        starLat = curSunLine.findSunDeclination(zHr + zMin / 60)
        starLon = curSunLine.findSunLongitude(zHr + zMin / 60)
        ' A zero declination is nudged north so that the choice of dark pole below always has a
        ' definite side.
        If starLat = 0 Then
            starLat = 0.0001
        End If

        sunLoc = New AviationMath.Location(starLat, starLon)
        Dim sunPolyList As New List(Of visualization.flightview.sunLineCoordinates)
        sunPolyList = curSunLine.slPoly(starLon, starLat)
        Dim sunPointList As New List(Of visualization.flightview.sunLineCoordinates)
        ' The terminator points are ordered west to east so that the outline runs from -180 to
        ' 180.
        Dim query = From polyPoints In sunPolyList Order By polyPoints.loc.Lon Ascending
        ''''''ADD Upper Left and Upper Right Corners to each shad line
        ''''''Upper Right
        If starLat <= 0 Then
            sunPointList.Add(convertPointToScreen(New visualization.flightview.sunLineCoordinates With {.loc = New AviationMath.Location(90, -180)}))

        Else
            sunPointList.Add(convertPointToScreen(New visualization.flightview.sunLineCoordinates With {.loc = New AviationMath.Location(-90, -180)}))
        End If

        For Each sunPoints As visualization.flightview.sunLineCoordinates In query
            sunPointList.Add(convertPointToScreen(sunPoints))
        Next

        ''''''Lower
        If starLat <= 0 Then
            sunPointList.Add(convertPointToScreen(New visualization.flightview.sunLineCoordinates With {.loc = New AviationMath.Location(90, 180)}))
        Else
            sunPointList.Add(convertPointToScreen(New visualization.flightview.sunLineCoordinates With {.loc = New AviationMath.Location(-90, 180)}))
        End If
        Dim altSunPointList As New ArrayList
        Dim query2 = From sunPoints In sunPointList
        For Each sp In query2
            altSunPointList.Add(sp)
        Next

        ' The list is refilled in place, so no sunPoints change notice is raised here;
        ' nightCreated is set afterwards.
        sunPoints.Clear()
        Dim querySunPoints = From sunPts In altSunPointList

        ' Inside this loop the name sunPoints is the loop variable, which is why the property is
        ' written as Me.sunPoints.
        For Each sunPoints As visualization.flightview.sunLineCoordinates In querySunPoints
            Me.sunPoints.Add(New System.Windows.Point(sunPoints.pt.X, sunPoints.pt.Y))
        Next

        nightCreated = True
    End Sub

    ''' <summary>
    ''' Even-odd ray test in degrees (X = longitude, Y = latitude) against the night polygon. It
    ''' reads sunLoc, so build_nightShadow must have run first.
    ''' </summary>
    Public Function PointInPoly(ByVal p As System.Drawing.PointF, ByRef sunPts As List(Of visualization.flightview.sunLineCoordinates)) As Boolean

        Dim j As Integer = 0
        Dim sunY As Double
        Dim p1 As System.Drawing.PointF = New System.Drawing.PointF()
        Dim p2 As System.Drawing.PointF = New System.Drawing.PointF()
        Dim k As Integer = 0

        ''Add corners to polygon outline
        ''Add upper left to outline
        Dim ptPoly(sunPts.Count + 2) As System.Drawing.PointF

        ' The polygon is closed at the dark pole, the opposite side from the sun. If sunLoc.Lat is
        ' exactly 0, sunY stays 0.
        If sunLoc.Lat > 0 Then
            sunY = -90
        ElseIf sunLoc.Lat < 0 Then
            sunY = 90

        End If
        ptPoly(k).X = -180
        ptPoly(k).Y = sunY
        k = k + 1
        Dim sunOutlineQuery = From sunPts1 In sunPts Order By sunPts1.loc.Lon Ascending, sunPts1.loc.Lat
        For Each sunOutline In sunOutlineQuery
            ptPoly(k).X = sunOutline.loc.Lon
            ptPoly(k).Y = sunOutline.loc.Lat
            k = k + 1
        Next
        'add upper right to outline
        ptPoly(k).X = 180
        ptPoly(k).Y = sunY
        k = k + 1
        'add lower left to outline
        ptPoly(k).X = -180
        ptPoly(k).Y = sunY
        k = k + 1

        ' There are Count + 2 edges, each from slot i to slot i + 1, and the last one closes the
        ' outline.
        For i As Integer = 0 To sunPts.Count + 1

            p1.X = ptPoly(i).X
            p1.Y = ptPoly(i).Y
            p2.X = ptPoly(i + 1).X
            p2.Y = ptPoly(i + 1).Y

            ' Half-open test: an edge counts only if it straddles the point's latitude, with its
            ' lower end included. This keeps a vertex from being counted twice.
            If (p1.Y <= p.Y And p2.Y > p.Y) Or (p1.Y > p.Y And p2.Y <= p.Y) Then
                Dim m As Double = (p.Y - p1.Y) / (p2.Y - p1.Y)

                ' The crossing is counted only if the edge's longitude at this latitude lies east
                ' of the point.
                If p.X < (p1.X + (m * (p2.X - p1.X))) Then
                    j = j + 1

                End If

            End If

        Next

        ' An odd number of crossings means the point is inside.
        If j = 0 Or j Mod 2 = 0 Then

            Return False

        Else

            Return True

        End If

    End Function

    Public Function PointInMap(ByVal pt As visualization.flightview.sunLineCoordinates, ByVal bmWidth As Integer, ByVal bmHeight As Integer) As Boolean
        Dim retValue As Boolean = False
        ' Edges are inclusive, so points lying exactly on the right or bottom border count as on
        ' the map.
        If pt.pt.X >= 0 And pt.pt.X <= bmWidth Then

            If pt.pt.Y >= 0 And pt.pt.Y <= bmHeight Then

                retValue = True

            Else
                retValue = False

            End If

        Else

            retValue = False

        End If
        Return retValue

    End Function

    ''' <summary>
    ''' Says which side pt0 lies beyond: 0 top, 1 left, 2 bottom, 3 right, or -1 when pt0 is within
    ''' the bitmap. The line through pt0 and pt1 settles the corner regions.
    ''' </summary>
    Public Function PtEntryExit(ByVal pt0 As visualization.flightview.sunLineCoordinates, ByVal pt1 As visualization.flightview.sunLineCoordinates, ByVal bmWidth As Integer, ByVal bmHeight As Integer) As Integer

        Dim deltaX As Double
        Dim deltaY As Double
        Dim lineSlope As Double
        Dim b0 As Double
        Dim retValue As Integer = -1
        deltaY = pt0.pt.Y - pt1.pt.Y

        deltaX = pt0.pt.X - pt1.pt.X
        ' Double division, so a vertical pair gives an infinite or NaN slope instead of an error.
        ' In that case the range tests below fail and the side value is used.
        lineSlope = (pt0.pt.Y - pt1.pt.Y) / (pt0.pt.X - pt1.pt.X)
        b0 = pt0.pt.Y - lineSlope * pt0.pt.X
        ' If pt0 lies straight above, below or beside the bitmap, the side is chosen without using
        ' the line.
        If pt0.pt.X >= 0 And pt0.pt.X <= bmWidth And pt0.pt.Y < 0 Then
            'Top of Map
            retValue = 0
        ElseIf pt0.pt.X >= 0 And pt0.pt.X <= bmWidth And pt0.pt.Y > bmHeight Then
            'Bottom Map
            retValue = 2
        ElseIf pt0.pt.Y >= 0 And pt0.pt.Y <= bmHeight And pt0.pt.X < 0 Then
            'Left of Map
            retValue = 1
        ElseIf pt0.pt.Y >= 0 And pt0.pt.Y <= bmHeight And pt0.pt.X > bmWidth Then
            'Right of Map
            retValue = 3
        Else
            If pt0.pt.X < 0 And pt0.pt.Y < 0 Then
                ' This is where the line crosses y = 0. Example: width 100, pt0 (-10, -10), pt1
                ' (10, 30) give slope 2 and b0 = 10, so the crossing is at x = -5, which is
                ' outside, and the result is left (1).
                Dim cValue As Double = (-1 * b0) / lineSlope
                If cValue >= 0 And cValue <= bmWidth Then
                    retValue = 0
                Else
                    retValue = 1
                End If
            ElseIf pt0.pt.X < 0 And pt0.pt.Y > bmHeight Then
                ' This is where the line crosses y = bmHeight. If it falls within the width, the
                ' line enters from the bottom; otherwise it enters from the left.
                Dim bValue As Double = (bmHeight - b0) / lineSlope
                If bValue >= 0 And bValue <= bmWidth Then
                    retValue = 2
                Else
                    retValue = 1

                End If
            ElseIf pt0.pt.X > bmWidth And pt0.pt.Y > bmHeight Then

                Dim bValue As Double = (bmHeight - b0) / lineSlope
                If bValue >= 0 And bValue <= bmWidth Then
                    retValue = 2
                Else
                    retValue = 3
                End If

            ElseIf pt0.pt.X > bmWidth And pt0.pt.Y < 0 Then
                ' For the top-right region, a crossing with y = 0 inside the width means top;
                ' otherwise the result is right.
                Dim aValue As Double = (-1 * b0) / lineSlope
                If aValue >= 0 And aValue <= bmWidth Then
                    retValue = 0
                Else
                    retValue = 3
                End If

            End If

        End If

        Return retValue
    End Function

#End Region

#Region "Find Timezone"
    Private Function find_current_timezone() As visualization.flightview.tz_information

        ' Timezones.raw is read as an 8640 by 4320 grid of 3-byte RGB pixels, 24 per degree. Row 0
        ' is at 90 north, column 0 is at -180, and rows run west to east.
        Dim longDeg As Double = mapCenter.Lon + 180
        Dim latDeg As Double = -mapCenter.Lat + 90
        ' * binds tighter than \, so the product is rounded to a whole number and then
        ' integer-divided. Centre (0, 0) gives column 180 × 8640 \ 360 = 4320 and row 2160.
        Dim pixPerDegLon As Int32 = CInt(longDeg * 8640 \ 360)
        Dim pixPerDegLat As Int32 = CInt(latDeg * 4320 \ 180)
        ' Example: row 2160, column 4320 gives 2160 × 8640 × 3 + 4320 × 3 = 56000160.
        Dim curByteOffset As Int32 = (pixPerDegLat * 8640 * 3) + (pixPerDegLon * 3)
        Dim curRawColor As System.Windows.Media.Color = GetRawColor(curByteOffset)

        ' Only an exact RGB match is accepted, and the first matching entry in tzInfo order is
        ' returned.
        For Each tz As visualization.flightview.tz_information In fvData.tzInfo
            If tz.tzColor.R = curRawColor.R Then
                If tz.tzColor.G = curRawColor.G Then
                    If tz.tzColor.B = curRawColor.B Then
                        Return tz
                    End If
                End If
            End If
        Next

        ' With no match the last entry is used. An empty tzInfo makes Last raise an exception,
        ' which build_backgroundImage's Catch handles.
        Return fvData.tzInfo.Last

    End Function
    ''' <summary>
    ''' Opens the file on every call, reads the three bytes at offset as R, G and B, and closes the
    ''' reader and stream even if the read fails.
    ''' </summary>
    Private Function GetRawColor(ByVal offset As Int32) As System.Windows.Media.Color

        Dim curFilename As String
        Dim curFolder As String
        Dim curColor As System.Windows.Media.Color
        curFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\VelmeVik\utLive"
        curFilename = curFolder & "\Data\Timezones.raw"

        Dim curFileStream As New System.IO.FileStream(curFilename, System.IO.FileMode.Open)
        Dim curReader As New System.IO.BinaryReader(curFileStream)

        Try
            ' An offset at or beyond the end of the file makes ReadByte raise an exception, which
            ' goes to the caller.
            curReader.BaseStream.Seek(offset, System.IO.SeekOrigin.Begin)
            Dim rValue As Byte = curReader.ReadByte
            Dim gValue As Byte = curReader.ReadByte
            Dim bValue As Byte = curReader.ReadByte
            curColor = System.Windows.Media.Color.FromRgb(rValue, gValue, bValue)
        Finally
            curReader.Close()
            curFileStream.Close()
        End Try

        Return curColor

    End Function

#End Region

End Class
