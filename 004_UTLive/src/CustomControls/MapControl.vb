' Renders a world map as a stack of WPF DrawingVisuals: country polygons culled to the visible
' area and zoom level, airport nodes with placed labels, great-circle route curves, and airline
' count balloons. The view model's statistics, selections and drawing resources arrive through
' bindings set up in the constructor, and a change to the bound update trigger either asks the
' parent ZoomControl to frame the selection or forces a full redraw. RedrawMap rebuilds everything
' at once, while the two route-animation entry points draw a base layer into _saveVisuals and let
' DispatcherTimers grow the routes one curve point per tick. Six timers share visualChildren:
' redraws fade in, routes dim down to 0.35 opacity and balloons fade out, each timer restarting
' itself at 25 ms until its target is reached. Positions live in a degree space where x is
' longitude plus 180 and y is 90 minus latitude, scaled by Width / 360 pixels per degree on both
' axes.
Imports System.Windows
Imports System.Windows.Media
Imports DataContainers
Imports DataContainers.drawing_objects
Imports DataContainers.fltinfo
Imports DataContainers.UI
Imports DataContainers.visualization.statistics
Imports System.IO
Imports System.Windows.Shapes
Imports AviationMath
Imports System.Windows.Data

Namespace CustomControls
    Partial Public Class MapControl : Inherits FrameworkElement

        ''' <summary>
        ''' Set by RedrawMap and cleared by both route-animation starts; RedrawMap reads it to
        ''' choose between replacing the children and cross-fading.
        ''' </summary>
        Private hasBeenDrawn As Boolean = False
        ''' <summary>
        ''' Geometry shared by every drawing helper: map centre, size, integer zoom level and
        ''' visible bounds in degrees, refreshed at the start of each redraw before any helper runs.
        ''' </summary>
        Private _mapInfo As New MapInternals

        ''' <summary>
        ''' The only content this element shows: either one finished drawing, or during animations a
        ''' base layer at index 0 with the growing or fading layer at index 1.
        ''' </summary>
        Private ReadOnly visualChildren As VisualCollection
        Private ReadOnly vm As utlive_ViewModel

        Public currentISO As String = String.Empty
        Public minAirportZoom As Double

        ''' <summary>
        ''' Countries-and-airports layer kept at index 0 while a route animation rebuilds the route
        ''' layer above it on every tick.
        ''' </summary>
        Private _saveVisuals As New DrawingVisual
        ''' <summary>
        ''' Cap on the running point count GetRouteGeometry may reach; animations raise it by one
        ''' per tick and RedrawMap sets it to 99999 so routes are drawn whole.
        ''' </summary>
        Private _maxBezier As Integer
        ''' <summary>
        ''' Each timer drives one animation; all are created in the constructor and started or
        ''' restarted through resetAnimationTimer, which also sets the interval in milliseconds.
        ''' </summary>
        Private _AnimateRedrawTimer As Threading.DispatcherTimer
        Private _AnimateAirportRoutesTimer As Threading.DispatcherTimer
        Private _AnimateAirlineRoutesTimer As Threading.DispatcherTimer
        Private _AnimateBalloonsTimer As Threading.DispatcherTimer
        Private _AnimateFadeAirportRoutesTimer As Threading.DispatcherTimer
        Private _AnimateFadeAirlineRoutesTimer As Threading.DispatcherTimer

        ''' <summary>
        ''' True from a route-animation start until its last tick, and cleared again when a fade-in
        ''' finishes; while it is True the update trigger skips its full redraw.
        ''' </summary>
        Private isAnimating As Boolean = False
        ''' <summary>
        ''' Opacity of the drawing fading in at index 1, raised by 0.05 per AnimateRedraw tick.
        ''' </summary>
        Private _currentOpacity As Double = 0

        ''' <summary>
        ''' Rectangles of the labels placed during the current DrawAirports pass; cleared at the
        ''' start of each pass.
        ''' </summary>
        Private ReadOnly txtLocations As New List(Of Rect)
        ''' <summary>
        ''' Pixel rectangles of the countries that intersect the view, rebuilt by
        ''' SetupCountryShapeBounds before balloon placement.
        ''' </summary>
        Private ReadOnly countryBounds As New List(Of Rect)
        ''' <summary>
        ''' Squares of the balloons already placed in the current DrawAirlineBalloons pass.
        ''' </summary>
        Private ReadOnly balloonBounds As New List(Of Rect)

        ''' <summary>
        ''' The bindings need vm, so the resource lookup comes first; FindResource throws if the
        ''' "utlvm" key cannot be resolved. Timers are created stopped with their Tick handlers
        ''' attached, and nothing animates until a draw method restarts one.
        ''' </summary>
        Public Sub New()
            visualChildren = New VisualCollection(Me)

            vm = DirectCast(FindResource("utlvm"), utlive_ViewModel)
            SetupBindings()

            _AnimateAirportRoutesTimer = New Threading.DispatcherTimer
            AddHandler _AnimateAirportRoutesTimer.Tick, AddressOf AnimateAirportRoutes
            _AnimateAirlineRoutesTimer = New Threading.DispatcherTimer
            AddHandler _AnimateAirlineRoutesTimer.Tick, AddressOf AnimateAirlineRoutes
            _AnimateBalloonsTimer = New Threading.DispatcherTimer
            AddHandler _AnimateBalloonsTimer.Tick, AddressOf AnimateBalloons
            _AnimateRedrawTimer = New Threading.DispatcherTimer
            AddHandler _AnimateRedrawTimer.Tick, AddressOf AnimateRedraw
            _AnimateFadeAirlineRoutesTimer = New Threading.DispatcherTimer
            AddHandler _AnimateFadeAirlineRoutesTimer.Tick, AddressOf AnimateFadeAirlineRoutes
            _AnimateFadeAirportRoutesTimer = New Threading.DispatcherTimer
            AddHandler _AnimateFadeAirportRoutesTimer.Tick, AddressOf AnimateFadeAirportRoutes
        End Sub

        ''' <summary>
        ''' Draws nothing itself; everything visible comes from the DrawingVisuals held in
        ''' visualChildren.
        ''' </summary>
        Protected Overrides Sub OnRender(dc As DrawingContext)
        End Sub

        'These two overrides are needed when using a DrawingVisual.
        Protected Overrides ReadOnly Property VisualChildrenCount() As Integer
            Get
                Return visualChildren.Count
            End Get
        End Property

        ''' <summary>
        ''' WPF walks the visual tree through these two members, so visualChildren must stay the
        ''' single source of children; an index outside 0 to Count - 1 throws.
        ''' </summary>
        Protected Overrides Function GetVisualChild(index As Integer) As Visual
            If index < 0 OrElse index >= visualChildren.Count Then
                Throw New ArgumentOutOfRangeException("index")
            End If

            Return visualChildren(index)
        End Function

#Region "Setup"
        ''' <summary>
        ''' Every path starts at the view model instance. Data, selections and modes flow in one
        ''' way, while brushes and pens are two-way. Binding the update trigger is what lets each
        ''' statistics refresh reach this control through its change callback.
        ''' </summary>
        Private Sub SetupBindings()
            SetSingleBinding(vm, "stats.country_poly", DataSourceProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.selectedAirport", SelectedAirportProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.selectedAirline", SelectedAirlineProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.selectedCountry", SelectedCountryProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.stats", StatsProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.mapMode", mapModeProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.dataMode", dataModeProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.statsUpdated", updateTriggerProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.isUpdating", isUpdatingProperty, BindingMode.OneWay)

            ' Being two-way, values set on these properties of the control flow back to the view
            ' model.
            SetSingleBinding(vm, "var.utlBrushes", vBrushesProperty, BindingMode.TwoWay)
            SetSingleBinding(vm, "var.utlPens", vPensProperty, BindingMode.TwoWay)
            SetSingleBinding(vm, "var", VarsProperty, BindingMode.Default)

            SetSingleBinding(vm, "ui.curLang", curLangProperty, BindingMode.OneWay)
        End Sub

        ''' <summary>
        ''' Uses the view model as an explicit Source, so the binding works without a DataContext;
        ''' the PropertyChanged trigger only matters for the two-way bindings writing back.
        ''' </summary>
        Private Sub SetSingleBinding(ViewModel As utlive_ViewModel, bindingPath As String, dp As DependencyProperty, mode As BindingMode)
            Dim myBinding As New Binding
            myBinding.Source = ViewModel
            myBinding.Path = New PropertyPath(bindingPath)
            myBinding.Mode = mode
            myBinding.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
            BindingOperations.SetBinding(Me, dp, myBinding)
        End Sub
#End Region

        ''' <summary>
        ''' Frames the selected airport and all its destinations: builds their longitude and
        ''' latitude bounding box and hands its width, height and top-left corner in degree space to
        ''' the parent ZoomControl. The 999 and -999 starting values let the first coordinate win
        ''' each min and max; the airport itself is always included, so the box is never left at
        ''' those values.
        ''' </summary>
        Public Sub SizeAndPlaceSelectedAirport()
            If SelectedAirport Is Nothing Then Return
            Dim minLon As Double = 999
            Dim maxLon As Double = -999
            Dim minLat As Double = 999
            Dim maxLat As Double = -999

            For Each airport As airport_information In SelectedAirport.Dest
                minLon = Math.Min(minLon, airport.loc.Lon)
                maxLon = Math.Max(maxLon, airport.loc.Lon)
                minLat = Math.Min(minLat, airport.loc.Lat)
                maxLat = Math.Max(maxLat, airport.loc.Lat)
            Next
            minLon = Math.Min(minLon, SelectedAirport.loc.Lon)
            maxLon = Math.Max(maxLon, SelectedAirport.loc.Lon)
            minLat = Math.Min(minLat, SelectedAirport.loc.Lat)
            maxLat = Math.Max(maxLat, SelectedAirport.loc.Lat)

            ' Example: longitudes -10 to 20 and latitudes 40 to 55 give width 30, height 15, left
            ' 170 and top 35.
            Dim width As Double = Math.Abs(maxLon - minLon)
            Dim height As Double = Math.Abs(maxLat - minLat)
            ' Converts the corner to degree space, x = lon + 180 and y = 90 - lat, so the
            ' northernmost latitude becomes the top edge.
            minLon += 180
            maxLat = (-maxLat) + 90

            ' Nothing is resized unless the direct parent is a ZoomControl.
            Dim myZoomControl As ZoomControl = TryCast(Parent, ZoomControl)
            If myZoomControl IsNot Nothing Then myZoomControl.ResizeForAirport(width, height, minLon, maxLat)
        End Sub

        ''' <summary>
        ''' Same framing as for an airport, but over both ends of every route in Stats.RoutesList;
        ''' SelectedAirline only gates the call and contributes no coordinates. With an empty list
        ''' the 999 and -999 values remain, giving width and height 1998.
        ''' </summary>
        Public Sub SizeAndPlaceSelectedAirline()
            If SelectedAirline Is Nothing Then Return
            Dim minLon As Double = 999
            Dim maxLon As Double = -999
            Dim minLat As Double = 999
            Dim maxLat As Double = -999

            For Each rte As route In Stats.RoutesList
                minLon = Math.Min(minLon, rte.dep.loc.Lon)
                maxLon = Math.Max(maxLon, rte.dep.loc.Lon)
                minLat = Math.Min(minLat, rte.dep.loc.Lat)
                maxLat = Math.Max(maxLat, rte.dep.loc.Lat)
                minLon = Math.Min(minLon, rte.arr.loc.Lon)
                maxLon = Math.Max(maxLon, rte.arr.loc.Lon)
                minLat = Math.Min(minLat, rte.arr.loc.Lat)
                maxLat = Math.Max(maxLat, rte.arr.loc.Lat)
            Next

            Dim width As Double = Math.Abs(maxLon - minLon)
            Dim height As Double = Math.Abs(maxLat - minLat)
            minLon += 180
            maxLat = (-maxLat) + 90

            Dim myZoomControl As ZoomControl = TryCast(Parent, ZoomControl)
            If myZoomControl IsNot Nothing Then myZoomControl.ResizeForAirline(width, height, minLon, maxLat)
        End Sub

        ''' <summary>
        ''' Stopping, setting Interval and starting again restarts the countdown, so the next Tick
        ''' comes newInterval milliseconds after this call and a running timer is pushed back rather
        ''' than doubled. A Nothing timer is ignored.
        ''' </summary>
        Private Sub resetAnimationTimer(newInterval As Long, ByRef t As Threading.DispatcherTimer)
            If t IsNot Nothing Then
                t.Stop()
                t.Interval = New TimeSpan(0, 0, 0, 0, CInt(newInterval))
                t.Start()
            End If
        End Sub

        ''' <summary>
        ''' Tick handler for the airport route animation: each tick allows one more curve point,
        ''' redraws all routes from scratch into a fresh visual and puts it above the saved base
        ''' layer. DrawAirportRoutes clears isComplete when any route was cut short, so the
        ''' animation ends on the first tick where every route reaches its destination, and the
        ''' route fade is then scheduled 1.5 s later.
        ''' </summary>
        Private Sub AnimateAirportRoutes()
            Dim startVisuals As New DrawingVisual
            If _AnimateAirportRoutesTimer Is Nothing Then
                Return
            End If
            _maxBezier = _maxBezier + 1
            Dim isComplete As Boolean = True
            Dim drawing As DrawingVisual = DrawAirportRoutes(isComplete)
            If drawing IsNot Nothing Then startVisuals.Children.Add(drawing)
            If isComplete = True Then
                isAnimating = False
                _AnimateAirportRoutesTimer.Stop()
                resetAnimationTimer(1500, _AnimateFadeAirportRoutesTimer)
            End If
            ' Replacing both children each tick discards the previous partial routes instead of
            ' stacking them.
            visualChildren.Clear()
            visualChildren.Add(_saveVisuals)
            visualChildren.Add(startVisuals)
        End Sub

        ''' <summary>
        ''' Mirror of AnimateAirportRoutes for the airline's routes, using DrawAirlineRoutes and the
        ''' airline fade timer.
        ''' </summary>
        Private Sub AnimateAirlineRoutes()
            Dim startVisuals As New DrawingVisual
            If _AnimateAirlineRoutesTimer Is Nothing Then
                Return
            End If
            _maxBezier = _maxBezier + 1
            Dim isComplete As Boolean = True
            Dim drawing As DrawingVisual = DrawAirlineRoutes(isComplete)
            If drawing IsNot Nothing Then startVisuals.Children.Add(drawing)
            If isComplete = True Then
                isAnimating = False
                _AnimateAirlineRoutesTimer.Stop()
                resetAnimationTimer(1500, _AnimateFadeAirlineRoutesTimer)
            End If
            visualChildren.Clear()
            visualChildren.Add(_saveVisuals)
            visualChildren.Add(startVisuals)
        End Sub

        ''' <summary>
        ''' Looks only at direct children of each top-level DrawingVisual, which is where the
        ''' container from DrawAirlineBalloons sits in a RedrawMap drawing; fading that container
        ''' also fades the balloons and leader lines inside it. Each tick lowers opacity by 0.05 and
        ''' restarts the timer at 25 ms, so a container at 1 reaches 0 after about 20 ticks.
        ''' </summary>
        Private Sub AnimateBalloons()
            Dim targetedAirlineBalloon As New DrawingVisualAirlineBalloon
            For Each newWayPoint As Visual In visualChildren
                Dim DV As DrawingVisual = TryCast(newWayPoint, DrawingVisual)
                If DV IsNot Nothing Then
                    For Each newWayPointDrawingVisual As DrawingVisualAirlineBalloon In DV.Children.OfType(Of DrawingVisualAirlineBalloon)()
                        targetedAirlineBalloon = newWayPointDrawingVisual
                        If targetedAirlineBalloon.Opacity > 0 Then
                            Dim nextOpacity As Double = targetedAirlineBalloon.Opacity - 0.05
                            targetedAirlineBalloon.Opacity = Math.Max(0, nextOpacity)
                            ' The timer stops once a container reaches 0; with one balloon
                            ' container per drawing this ends the fade.
                            If nextOpacity <= 0 Then
                                _AnimateBalloonsTimer.Stop()
                            Else
                                resetAnimationTimer(25, _AnimateBalloonsTimer)
                            End If
                        Else
                            _AnimateBalloonsTimer.Stop()
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Dims each airline route visual that is a direct child of a top-level DrawingVisual by
        ''' 0.05 per tick and holds it at 0.35 so routes remain faintly visible. From opacity 1 it
        ''' takes 13 ticks to reach 1 - 13 × 0.05 = 0.35, after which the timer stops.
        ''' </summary>
        Private Sub AnimateFadeAirlineRoutes()
            Dim targetedRoute As New DrawingVisualAirlineRoute
            For Each newWayPoint As Visual In visualChildren
                Dim DV As DrawingVisual = TryCast(newWayPoint, DrawingVisual)
                If DV IsNot Nothing Then
                    For Each newWayPointDrawingVisual As DrawingVisualAirlineRoute In DV.Children.OfType(Of DrawingVisualAirlineRoute)()
                        targetedRoute = newWayPointDrawingVisual
                        Dim nextOpacity As Double = targetedRoute.Opacity - 0.05
                        targetedRoute.Opacity = Math.Max(0.35, nextOpacity)
                        If nextOpacity <= 0.35 Then
                            _AnimateFadeAirlineRoutesTimer.Stop()
                        Else
                            resetAnimationTimer(25, _AnimateFadeAirlineRoutesTimer)
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Same dimming as AnimateFadeAirportRoutes' airline counterpart, applied to airport route
        ''' visuals with the same 0.35 floor.
        ''' </summary>
        Private Sub AnimateFadeAirportRoutes()
            Dim targetedRoute As New DrawingVisualAirportRoute
            For Each newWayPoint As Visual In visualChildren
                Dim DV As DrawingVisual = TryCast(newWayPoint, DrawingVisual)
                If DV IsNot Nothing Then
                    For Each newWayPointDrawingVisual As DrawingVisualAirportRoute In DV.Children.OfType(Of DrawingVisualAirportRoute)()
                        targetedRoute = newWayPointDrawingVisual
                        Dim nextOpacity As Double = targetedRoute.Opacity - 0.05
                        targetedRoute.Opacity = Math.Max(0.35, nextOpacity)
                        If nextOpacity <= 0.35 Then
                            _AnimateFadeAirportRoutesTimer.Stop()
                        Else
                            resetAnimationTimer(25, _AnimateFadeAirportRoutesTimer)
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Fades in the new drawing that RedrawMap placed at index 1 above the old one. Each 25 ms
        ''' tick adds 0.05, so about 20 ticks; Math.Min clamps the sum at 1 so the equality test is
        ''' reached even with floating-point drift.
        ''' </summary>
        Private Sub AnimateRedraw()
            Dim isReady As Boolean = False
            If visualChildren.Count > 1 Then
                ' Index 1 is the drawing RedrawMap added; index 0 is the one being covered.
                Dim drawing As DrawingVisual = TryCast(visualChildren(1), DrawingVisual)
                _currentOpacity = Math.Min(1, _currentOpacity + 0.05)
                drawing.Opacity = _currentOpacity

                If _currentOpacity = 1 Then
                    isReady = True
                    isAnimating = False
                    _AnimateRedrawTimer.Stop()
                    ' Once the fade-in ends, the route and balloon fades are scheduled exactly as
                    ' after an immediate draw.
                    resetAnimationTimer(1500, _AnimateFadeAirlineRoutesTimer)
                    resetAnimationTimer(1500, _AnimateFadeAirportRoutesTimer)
                    resetAnimationTimer(3000, _AnimateBalloonsTimer)
                End If

                ' Once fully opaque, the old drawing underneath is dropped and the new one becomes
                ' the only child, so later fades see a single drawing.
                If isReady Then
                    visualChildren.Clear()
                    visualChildren.Add(drawing)
                End If
            End If
        End Sub

#Region "Drawing Actions"
        ''' <summary>
        ''' Rebuilds the whole map in one pass: countries always, then, unless statistics are
        ''' updating, airports, the routes for the current dataMode drawn to completion, and airline
        ''' balloons. Children are added back to front, so balloons end up on top. Nothing happens
        ''' while the control has no laid-out size.
        ''' </summary>
        Public Sub RedrawMap(drawType As redrawType)
            Dim drawing As New DrawingVisual
            If DrawSizeValid() Then
                ' _mapInfo must be refreshed before any helper runs, since ConvertToPoint and the
                ' culling tests read it.
                _mapInfo.MidX = Width / 2
                _mapInfo.MidY = Height / 2
                _mapInfo.Width = Width
                _mapInfo.Height = Height

                ' IntZoom is the base-2 log of ContentScale rounded by CInt: a scale of 8 gives 3.
                ' Polygon parts and points whose Zoom is at or below it are drawn, so higher zoom
                ' shows more outline detail.
                _mapInfo.IntZoom = CInt(Math.Log(ContentScale, 2))
                ' Visible area in degree space, read by CreateCountryPolygons, DrawPart and
                ' SetupCountryShapeBounds for culling.
                _mapInfo.Bounds = GetScreenBounds()

                drawing.Children.Add(CreateCountryPolygons())

                If Not isUpdating Then
                    drawing.Children.Add(DrawAirports())
                    Select Case dataMode
                        Case DataType.airport_route
                            ' A cap far above any route's point count lets GetRouteGeometry finish
                            ' every curve, so the completion flag passed here is a throwaway.
                            _maxBezier = 99999
                            drawing.Children.Add(DrawAirportRoutes(True))
                        Case DataType.airline_route
                            _maxBezier = 99999
                            drawing.Children.Add(DrawAirlineRoutes(True))
                    End Select

                    drawing.Children.Add(DrawAirlineBalloons)
                End If


                ' A full draw, or the first draw after a route animation, replaces the children at
                ' once. Otherwise the new drawing goes on top of the old one at opacity 0 for
                ' AnimateRedraw to fade in, replacing any drawing still fading in.
                If drawType = redrawType.fullDraw Or hasBeenDrawn = False Then
                    visualChildren.Clear()
                    visualChildren.Add(drawing)
                    ' After an immediate draw, routes start dimming after 1.5 s and balloons start
                    ' fading after 3 s.
                    resetAnimationTimer(1500, _AnimateFadeAirlineRoutesTimer)
                    resetAnimationTimer(1500, _AnimateFadeAirportRoutesTimer)
                    resetAnimationTimer(3000, _AnimateBalloonsTimer)
                Else
                    _currentOpacity = 0
                    drawing.Opacity = _currentOpacity
                    resetAnimationTimer(25, _AnimateRedrawTimer)
                    If visualChildren.Count > 1 Then visualChildren.RemoveRange(1, visualChildren.Count - 1)
                    visualChildren.Add(drawing)
                End If

                ' Set only after a draw with a valid size, so an early call with zero size leaves
                ' the next draw immediate.
                hasBeenDrawn = True
            End If
        End Sub

        ''' <summary>
        ''' Starts the airport route animation: draws the countries-and-airports base layer, shows
        ''' it alone and keeps it in _saveVisuals, then starts the route timer at 50 ms with a cap
        ''' of one point. The first tick raises the cap to 2 and each later tick extends every route
        ''' by one point. Does nothing while statistics are updating or the control has no size.
        ''' </summary>
        Public Sub RedrawMapAirportRouteAnimation()
            Dim drawing As New DrawingVisual
            If DrawSizeValid() And isUpdating = False Then
                _mapInfo.MidX = Width / 2
                _mapInfo.MidY = Height / 2
                _mapInfo.Width = Width
                _mapInfo.Height = Height

                _mapInfo.IntZoom = CInt(Math.Log(ContentScale, 2))
                _mapInfo.Bounds = GetScreenBounds()

                drawing.Children.Add(CreateCountryPolygons())
                drawing.Children.Add(DrawAirports())

                If drawing IsNot Nothing Then
                    visualChildren.Clear()
                    visualChildren.Add(drawing)
                    _saveVisuals = drawing
                End If

                _maxBezier = 1
                isAnimating = True
                resetAnimationTimer(50, _AnimateAirportRoutesTimer)
                hasBeenDrawn = False
            End If
        End Sub

        ''' <summary>
        ''' Same start as the airport version, but driving _AnimateAirlineRoutesTimer and so
        ''' AnimateAirlineRoutes.
        ''' </summary>
        Public Sub RedrawMapForAirlineRouteAnimation()
            Dim drawing As New DrawingVisual
            If DrawSizeValid() And isUpdating = False Then
                _mapInfo.MidX = Width / 2
                _mapInfo.MidY = Height / 2
                _mapInfo.Width = Width
                _mapInfo.Height = Height

                _mapInfo.IntZoom = CInt(Math.Log(ContentScale, 2))
                _mapInfo.Bounds = GetScreenBounds()

                drawing.Children.Add(CreateCountryPolygons())
                drawing.Children.Add(DrawAirports())

                If drawing IsNot Nothing Then
                    visualChildren.Clear()
                    visualChildren.Add(drawing)
                    _saveVisuals = drawing
                End If

                _maxBezier = 1
                isAnimating = True
                resetAnimationTimer(50, _AnimateAirlineRoutesTimer)
                hasBeenDrawn = False
            End If
        End Sub

        ''' <summary>
        ''' Returns an empty visual when no shapes are bound. Regions are culled by their overall
        ''' bounds first, then DrawPart culls each part, so an off-screen country costs one
        ''' rectangle test. The international-destination flag is computed once per region and
        ''' shared by its parts.
        ''' </summary>
        Private Function CreateCountryPolygons() As DrawingVisual
            Dim drawing As New DrawingVisual
            If DataSource Is Nothing Then Return drawing

            For Each region As ShapeMapData In DataSource
                If _mapInfo.Bounds.IntersectsWith(region.Info.Bounds) Then
                    Dim isIntl As Boolean = isInternationalDestination(region.Info.Code)
                    For Each polygon As PartMapData In region.Parts
                        Dim d As DrawingVisualCountry = DrawPart(polygon, isIntl, region.Info)
                        If d IsNot Nothing Then drawing.Children.Add(d)
                    Next
                End If
            Next
            Return drawing
        End Function

        ''' <summary>
        ''' Builds one closed, filled polygon for a part if the part's Zoom is within IntZoom and
        ''' its bounds touch the visible area; otherwise returns Nothing and the caller skips it.
        ''' The first point always starts the figure, while later points are kept only if their own
        ''' Zoom is within IntZoom, thinning outlines at low zoom.
        ''' </summary>
        Private Function DrawPart(ByRef part As PartMapData, isIntl As Boolean, info As SelectedCountryData) As DrawingVisualCountry
            If part.Zoom <= _mapInfo.IntZoom Then
                If _mapInfo.Bounds.IntersectsWith(part.Bounds) Then
                    Dim geometry As New StreamGeometry

                    Using Ctx As StreamGeometryContext = geometry.Open()
                        ' The first point is read unconditionally, so every part needs at least
                        ' one point.
                        Ctx.BeginFigure(ConvertToPoint(part.Points(0).loc.Lat, part.Points(0).loc.Lon), True, True)
                        Dim pointList As New List(Of Point)

                        For i = 1 To part.Points.Count - 1
                            If part.Points(i).Zoom <= _mapInfo.IntZoom Then
                                pointList.Add(ConvertToPoint(part.Points(i).loc.Lat, part.Points(i).loc.Lon))
                            End If
                        Next
                        ' When no later point passes the zoom test the list is empty and the
                        ' figure holds only its start point.
                        Ctx.PolyLineTo(pointList, True, False)
                    End Using
                    ' Freezing makes the geometry immutable before it is drawn.
                    geometry.Freeze()

                    Dim balloonDV As New DrawingVisualCountry With {.info = info}

                    ' Fill precedence is selected, then highlighted for an international
                    ' destination, then normal. In airline_route mode the selection follows
                    ' SelectedAirline.iso, otherwise SelectedCountry.Code, so whichever applies
                    ' must be set.
                    Dim airportNode As SolidColorBrush = vBrushes.stats.normal

                    Select Case dataMode
                        Case DataType.airline_route
                            If info.Code = SelectedAirline.iso Then
                                airportNode = vBrushes.stats.selected
                            ElseIf isIntl Then
                                airportNode = vBrushes.stats.highlighted
                            End If
                        Case Else
                            If info.Code = SelectedCountry.Code Then
                                airportNode = vBrushes.stats.selected
                            ElseIf isIntl Then
                                airportNode = vBrushes.stats.highlighted
                            End If
                    End Select

                    ' The country info stored on the visual lets code holding the visual read
                    ' which country it draws.
                    Using ctx As DrawingContext = balloonDV.RenderOpen
                        ctx.DrawGeometry(airportNode, vPens.stats.Outline, geometry)
                    End Using

                    Return balloonDV
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Draws all airport nodes first and all labels second, so every label is a later child and
        ''' renders above every node. In airport_route mode the list is the selected airport's
        ''' destinations, with the selected airport skipped in both loops and drawn last so its node
        ''' and label come after all others; otherwise it is every airport in Stats.AirportList.
        ''' </summary>
        Private Function DrawAirports() As DrawingVisual
            Dim drawing As New DrawingVisual
            ' Label placement starts afresh on each pass.
            txtLocations.Clear()

            ' Only the arm for the current dataMode is evaluated, so only the list it reads must
            ' be set.
            Dim targetAirportList As List(Of airport_information) = If(dataMode = DataType.airport_route, SelectedAirport.Dest, Stats.AirportList)

            'draw the initial airports
            For Each airport As airport_information In targetAirportList
                If dataMode = DataType.airport_route AndAlso airport.icao = SelectedAirport.icao Then
                    Continue For
                End If

                Dim toDA As DrawingVisualAirport = DrawAirport(airport, airport.loc)
                If toDA IsNot Nothing Then drawing.Children.Add(toDA)
            Next

            'draw the airport labels
            For Each airport As airport_information In targetAirportList
                If dataMode = DataType.airport_route AndAlso airport.icao = SelectedAirport.icao Then
                    Continue For
                End If

                Dim dal As DrawingVisual = DrawAirportLabel(airport, airport.loc)
                If dal IsNot Nothing Then drawing.Children.Add(dal)
            Next

            If dataMode = DataType.airport_route Then
                Dim toSAP As DrawingVisualAirport = DrawAirport(SelectedAirport, SelectedAirport.loc)
                If toSAP IsNot Nothing Then drawing.Children.Add(toSAP)
                Dim dsal As DrawingVisual = DrawAirportLabel(SelectedAirport, SelectedAirport.loc)
                If dsal IsNot Nothing Then drawing.Children.Add(dsal)
            End If

            Return drawing
        End Function

        ''' <summary>
        ''' Draws one airport as a circle whose radius depends on ContentScale and isLarge: above 4
        ''' it is 4.5 for large and 2.5 for small, at 4 it is 2.5 and 1, at 2 it is 1.5 and 0.75,
        ''' and at any other scale, such as 1 or 3, it is 1 and 0.5. Airports with hasIntl set are
        ''' blue, the rest green. The info and location stay on the visual for later lookup.
        ''' </summary>
        Private Function DrawAirport(info As airport_information, loc As Location) As DrawingVisualAirport
            Dim airportDV As New DrawingVisualAirport With {.info = info, .loc = loc}

            Dim myCenterPoint As Point = ConvertToPoint(loc.Lat, loc.Lon)

            Dim largeAirportNode As Double = IIf(ContentScale > 4, 4.5, IIf(ContentScale = 4, 2.5, IIf(ContentScale = 2, 1.5, 1)))
            Dim smallAirportNode As Double = IIf(ContentScale > 4, 2.5, IIf(ContentScale = 4, 1, IIf(ContentScale = 2, 0.75, 0.5)))

            Dim airportPen As Pen = IIf(info.hasIntl, vPens.stats.Blue15, vPens.stats.Green15)
            Dim airportBrush As Brush = IIf(info.hasIntl, vBrushes.stats.blue_very_light, vBrushes.stats.green_very_light)
            Dim nodeSize As Double = IIf(info.isLarge, largeAirportNode, smallAirportNode)

            Using ctx As DrawingContext = airportDV.RenderOpen
                ctx.DrawEllipse(airportBrush, airportPen, myCenterPoint, nodeSize, nodeSize)
            End Using

            Return airportDV
        End Function

        ''' <summary>
        ''' toTry holds two candidates: index 0 is the ICAO code alone and index 1 adds the name on
        ''' a second line. MaxLabelTest picks the richest allowed index and the loops try from there
        ''' down to 0, each in eight positions numbered 0 to 7. A result of -1 skips the loops and
        ''' returns an empty visual, as does a label that fits nowhere.
        ''' </summary>
        Private Function DrawAirportLabel(info As airport_information, loc As Location) As DrawingVisual
            Dim mainDrawing As New DrawingVisual

            Dim myCenterPoint As Point = ConvertToPoint(loc.Lat, loc.Lon)
            Dim toTry As New List(Of String)
            toTry.Add(info.icao)
            toTry.Add(info.icao & vbCrLf & info.name)

            Dim maxVal As Integer = MaxLabelTest(info)
            For iMax As Integer = maxVal To 0 Step -1
                Dim myText As New drawing_objects.FormattedTextObject(toTry(iMax), Vars.NormalTypeFace, 9, vBrushes.stats.text_light)
                For i = 0 To 7
                    Dim r As Rect = CanDrawText(myCenterPoint, myText, i)
                    ' An empty Rect from CanDrawText means the text does not fit at that position;
                    ' the first non-empty one is recorded and used.
                    If Not r = New Rect Then
                        txtLocations.Add(r)
                        Using ctx As DrawingContext = mainDrawing.RenderOpen
                            ctx.DrawText(myText, New Point(r.Left, r.Top))
                        End Using
                        Return mainDrawing
                    End If
                Next
            Next

            Return mainDrawing
        End Function

        ''' <summary>
        ''' Places one count balloon per airline grouping that has more airlines than a
        ''' zoom-dependent minimum: more than 2 at scale 1, more than 1 at scale 2, and at least one
        ''' otherwise. Placement is greedy in list order, each balloon's square being added to
        ''' balloonBounds before the next grouping is tried. Leader lines are drawn as the
        ''' container's own content and balloons as child visuals, so balloons render above the
        ''' lines.
        ''' </summary>
        Private Function DrawAirlineBalloons() As DrawingVisualAirlineBalloon
            Dim mainDrawing As New DrawingVisualAirlineBalloon
            ' countryBounds and balloonBounds must be rebuilt before any LocationSpot call in this
            ' pass; SetupCountryShapeBounds requires DataSource to be non-null.
            SetupCountryShapeBounds()
            balloonBounds.Clear()
            Dim drawList As New List(Of BalloonDrawingInformation)
            Dim airlineMin As Integer = CInt(IIf(ContentScale = 1, 2, IIf(ContentScale = 2, 1, 0)))

            ' Iterates a snapshot list made by ToList.
            For Each airlineGrouping As airline_location_information In Stats.AirlineLocations.ToList
                If airlineGrouping.Airline IsNot Nothing AndAlso airlineGrouping.Airline.Count > airlineMin Then
                    ' Radius grows with the airline count, 9 plus a quarter of it, capped at 20:
                    ' four airlines give 10, twelve give 12, and 44 or more give 20.
                    Dim balloonSize = Math.Min(9 + (airlineGrouping.Airline.Count / 4), 20)
                    ' CPoint holds longitude in X and latitude in Y, as the argument order shows.
                    Dim centerPoint As Point = ConvertToPoint(airlineGrouping.CPoint.Y, airlineGrouping.CPoint.X)
                    Dim myBounds As Rect = CreateXYBoundRectangle(airlineGrouping.OwnBounds)
                    Dim pointToStartDraw As Point = LocationSpot(centerPoint, balloonSize, myBounds)
                    ' LocationSpot returns the default Point (0, 0) when no spot is found, and
                    ' such groupings get no balloon.
                    If pointToStartDraw <> New Point Then
                        ' Square of side 2r centred on the chosen spot, used for the following
                        ' placements.
                        Dim myNewRec As New Rect(pointToStartDraw.X - balloonSize, pointToStartDraw.Y - balloonSize, balloonSize * 2, balloonSize * 2)
                        balloonBounds.Add(myNewRec)
                        Dim nBalloon As New BalloonDrawingInformation With {.iPoint = centerPoint, .ePoint = pointToStartDraw, .radius = balloonSize, .airlines = airlineGrouping.Airline}
                        drawList.Add(nBalloon)
                    End If
                End If
            Next

            Using ctx As DrawingContext = mainDrawing.RenderOpen
                For Each myBalloon As BalloonDrawingInformation In drawList
                    ctx.DrawLine(vPens.stats.DarkBlue10, myBalloon.iPoint, myBalloon.ePoint)
                Next
            End Using

            For Each myBalloon As BalloonDrawingInformation In drawList
                Dim myBalloonDV As DrawingVisualAirlineBalloon = DrawBalloon(myBalloon)
                If myBalloonDV IsNot Nothing Then mainDrawing.Children.Add(myBalloonDV)
            Next

            Return mainDrawing
        End Function

        ''' <summary>
        ''' Draws a filled circle with a 2-pixel white rim and the airline count centred inside in
        ''' white. The font size equals the radius so the number scales with the balloon, and
        ''' centring subtracts half the text width and height from the balloon centre.
        ''' </summary>
        Private Function DrawBalloon(b As BalloonDrawingInformation) As DrawingVisualAirlineBalloon
            Dim balloonDV As New DrawingVisualAirlineBalloon With {.airline = b.airlines}
            Dim airlineBrush As Brush = vBrushes.stats.blue_dark

            Using dc As DrawingContext = balloonDV.RenderOpen
                dc.DrawEllipse(airlineBrush, New Pen(Brushes.White, 2), b.ePoint, b.radius, b.radius)
                Dim myText As String = b.airlines.Count.ToString
                Dim formattedText As New FormattedTextObject(myText, Vars.SemiBoldTypeFace, b.radius, Brushes.White)
                Dim xVal As Double = formattedText.wid / 2
                Dim yVal As Double = formattedText.Height / 2
                dc.DrawText(formattedText, New Point(b.ePoint.X - xVal, b.ePoint.Y - yVal))
            End Using

            Return balloonDV
        End Function

        ''' <summary>
        ''' Draws a curve from the selected airport to each destination, green when both share an
        ''' iso value and blue otherwise, all into one visual. Pairs more than 180 degrees of
        ''' longitude apart are split where the great circle crosses the ±180 meridian so neither
        ''' half stretches across the whole map. isDrawingCompleted is only ever cleared, through
        ''' GetRouteGeometry, when some curve was cut short by _maxBezier.
        ''' </summary>
        Private Function DrawAirportRoutes(ByRef isDrawingCompleted As Boolean) As DrawingVisualAirportRoute
            Dim routeDV As New DrawingVisualAirportRoute

            Using ctx As DrawingContext = routeDV.RenderOpen
                For Each airport As airport_information In SelectedAirport.Dest
                    Dim pen As Pen = IIf(airport.iso = SelectedAirport.iso, vPens.stats.Green05, vPens.stats.Blue05)

                    ' Example: a departure at 170 and destination at -170 differ by 340, so the
                    ' departure half runs to +180 and the arrival half starts from -180 at the
                    ' crossing latitude.
                    If Math.Abs(SelectedAirport.loc.Lon - airport.loc.Lon) > 180 Then
                        Dim dateLineCrossPoint As Double = AviationMath.AviationMath.DateLineCrossing(SelectedAirport.loc.Lat, SelectedAirport.loc.Lon, airport.loc.Lat, airport.loc.Lon)
                        Dim midPoint As New AviationMath.Location With {.Lat = dateLineCrossPoint, .Lon = 180}

                        If SelectedAirport.loc.Lon < 0 Then
                            ' intCount carries the first half's point count into the second, so
                            ' during animation the second half only grows once the first has
                            ' reached the meridian.
                            Dim intCount As Integer = 0
                            midPoint.Lon = -180
                            Dim leftStreamGeometry As StreamGeometry = GetRouteGeometry(SelectedAirport.loc, midPoint, isDrawingCompleted, intCount)
                            If leftStreamGeometry IsNot Nothing Then ctx.DrawGeometry(Nothing, pen, leftStreamGeometry)
                            midPoint.Lon = 180

                            Dim rightStreamGeometry As StreamGeometry = GetRouteGeometry(midPoint, airport.loc, isDrawingCompleted, intCount)
                            If rightStreamGeometry IsNot Nothing Then ctx.DrawGeometry(Nothing, pen, rightStreamGeometry)
                        Else
                            Dim intCount As Integer = 0

                            midPoint.Lon = 180
                            Dim leftStreamGeometry As StreamGeometry = GetRouteGeometry(SelectedAirport.loc, midPoint, isDrawingCompleted, intCount)
                            If leftStreamGeometry IsNot Nothing Then ctx.DrawGeometry(Nothing, pen, leftStreamGeometry)
                            midPoint.Lon = -180

                            Dim rightStreamGeometry As StreamGeometry = GetRouteGeometry(midPoint, airport.loc, isDrawingCompleted, intCount)
                            If rightStreamGeometry IsNot Nothing Then ctx.DrawGeometry(Nothing, pen, rightStreamGeometry)
                        End If
                    Else
                        Dim streamGeometry As StreamGeometry = GetRouteGeometry(SelectedAirport.loc, airport.loc, isDrawingCompleted, 0)
                        If streamGeometry IsNot Nothing Then ctx.DrawGeometry(Nothing, pen, streamGeometry)
                    End If
                Next
            End Using
            Return routeDV
        End Function

        ''' <summary>
        ''' Same curve drawing as DrawAirportRoutes, but over every route in Stats.RoutesList,
        ''' coloured by whether departure and arrival share an iso value. Airport nodes for
        ''' Stats.AirportList are added as child visuals of the route visual, so they render above
        ''' the lines and dim with them.
        ''' </summary>
        Private Function DrawAirlineRoutes(ByRef isDrawingCompleted As Boolean) As DrawingVisualAirlineRoute
            Dim routeDV As New DrawingVisualAirlineRoute

            Using ctx As DrawingContext = routeDV.RenderOpen
                For Each airport As airport_information In Stats.AirportList
                    routeDV.Children.Add(DrawAirport(airport, airport.loc))
                Next

                For Each route As route In Stats.RoutesList
                    Dim pen As Pen = IIf(route.dep.iso = route.arr.iso, vPens.stats.Green05, vPens.stats.Blue05)

                    If Math.Abs(route.dep.loc.Lon - route.arr.loc.Lon) > 180 Then
                        Dim dateLineCrossPoint As Double = AviationMath.AviationMath.DateLineCrossing(route.dep.loc.Lat, route.dep.loc.Lon, route.arr.loc.Lat, route.arr.loc.Lon)
                        Dim midPoint As New AviationMath.Location With {.Lat = dateLineCrossPoint, .Lon = 180}

                        If route.dep.loc.Lon < 0 Then
                            Dim intCount As Integer = 0
                            midPoint.Lon = -180
                            Dim leftStreamGeometry As StreamGeometry = GetRouteGeometry(route.dep.loc, midPoint, isDrawingCompleted, intCount)
                            If leftStreamGeometry IsNot Nothing Then ctx.DrawGeometry(Nothing, pen, leftStreamGeometry)
                            midPoint.Lon = 180

                            Dim rightStreamGeometry As StreamGeometry = GetRouteGeometry(midPoint, route.arr.loc, isDrawingCompleted, intCount)
                            If rightStreamGeometry IsNot Nothing Then ctx.DrawGeometry(Nothing, pen, rightStreamGeometry)
                        Else
                            Dim intCount As Integer = 0

                            midPoint.Lon = 180
                            Dim leftStreamGeometry As StreamGeometry = GetRouteGeometry(route.dep.loc, midPoint, isDrawingCompleted, intCount)
                            If leftStreamGeometry IsNot Nothing Then ctx.DrawGeometry(Nothing, pen, leftStreamGeometry)
                            midPoint.Lon = -180

                            Dim rightStreamGeometry As StreamGeometry = GetRouteGeometry(midPoint, route.arr.loc, isDrawingCompleted, intCount)
                            If rightStreamGeometry IsNot Nothing Then ctx.DrawGeometry(Nothing, pen, rightStreamGeometry)
                        End If
                    Else
                        Dim streamGeometry As StreamGeometry = GetRouteGeometry(route.dep.loc, route.arr.loc, isDrawingCompleted, 0)
                        If streamGeometry IsNot Nothing Then ctx.DrawGeometry(Nothing, pen, streamGeometry)
                    End If
                Next
            End Using
            Return routeDV
        End Function
#End Region

#Region "Support Functions"
        ''' <summary>
        ''' Uses ActualWidth and ActualHeight, the laid-out size, so drawing waits until layout has
        ''' given the control an area, while the drawing itself scales by Width and Height.
        ''' </summary>
        Private Function DrawSizeValid() As Boolean
            If ActualHeight > 0 AndAlso ActualWidth > 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Maps latitude and longitude to pixels with (0, 0) degrees at the centre. Both axes use
        ''' Width / 360 pixels per degree so degrees stay square, and y grows downward, hence the
        ''' subtraction. On a 720 by 360 map, lon 90 and lat 45 give (540, 90).
        ''' </summary>
        Private Function ConvertToPoint(lat As Double, lon As Double) As Point
            Dim calcX As Double = _mapInfo.MidX + (lon * _mapInfo.Width / 360)
            Dim calcY As Double = _mapInfo.MidY - (lat * _mapInfo.Width / 360)

            Return New Point(calcX, calcY)
        End Function

        ''' <summary>
        ''' Transforms the parent ZoomControl's visible container corners into this control's pixel
        ''' space and divides by Width / 360 to express them in degrees from the map's top-left
        ''' corner. With Height equal to half of Width this matches the lon + 180, 90 - lat space of
        ''' the data bounds. Without a ZoomControl parent the whole 360 by 180 world is returned.
        ''' </summary>
        Private Function GetScreenBounds() As Rect
            Dim myZoomControl As ZoomControl = TryCast(Parent, ZoomControl)
            If myZoomControl IsNot Nothing Then
                Dim width As Double = myZoomControl.containerSize.Width
                Dim height As Double = myZoomControl.containerSize.Height

                Dim nTPoint As Point = myZoomControl.TransformToVisual(Me).Transform(New Point(0, 0))
                Dim wTPoint As Point = myZoomControl.TransformToVisual(Me).Transform(New Point(width, height))
                Dim l As Double = nTPoint.X * 360 / _mapInfo.Width
                Dim r As Double = wTPoint.X * 360 / _mapInfo.Width
                Dim t As Double = nTPoint.Y * 360 / _mapInfo.Width
                Dim b As Double = wTPoint.Y * 360 / _mapInfo.Width
                Dim vRect As New Rect(l, t, r - l, b - t)

                Return vRect
            End If

            Return New Rect(0, 0, 360, 180)
        End Function

        ''' <summary>
        ''' True when the code appears in Stats.DestinationISO.
        ''' </summary>
        Private Function isInternationalDestination(code As String) As Boolean
            Return Stats.DestinationISO.Any(Function(s) code = s)
        End Function
#End Region

#Region "Geometry Functions"
        ''' <summary>
        ''' Consumes the list from GetBezierPoints: the first point starts an open, unfilled figure
        ''' and each following group of three, two control points then an end point, becomes one
        ''' cubic segment. The count must be 1 + 3k for the index arithmetic to stay in range; an
        ''' empty list gives an empty geometry.
        ''' </summary>
        Private Function BezierLine(ByRef pointList As PointCollection) As StreamGeometry
            Dim geometry As New StreamGeometry

            If pointList.Count > 0 Then
                Using ctx As StreamGeometryContext = geometry.Open
                    ctx.BeginFigure(pointList(0), True, False)
                    For q As Integer = 1 To pointList.Count - 1 Step 3
                        ctx.BezierTo(pointList(q), pointList(q + 1), pointList(q + 2), True, True)
                    Next
                End Using
                geometry.Freeze()
            End If

            Return geometry
        End Function

        ''' <summary>
        ''' Turns n points into 1 + 3(n - 1) points for BezierLine: after the first, each point is
        ''' preceded by two control points for the segment ending at it. Three route points
        ''' therefore become seven.
        ''' </summary>
        Private Function GetBezierPoints(pts As List(Of Point), tension As Double) As PointCollection
            Dim pc As New PointCollection
            For i As Integer = 0 To pts.Count - 1
                If i = 0 Then
                    pc.Add(pts(0))
                Else
                    ' Get control points.
                    pc.Add(GetB1(pts, i - 1, tension))
                    pc.Add(GetB2(pts, i - 1, tension))

                    ' Add another segment.
                    pc.Add(pts(i))
                End If
            Next
            Return pc
        End Function

        ''' <summary>
        ''' First control point of the segment starting at pts(i): one third of the tangent ahead of
        ''' it.
        ''' </summary>
        Private Function GetB1(pts As List(Of Point), i As Integer, a As Double) As Point
            Dim pnt As Point = GetDerivative(pts, i, a)
            Return New Point(pts(i).X + pnt.X / 3, pts(i).Y + pnt.Y / 3)
        End Function

        ''' <summary>
        ''' Second control point of the segment ending at pts(i + 1): one third of that point's
        ''' tangent behind it.
        ''' </summary>
        Private Function GetB2(pts As List(Of Point), i As Integer, a As Double) As Point
            Dim pnt As Point = GetDerivative(pts, i + 1, a)
            Return New Point(pts(i + 1).X - pnt.X / 3, pts(i + 1).Y - pnt.Y / 3)
        End Function

        ''' <summary>
        ''' Tangent at pts(i) divided by the tension a: central difference between neighbours inside
        ''' the list, one-sided difference at either end. With points (0,0), (10,0), (20,0) and a =
        ''' 1.5, the tangent at index 0 is (6.67, 0), so GetB1 puts the first control point at
        ''' (2.22, 0). Larger tension gives shorter tangents and curves closer to straight segments.
        ''' </summary>
        Private Function GetDerivative(pts As List(Of Point), i As Integer, a As Double) As Point
            If pts.Count < 2 Then Throw New ArgumentOutOfRangeException("pts", "MapBezier must contain at least two points.")

            Dim pt1 As Point
            Dim pt2 As Point

            If i = 0 Then
                pt1 = pts(1)
                Dim x As Double = (pt1.X - pts(0).X) / a
                Dim y As Double = (pts(1).Y - pts(0).Y) / a
                Return New Point(x, y)
            ElseIf i = pts.Count - 1 Then
                pt2 = pts(i)
                Dim x As Double = (pt2.X - pts(i - 1).X) / a
                Dim y As Double = (pts(i).Y - pts(i - 1).Y) / a
                Return New Point(x, y)
            Else
                pt2 = pts(i + 1)
                Dim x As Double = (pt2.X - pts(i - 1).X) / a
                Dim y As Double = (pts(i + 1).Y - pts(i - 1).Y) / a
                Return New Point(x, y)
            End If
        End Function

        ''' <summary>
        ''' Chooses the richest label by zoom: -1 for none, 0 for code only, 1 for code and name.
        ''' Below 4 nothing is labelled; at 4 and 16 only large airports get a code; at 8 large or
        ''' hasIntl airports do; at 32 large airports get code and name and hasIntl ones the code;
        ''' above 32 all get code and name except large ones without hasIntl, which get the code.
        ''' Any other scale from 4 up, such as 5, returns 1.
        ''' </summary>
        Private Function MaxLabelTest(apt As airport_information) As Integer
            Dim myZoom As Double = ContentScale

            If myZoom < 4 Then Return -1
            If myZoom = 4 Then
                If apt.isLarge Then Return 0
                Return -1
            End If
            If myZoom = 8 Then
                If (apt.isLarge Or apt.hasIntl) Then Return 0
                Return -1
            End If
            If myZoom = 16 Then
                If apt.isLarge Then Return 0
                Return -1
            End If
            If myZoom = 32 Then
                If apt.isLarge Then Return 1
                If apt.hasIntl Then Return 0
                Return -1
            End If
            If myZoom > 32 Then
                If apt.isLarge AndAlso apt.hasIntl = False Then Return 0
                Return 1
            End If
            Return 1
        End Function

        ''' <summary>
        ''' Samples the great circle from dApt to aApt at evenly spaced fractions and returns a
        ''' smooth curve through the samples, or Nothing when fewer than three points were gathered.
        ''' Divisions are the distance times 8 / 1000, at least 3: a distance of 1000 gives 8
        ''' divisions, fractions 0.125 to 0.875, seven interior points plus both ends.
        ''' </summary>
        Private Function GetRouteGeometry(dApt As AviationMath.Location, aApt As AviationMath.Location, ByRef isDrawingCompleted As Boolean, ByRef initPointCount As Integer) As StreamGeometry
            Dim drawCompleted As Boolean = True
            ' Counts the start point and continues from initPointCount, so the two halves of a
            ' split route share one budget against _maxBezier.
            Dim pointCounter As Integer = initPointCount + 1

            ' Get the start point.
            Dim p1 As Point = ConvertToPoint(dApt.Lat, dApt.Lon)

            Dim dist As Double = AviationMath.AviationMath.DistanceBetweenPoints(dApt, aApt)

            Dim divCount As Integer = Math.Floor((dist * 8) / 1000)
            If divCount < 3 Then divCount = 3
            Dim div As Double = 1 / divCount

            ' Make the points.
            Dim pointList As New List(Of Point)
            pointList.Add(p1)

            drawCompleted = True
            For x = div To 1 - div Step div
                Dim lat, lon As Double
                AviationMath.AviationMath.LatLonOnGcRoute(dApt.Lat, dApt.Lon, aApt.Lat, aApt.Lon, x, lat, lon)

                Dim p2 As Point = ConvertToPoint(lat, lon)
                pointList.Add(p2)
                pointCounter += 1

                ' Reaching the cap ends sampling early and leaves out the end point, so an
                ' animating curve stops at its newest sample and the caller's flag keeps the
                ' animation running. With _maxBezier 5 and no prior count the curve holds the
                ' start and four interior points.
                If pointCounter >= _maxBezier Then
                    isDrawingCompleted = False
                    drawCompleted = False
                    Exit For
                End If
            Next

            If drawCompleted Then
                Dim p3 As Point = ConvertToPoint(aApt.Lat, aApt.Lon)
                pointList.Add(p3)
            End If

            ' Fewer than three points cannot form the curve; with three or more the count is
            ' reported back through initPointCount for the next half.
            If pointList.Count >= 3 Then
                initPointCount = pointList.Count
                Dim BezierPoints As System.Windows.Media.PointCollection = GetBezierPoints(pointList, 1.5)
                Dim myRouteGeometry As StreamGeometry = BezierLine(BezierPoints)
                Return myRouteGeometry
            End If

            Return Nothing
        End Function
#End Region

#Region "Balloon Handling"
        ''' <summary>
        ''' Rebuilds countryBounds with the pixel rectangles of every region whose degree bounds
        ''' touch the visible area.
        ''' </summary>
        Private Sub SetupCountryShapeBounds()
            countryBounds.Clear()
            For Each region As ShapeMapData In DataSource
                If _mapInfo.Bounds.IntersectsWith(region.Info.Bounds) Then
                    Dim xyBound As Rect = CreateXYBoundRectangle(region.Info.Bounds)
                    countryBounds.Add(xyBound)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Converts a rectangle from degree space to pixels: its top-left corner is turned back
        ''' into latitude and longitude and passed through ConvertToPoint, and its size is scaled by
        ''' Width / 360. A rectangle at (180, 40) becomes lat 50, lon 0.
        ''' </summary>
        Private Function CreateXYBoundRectangle(llBound As Rect) As Rect
            Dim top As Double = 90 - llBound.Top
            Dim left As Double = -(180 - llBound.Left)
            Dim width As Double = llBound.Width * _mapInfo.Width / 360
            Dim height As Double = llBound.Height * _mapInfo.Width / 360
            Dim myPoint As Point = ConvertToPoint(top, left)

            Dim myRect As New Rect(myPoint.X, myPoint.Y, width, height)
            Return myRect
        End Function

        ''' <summary>
        ''' Finds where to draw a balloon of the given radius near cPoint. If the square around
        ''' cPoint is not wholly inside the grouping's own bounds, spots must pass
        ''' ValidAgainstCountries as well as ValidAgainstBalloons; otherwise only the balloon check
        ''' applies. cPoint itself is tried first, then rings 10 to 80 pixels out in steps of 10,
        ''' each at angles 0 to 360 in steps of 15, and the first passing spot wins.
        ''' </summary>
        Private Function LocationSpot(cPoint As Point, radius As Double, myBounds As Rect) As Point
            Dim targetRectangle As New Rect(cPoint.X - radius, cPoint.Y - radius, radius * 2, radius * 2)
            Dim checkCountry As Boolean = False

            If Not myBounds.Contains(targetRectangle) Then
                checkCountry = True

                If ValidAgainstCountries(cPoint, radius) AndAlso ValidAgainstBalloons(cPoint, radius) Then
                    Return cPoint
                End If
            ElseIf ValidAgainstBalloons(cPoint, radius) Then
                Return cPoint
            End If

            For spot As Integer = 10 To 80 Step 10
                For angle As Integer = 0 To 360 Step 15
                    Dim locX As Double = Math.Cos(AviationMath.AviationMath.DegreesToRadians(angle)) * spot
                    Dim locY As Double = Math.Sin(AviationMath.AviationMath.DegreesToRadians(angle)) * spot
                    Dim pX As Double = cPoint.X + locX
                    Dim pY As Double = cPoint.Y + locY
                    Dim rPoint As New Point(pX, pY)

                    If checkCountry Then
                        If ValidAgainstCountries(rPoint, radius) Then
                            If ValidAgainstBalloons(rPoint, radius) Then Return rPoint
                        End If
                    Else
                        If ValidAgainstBalloons(rPoint, radius) Then Return rPoint
                    End If
                Next
            Next

            ' Nothing here yields the default Point (0, 0), which DrawAirlineBalloons treats as no
            ' place found.
            Return Nothing
        End Function
#End Region

#Region "Dependency Properties"
        ''' <summary>
        ''' Only updateTrigger has a change callback, so a new value for any other property is
        ''' picked up at the next redraw rather than causing one.
        ''' </summary>
        Public Shared ReadOnly DataSourceProperty As DependencyProperty = DependencyProperty.Register("DataSource", GetType(List(Of ShapeMapData)), GetType(MapControl))

        ''' <summary>
        ''' Defaults to 1; the helpers compare it with 2, 4, 8, 16 and 32 to pick node sizes, label
        ''' detail and the balloon minimum.
        ''' </summary>
        Public Shared ReadOnly ContentScaleProperty As DependencyProperty = DependencyProperty.Register("ContentScale", GetType(Double), GetType(MapControl), New PropertyMetadata(1.0))

        Public Shared ReadOnly ScreenBoundsProperty As DependencyProperty = DependencyProperty.Register("ScreenBounds", GetType(Rect), GetType(MapControl), New PropertyMetadata)

        Public Shared ReadOnly TranslationProperty As DependencyProperty = DependencyProperty.Register("Translation", GetType(Vector), GetType(MapControl), New PropertyMetadata(CObj(New Vector(0, 0))))

        Public Shared ReadOnly mapModeProperty As DependencyProperty = DependencyProperty.Register("mapMode", GetType(MapType), GetType(MapControl))
        Public Shared ReadOnly dataModeProperty As DependencyProperty = DependencyProperty.Register("dataMode", GetType(DataType), GetType(MapControl))

        Public Shared ReadOnly SelectedAirportProperty As DependencyProperty = DependencyProperty.Register("SelectedAirport", GetType(StatisticsAirport), GetType(MapControl))
        Public Shared ReadOnly SelectedAirlineProperty As DependencyProperty = DependencyProperty.Register("SelectedAirline", GetType(stats_airline), GetType(MapControl))
        Public Shared ReadOnly SelectedCountryProperty As DependencyProperty = DependencyProperty.Register("SelectedCountry", GetType(SelectedCountryData), GetType(MapControl))

        Public Shared ReadOnly StatsProperty As DependencyProperty = DependencyProperty.Register("Stats", GetType(complete_statistics), GetType(MapControl))

        Public Shared ReadOnly vBrushesProperty As DependencyProperty = DependencyProperty.Register("vBrushes", GetType(DrawingBrushes), GetType(MapControl))
        Public Shared ReadOnly vPensProperty As DependencyProperty = DependencyProperty.Register("vPens", GetType(DrawingPens), GetType(MapControl))
        Public Shared ReadOnly VarsProperty As DependencyProperty = DependencyProperty.Register("Vars", GetType(variables), GetType(MapControl))

        ''' <summary>
        ''' Bound to stats.statsUpdated; its callback is this control's response to each statistics
        ''' update.
        ''' </summary>
        Public Shared ReadOnly updateTriggerProperty As DependencyProperty = DependencyProperty.Register("updateTrigger", GetType(Integer), GetType(MapControl), New FrameworkPropertyMetadata(AddressOf updateTriggerProperty_Changed))

        Public Shared ReadOnly isUpdatingProperty As DependencyProperty = DependencyProperty.Register("isUpdating", GetType(Boolean), GetType(MapControl))

        Public Shared ReadOnly curLangProperty As DependencyProperty = DependencyProperty.Register("curLang", GetType(language_settings), GetType(MapControl), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsRender))

        Public Property curLang As language_settings
            Get
                Return GetValue(curLangProperty)
            End Get
            Set(ByVal value As language_settings)
                SetValue(curLangProperty, value)
            End Set
        End Property

        Public Property DataSource() As List(Of ShapeMapData)
            Get
                Return GetValue(DataSourceProperty)
            End Get
            Set(ByVal value As List(Of ShapeMapData))
                SetValue(DataSourceProperty, value)
            End Set
        End Property

        Public Property ContentScale() As Double
            Get
                Return GetValue(ContentScaleProperty)
            End Get
            Set(ByVal value As Double)
                SetValue(ContentScaleProperty, value)
            End Set
        End Property

        Public Property ScreenBounds() As Rect
            Get
                Dim rectVal = GetValue(ScreenBoundsProperty)
                ' A missing value maps to the default Rect.
                Return If(rectVal Is Nothing, Nothing, DirectCast(rectVal, Rect))
            End Get
            Set(ByVal value As Rect)
                SetValue(ScreenBoundsProperty, value)
            End Set
        End Property

        Public Property Translation() As Vector
            Get
                Dim vecVal = GetValue(TranslationProperty)
                Return If(vecVal Is Nothing, Nothing, DirectCast(vecVal, Vector))
            End Get
            Set(ByVal value As Vector)
                SetValue(TranslationProperty, value)
            End Set
        End Property

        Public Property mapMode As MapType
            Get
                Return GetValue(mapModeProperty)
            End Get
            Set(ByVal value As MapType)
                SetValue(mapModeProperty, value)
            End Set
        End Property

        Public Property dataMode As DataType
            Get
                Return GetValue(dataModeProperty)
            End Get
            Set(ByVal value As DataType)
                SetValue(dataModeProperty, value)
            End Set
        End Property

        Public Property SelectedAirport() As StatisticsAirport
            Get
                Return DirectCast(GetValue(SelectedAirportProperty), StatisticsAirport)
            End Get
            Set(ByVal value As StatisticsAirport)
                SetValue(SelectedAirportProperty, value)
            End Set
        End Property

        Public Property SelectedAirline() As stats_airline
            Get
                Return DirectCast(GetValue(SelectedAirlineProperty), stats_airline)
            End Get
            Set(ByVal value As stats_airline)
                SetValue(SelectedAirlineProperty, value)
            End Set
        End Property

        Public Property SelectedCountry() As SelectedCountryData
            Get
                Return DirectCast(GetValue(SelectedCountryProperty), SelectedCountryData)
            End Get
            Set(ByVal value As SelectedCountryData)
                SetValue(SelectedCountryProperty, value)
            End Set
        End Property

        Public Property Stats() As complete_statistics
            Get
                Return DirectCast(GetValue(StatsProperty), complete_statistics)
            End Get
            Set(ByVal value As complete_statistics)
                SetValue(StatsProperty, value)
            End Set
        End Property

        Public Property vBrushes() As DrawingBrushes
            Get
                Return DirectCast(GetValue(vBrushesProperty), DrawingBrushes)
            End Get
            Set(ByVal value As DrawingBrushes)
                SetValue(vBrushesProperty, value)
            End Set
        End Property

        Public Property vPens() As DrawingPens
            Get
                Return DirectCast(GetValue(vPensProperty), DrawingPens)
            End Get
            Set(ByVal value As DrawingPens)
                SetValue(vPensProperty, value)
            End Set
        End Property

        Public Property Vars() As variables
            Get
                Return DirectCast(GetValue(VarsProperty), variables)
            End Get
            Set(ByVal value As variables)
                SetValue(VarsProperty, value)
            End Set
        End Property

        Public Property updateTrigger As Integer
            Get
                Return GetValue(updateTriggerProperty)
            End Get
            Set(value As Integer)
                SetValue(updateTriggerProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' Runs on every change of the bound counter. In airport_route and airline_route modes it
        ''' only asks the ZoomControl to frame the selection, provided the selection and, for
        ''' airports, its location exist; in any other mode it redraws fully unless a route
        ''' animation is running.
        ''' </summary>
        Private Shared Sub updateTriggerProperty_Changed(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim thisMapControl As MapControl = TryCast(obj, MapControl)
            If thisMapControl Is Nothing Then Return
            If thisMapControl.dataMode = DataType.airport_route Then
                If thisMapControl.SelectedAirport IsNot Nothing AndAlso thisMapControl.SelectedAirport.loc IsNot Nothing Then thisMapControl.SizeAndPlaceSelectedAirport()
            ElseIf thisMapControl.dataMode = DataType.airline_route Then
                If thisMapControl.SelectedAirline IsNot Nothing Then thisMapControl.SizeAndPlaceSelectedAirline()
            Else
                If thisMapControl.isAnimating = False Then
                    thisMapControl.RedrawMap(redrawType.fullDraw)
                End If
            End If
        End Sub

        ''' <summary>
        ''' While True, RedrawMap draws only countries and both route-animation starts do nothing.
        ''' </summary>
        Public Property isUpdating As Boolean
            Get
                Return GetValue(isUpdatingProperty)
            End Get
            Set(value As Boolean)
                SetValue(isUpdatingProperty, value)
            End Set
        End Property

#End Region

    End Class

End Namespace
