' Draws a world map made of image tiles as a stack of child DrawingVisual layers. The layers are
' base tiles, borders, map and airport labels, a blurred night shadow and airport symbols. The
' constructor binds the dependency properties to the "utlvm" view model resource. DrawMap runs
' when the bound update counter changes and from OnRender. It works out the visible latitude and
' longitude edges from zoom, control size and center, rebuilds the layers only when zoom, center
' or a force flag has changed, and then restacks them according to the settings. All layer
' builders read the fields that DrawMap sets first (_maxX, _maxY, half-screen spans, screen edges)
' and share the textLocations list, which keeps labels from colliding. Views that run past ±180
' degrees are drawn by adding a copy of the geometry shifted by one full map width.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Imaging

Imports UTLive.CustomControls
Imports DataContainers
Imports DataContainers.drawing_objects
Imports DataContainers.visualization
Imports AviationMath

Namespace CustomControls
    ''' <summary>
    ''' Keeps its own VisualCollection instead of a panel, so WPF finds the layers only through the
    ''' VisualChildrenCount and GetVisualChild overrides below.
    ''' </summary>
    Public Class fvMap
        Inherits FrameworkElement

        ''' <summary>
        ''' No change callback is registered, so assigning a new view model here does not redraw by
        ''' itself; SetupBindings binds it two-way to the view model's fv path.
        ''' </summary>
        Public Shared ReadOnly fvProperty As DependencyProperty = DependencyProperty.Register("fv",
                                                                                              GetType(FV_ViewModel),
                                                                                              GetType(fvMap))
        ''' <summary>
        ''' Bound one-way to fv.sim.drawFlights; draw_aircraft enumerates it and expects it to be
        ''' non-Nothing when called.
        ''' </summary>
        Public Shared ReadOnly acftProperty As DependencyProperty = DependencyProperty.Register("acft",
                                                                                                GetType(ObservableCollection(Of fltinfo.aircraft_drawing_information)),
                                                                                                GetType(fvMap))
        ''' <summary>
        ''' Bound to var.utlBrushes on the view model, the same object the drawing code also reaches
        ''' as Vars.utlBrushes; draw_map_labels reads it through this property.
        ''' </summary>
        Public Shared ReadOnly vBrushesProperty As DependencyProperty = DependencyProperty.Register("vBrushes",
                                                                                                    GetType(DrawingBrushes),
                                                                                                    GetType(fvMap))
        Public Shared ReadOnly vPensProperty As DependencyProperty = DependencyProperty.Register("vPens",
                                                                                                 GetType(drawing_objects.DrawingPens),
                                                                                                 GetType(fvMap))
        ''' <summary>
        ''' Gives the drawing code its typefaces, brushes and pens (fvItalicTypeFace, utlPens.globe
        ''' and so on).
        ''' </summary>
        Public Shared ReadOnly VarsProperty As DependencyProperty = DependencyProperty.Register("Vars",
                                                                                                GetType(UI.variables),
                                                                                                GetType(fvMap))

        ''' <summary>
        ''' Only a change of value matters: the callback ignores the number and just calls DrawMap,
        ''' so the view model's fvUpdated counter must change (not be set to the same value) to
        ''' force a redraw.
        ''' </summary>
        Public Shared ReadOnly updateTriggerProperty As DependencyProperty =
                                   DependencyProperty.Register("updateTrigger",
                                                               GetType(Integer),
                                                               GetType(fvMap),
                                                               New FrameworkPropertyMetadata(
                                                                     AddressOf updateTriggerProperty_Changed))
        ''' <summary>
        ''' Defaults to False; each change shows or removes the "updating" adorner rather than
        ''' drawing anything.
        ''' </summary>
        Public Shared ReadOnly isUpdatingProperty As DependencyProperty =
                                   DependencyProperty.Register("isUpdating",
                                                               GetType(Boolean),
                                                               GetType(fvMap),
                                                               New FrameworkPropertyMetadata(False,
                                                                                             AddressOf isUpdating_PropertyChanged))

        ''' <summary>
        ''' CLR wrappers only call GetValue and SetValue; bindings write through the dependency
        ''' property directly and skip these setters, so no extra logic belongs in them.
        ''' </summary>
        Public Property fv() As FV_ViewModel
            Get
                Return GetValue(fvProperty)
            End Get
            Set(ByVal value As FV_ViewModel)
                SetValue(fvProperty, value)
            End Set
        End Property
        Public Property acft() As ObservableCollection(Of fltinfo.aircraft_drawing_information)
            Get
                Return GetValue(acftProperty)
            End Get
            Set(ByVal value As ObservableCollection(Of fltinfo.aircraft_drawing_information))
                SetValue(acftProperty, value)
            End Set
        End Property
        Public Property vBrushes() As DrawingBrushes
            Get
                Return GetValue(vBrushesProperty)
            End Get
            Set(ByVal value As DrawingBrushes)
                SetValue(vBrushesProperty, value)
            End Set
        End Property
        Public Property vPens() As drawing_objects.DrawingPens
            Get
                Return GetValue(vPensProperty)
            End Get
            Set(ByVal value As drawing_objects.DrawingPens)
                SetValue(vPensProperty, value)
            End Set
        End Property
        Public Property Vars() As UI.variables
            Get
                Return GetValue(VarsProperty)
            End Get
            Set(ByVal value As UI.variables)
                SetValue(VarsProperty, value)
            End Set
        End Property
        Public Property updateTrigger() As Integer
            Get
                Return GetValue(updateTriggerProperty)
            End Get
            Set(ByVal value As Integer)
                SetValue(updateTriggerProperty, value)
            End Set
        End Property
        Public Property isUpdating() As Boolean
            Get
                Return GetValue(isUpdatingProperty)
            End Get
            Set(ByVal value As Boolean)
                SetValue(isUpdatingProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' Called by the property system only when the value actually changes; DrawMap checks for a
        ''' zero size and a Nothing fv itself, so an early trigger does nothing.
        ''' </summary>
        Private Shared Sub updateTriggerProperty_Changed(ByVal obj As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            Dim theMapShape As fvMap = TryCast(obj, fvMap)
            If (theMapShape IsNot Nothing) Then theMapShape.DrawMap()
        End Sub
        ''' <summary>
        ''' True shows a fresh adorner and any other value removes the current one.
        ''' </summary>
        Private Shared Sub isUpdating_PropertyChanged(ByVal obj As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            Dim theMapShape As fvMap = TryCast(obj, fvMap)
            If (theMapShape IsNot Nothing) Then
                Select Case CBool(e.NewValue)
                    Case True
                        theMapShape.DisplayAdorner()
                    Case Else
                        theMapShape.RemoveAdorner()
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Shape definitions; create_aircraft_geometery reads their points list of angle and
        ''' distance pairs and turns it into polygons.
        ''' </summary>
        Private _acftHeavy As New flightview_aircraft(0)
        Private _acftMedium As New flightview_aircraft(1)
        Private _acftSmall As New flightview_aircraft(2)
        Private _acftTurbo As New flightview_aircraft(3)
        Private _acftGenAv As New flightview_aircraft(4)

        ''' <summary>
        ''' Cached aircraft outlines chosen by equipment code in draw_aircraft; they stay Nothing
        ''' until reset_aircraft_geometry runs and keep the zoom scale they were built with.
        ''' </summary>
        Private heavyGeo As StreamGeometry
        Private mediumGeo As StreamGeometry
        Private smallGeo As StreamGeometry

        ''' <summary>
        ''' Full world size in pixels at the current zoom, set at the start of DrawMap: 360 degrees
        ''' of longitude span _maxX and 180 degrees of latitude span _maxY.
        ''' </summary>
        Private _maxX As Integer = 0
        Private _maxY As Integer = 0
        ''' <summary>
        ''' Set in DrawMap from the control size and _maxX/_maxY; compared with the center longitude
        ''' to tell whether the view runs past -180 or +180.
        ''' </summary>
        Private _halfScreenLon As Double = 0
        Private _halfScreenLat As Double = 0
        ''' <summary>
        ''' Visible edges in degrees, set in DrawMap. _leftLongitude ends up greater than
        ''' _rightLongitude when the view straddles ±180, and isLocationOnScreen relies on that to
        ''' pick its wrap test.
        ''' </summary>
        Private _leftLongitude As Double = 0
        Private _rightLongitude As Double = 0
        Private _topLatitude As Double = 0
        Private _bottomLatitude As Double = 0

        ''' <summary>
        ''' Often Nothing when fetched in the constructor, because the element has no parent yet;
        ''' DisplayAdorner looks it up again when needed.
        ''' </summary>
        Private adornLayer As AdornerLayer
        Private currentAdorner As UpdatingAdorner

        ''' <summary>
        ''' The layers currently shown; DrawMap clears and refills it on every call, and the order
        ''' of filling sets the z-order.
        ''' </summary>
        Private ReadOnly visualChildren As VisualCollection
        Private ReadOnly vm As utlive_ViewModel

        ''' <summary>
        ''' Built and frozen once in the constructor and reused by every rebuilt layer.
        ''' </summary>
        Private blurEffect As BlurEffect
        Private nightLightEffect As BlurEffect
        Private nightGlowEffect As DropShadowEffect
        Private textShadowEffect As DropShadowEffect
        Private textWhiteEffect As DropShadowEffect
        Private textBlackEffect As DropShadowEffect

        ''' <summary>
        ''' Starting values that a real zoom and center will normally differ from, so the first
        ''' DrawMap builds every layer.
        ''' </summary>
        Private _prevZoom As Integer = -1
        Private _prevCenter As New Location(-90, -180)

        ''' <summary>
        ''' Placeholder instances; the first rebuild in DrawMap replaces each one before it is
        ''' shown, and later rebuilds replace them as a whole.
        ''' </summary>
        Private baseVisual As New DrawingFlightViewBase
        Private infoVisual As New DrawingFlightViewInfo
        Private airportVisual As New DrawingFlightViewAirports
        Private aircraftVisual As New DrawingFlightViewAircraft
        Private nightVisual As New DrawingFlightViewNight
        Private labelVisual As New DrawingFlightViewLabels

        ''' <summary>
        ''' Night polygon from fv.map.sunPoints, made by create_shadow_mask; draw_night_shadow fills
        ''' it and get_city_visual clips to it, so it must be rebuilt before either runs.
        ''' </summary>
        Private shadowMask As Geometry
        ''' <summary>
        ''' Screen rectangles already taken by airport symbols (zoom 4 and up) and placed airport
        ''' labels; label placement tests candidates against it, and DrawMap empties it on each
        ''' call.
        ''' </summary>
        Private textLocations As New List(Of Rect)

        Sub New()
            InitializeComponent()
            ' AdornerLayer.GetAdornerLayer returns Nothing when no ancestor provides a layer,
            ' which is the usual case this early.
            adornLayer = AdornerLayer.GetAdornerLayer(Me)
            visualChildren = New VisualCollection(Me)
            ' FindResource throws when the key is not found, so the control cannot be built
            ' without the "utlvm" resource in scope.
            vm = DirectCast(FindResource("utlvm"), utlive_ViewModel)

            ' Runs after vm is assigned because every binding uses it as its source.
            SetupBindings()

            ' The large Gaussian radius turns the hard edge of the night polygon into a wide soft
            ' edge; draw_night_shadow also draws it at 25% opacity.
            blurEffect = New BlurEffect
            With blurEffect
                .KernelType = KernelType.Gaussian
                .Radius = 50
                .RenderingBias = RenderingBias.Performance
            End With
            ' Freezing makes the effect read-only so the same instance can be shared by each new
            ' layer without copies or change tracking.
            If blurEffect.CanFreeze Then blurEffect.Freeze()

            nightLightEffect = New BlurEffect
            With nightLightEffect
                .KernelType = KernelType.Gaussian
                .Radius = 1
                .RenderingBias = RenderingBias.Performance
            End With
            If nightLightEffect.CanFreeze Then nightLightEffect.Freeze()

            ' Zero depth with a 20 px blur gives an even warm glow all around the content instead
            ' of an offset shadow; draw_city_lights applies it.
            nightGlowEffect = New DropShadowEffect
            With nightGlowEffect
                .BlurRadius = 20
                .Direction = 0
                .ShadowDepth = 0
                .Opacity = 1
                .RenderingBias = RenderingBias.Performance
                .Color = Color.FromArgb(255, 255, 217, 128)
            End With
            If nightGlowEffect.CanFreeze Then nightGlowEffect.Freeze()

            ' Direction 0 points right, so with depth 1 the black shadow sits one pixel to the
            ' right of the text.
            textShadowEffect = New DropShadowEffect
            With textShadowEffect
                .BlurRadius = 4
                .Direction = 0
                .ShadowDepth = 1
                .Opacity = 1
                .RenderingBias = RenderingBias.Performance
                .Color = Color.FromArgb(255, 0, 0, 0)
            End With
            If textShadowEffect.CanFreeze Then textShadowEffect.Freeze()

            ' Zero-depth white halo; draw_map_labels sets it on the whole map-label visual so text
            ' stays readable over dark tiles.
            textWhiteEffect = New DropShadowEffect
            With textWhiteEffect
                .BlurRadius = 4
                .Direction = 0
                .ShadowDepth = 0
                .Opacity = 1
                .RenderingBias = RenderingBias.Performance
                .Color = Color.FromArgb(255, 255, 255, 255)
            End With
            If textWhiteEffect.CanFreeze Then textWhiteEffect.Freeze()

            ' Zero-depth black halo with a slightly wider blur, set on the airport-label visual.
            textBlackEffect = New DropShadowEffect
            With textBlackEffect
                .BlurRadius = 6
                .Direction = 0
                .ShadowDepth = 0
                .Opacity = 1
                .RenderingBias = RenderingBias.Performance
                .Color = Color.FromArgb(255, 0, 0, 0)
            End With
            If textBlackEffect.CanFreeze Then textBlackEffect.Freeze()
        End Sub

        ''' <summary>
        ''' Without these overrides WPF would neither render nor hit-test the layers in
        ''' visualChildren.
        ''' </summary>
        Protected Overrides ReadOnly Property VisualChildrenCount As Integer
            Get
                Return visualChildren.Count
            End Get
        End Property
        Protected Overrides Function GetVisualChild(ByVal index As Integer) As Visual
            ' Rejects out-of-range indexes as the FrameworkElement contract expects, instead of
            ' passing them to the collection.
            If (index < 0) OrElse (index >= visualChildren.Count) Then
                Throw New ArgumentOutOfRangeException("index")
            End If

            Return visualChildren(index)
        End Function

        ''' <summary>
        ''' Sends the new size to the view model and re-centers, clamping latitude so the view stays
        ''' within the map. Example at zoom 0 with height 800: halfScreenY is 400 and vertOffset is
        ''' 72000 \ 1350 = 53, so the center latitude is held within -37 to 37.
        ''' </summary>
        Private Sub Control_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
            ' fv is read without a check, so it must already be bound when the first SizeChanged
            ' arrives.
            fv.map.displaySize = New System.Drawing.Size(CInt(ActualWidth), CInt(ActualHeight))

            Dim halfScreenX As Integer = CInt(CLng(ActualWidth) \ 2)
            Dim halfScreenY As Integer = CInt(CLng(ActualHeight) \ 2)

            Dim vertOffset = 0.0
            If fv.map.zoom = 0 Then
                vertOffset = (180 * halfScreenY) \ 1350
            Else
                ' At other zooms the offset is the map's indexer value for the current zoom,
                ' scaled by half the screen height over the tile size fv.map.imgPixels.
                vertOffset = fv.map(fv.map.zoom) * halfScreenY / fv.map.imgPixels
            End If
            Dim topIntial = -90 + vertOffset
            Dim botIntial = 90 - vertOffset

            ' Both offsets are zero, so below the latitude is only clamped and the longitude only
            ' wrapped.
            Dim useLatOffset = 0.0
            Dim useLonOffset = 0.0

            ' Math.Max enforces the lower bound and Math.Min the upper one; a center inside the
            ' range passes unchanged.
            Dim centerLatitude = Math.Min(botIntial, Math.Max(topIntial, fv.map.mapCenter.Lat - useLatOffset))
            Dim centerLongitude = fv.map.mapCenter.Lon + useLonOffset
            ' Brings the longitude back into -180 to 180, for example 190 becomes -170 and -200
            ' becomes 160.
            If centerLongitude > 180 Then
                centerLongitude = centerLongitude - 360
            End If
            If centerLongitude < -180 Then
                centerLongitude = centerLongitude + 360
            End If
            Dim newCenter = New Location(centerLatitude, centerLongitude)

            ' Set before the command runs so the next DrawMap rebuilds all layers even if the
            ' clamped center equals the old one, since the size alone has changed.
            fv.map.forceRedraw = True
            vm.fv.setNewCenter.Execute(newCenter)
        End Sub

        ''' <summary>
        ''' The transparent rectangle gives the whole control area a hit-testable background; the
        ''' map itself lives in the child visuals that DrawMap refreshes.
        ''' </summary>
        Protected Overrides Sub OnRender(drawingContext As System.Windows.Media.DrawingContext)
            drawingContext.DrawRectangle(Brushes.Transparent,
                                         Nothing,
                                         New Rect(0.0, 0.0, ActualWidth, ActualHeight))

            DrawMap()

            MyBase.OnRender(drawingContext)
        End Sub

        ''' <summary>
        ''' Every path is relative to vm. The four fv paths feed drawing and redraw triggers, and
        ''' the three var paths feed styling.
        ''' </summary>
        Private Sub SetupBindings()
            SetSingleBinding(vm, "fv", fvMap.fvProperty, BindingMode.TwoWay)
            SetSingleBinding(vm, "fv.sim.drawFlights", fvMap.acftProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "fv.map.fvUpdated", fvMap.updateTriggerProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "fv.map.isUpdating", fvMap.isUpdatingProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "var.utlBrushes", fvMap.vBrushesProperty, BindingMode.TwoWay)
            SetSingleBinding(vm, "var.utlPens", fvMap.vPensProperty, BindingMode.TwoWay)
            SetSingleBinding(vm, "var", fvMap.VarsProperty, BindingMode.Default)
        End Sub
        ''' <summary>
        ''' UpdateSourceTrigger.PropertyChanged only affects two-way bindings, pushing target
        ''' changes back to the view model at once.
        ''' </summary>
        Private Sub SetSingleBinding(ByVal ViewModel As utlive_ViewModel,
                                     ByVal bindingPath As String,
                                     ByVal dp As DependencyProperty,
                                     ByVal mode As BindingMode)
            Dim bn1 As New Binding()
            bn1.Source = ViewModel
            bn1.Path = New PropertyPath(bindingPath)
            bn1.Mode = mode
            bn1.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
            BindingOperations.SetBinding(Me, dp, bn1)
        End Sub

        ''' <summary>
        ''' Any existing adorner is removed first so that at most one is shown. If the layer was
        ''' missing when the constructor ran, it is looked up again here; if it is still Nothing, no
        ''' adorner is added.
        ''' </summary>
        Private Sub DisplayAdorner()
            If adornLayer IsNot Nothing Then
                RemoveAdorner()
                currentAdorner = New UpdatingAdorner(Me)
                If (adornLayer IsNot Nothing AndAlso currentAdorner IsNot Nothing) Then
                    adornLayer.Add(currentAdorner)
                End If
            Else
                adornLayer = AdornerLayer.GetAdornerLayer(Me)
                currentAdorner = New UpdatingAdorner(Me)
                If (adornLayer IsNot Nothing AndAlso currentAdorner IsNot Nothing) Then
                    adornLayer.Add(currentAdorner)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Removes only the instance this control added; when there is no layer or no adorner yet,
        ''' it does nothing.
        ''' </summary>
        Private Sub RemoveAdorner()
            If (adornLayer IsNot Nothing AndAlso currentAdorner IsNot Nothing) Then
                adornLayer.Remove(currentAdorner)
            End If
        End Sub

        ''' <summary>
        ''' Nothing happens until the control has a non-zero size and fv is bound. The zoom table
        ''' gives the world size in pixels: zooms 0 and 1 are both 1600x800, each later level
        ''' doubles it, and every zoom above 4 uses 25600x12800.
        ''' </summary>
        Public Sub DrawMap()
            If DrawSizeValid() AndAlso fv IsNot Nothing Then
                Select Case fv.map.zoom
                    Case 0
                        _maxX = 1600
                        _maxY = 800
                    Case 1
                        _maxX = 1600
                        _maxY = 800
                    Case 2
                        _maxX = 3200
                        _maxY = 1600
                    Case 3
                        _maxX = 6400
                        _maxY = 3200
                    Case 4
                        _maxX = 12800
                        _maxY = 6400
                    Case Else
                        _maxX = 25600
                        _maxY = 12800
                End Select
                _halfScreenLon = CLng(ActualWidth) \ 2 * 360 / _maxX
                _halfScreenLat = CLng(ActualHeight) \ 2 * 180 / _maxY
                ' Wraps each edge into -180 to 180. Example: center -170 with a 20 degree half
                ' span gives a raw left edge of -190, stored as 170, while the right edge stays
                ' -150. IIf evaluates both branches every time.
                _leftLongitude = IIf(fv.map.mapCenter.Lon - _halfScreenLon < -180, fv.map.mapCenter.Lon - _halfScreenLon + 360, fv.map.mapCenter.Lon - _halfScreenLon)
                _rightLongitude = IIf(fv.map.mapCenter.Lon + _halfScreenLon > 180, fv.map.mapCenter.Lon + _halfScreenLon - 360, fv.map.mapCenter.Lon + _halfScreenLon)
                ' Latitude does not wrap, so the top and bottom edges are just limited to the
                ' poles.
                _topLatitude = Math.Min(90.0, fv.map.mapCenter.Lat + _halfScreenLat)
                _bottomLatitude = Math.Max(-90.0, fv.map.mapCenter.Lat - _halfScreenLat)

                ' Emptied before any layer is rebuilt so that collisions are only tested against
                ' this pass's symbols and labels.
                textLocations.Clear()

                ' A full rebuild happens on a zoom change, a center change or a forced redraw. The
                ' mask comes first because the night layer uses it, and airports come before
                ' labels because zoom 4+ symbols register rectangles that airport labels must
                ' avoid. redrawNight is cleared because the night layer was just rebuilt.
                If Not _prevZoom = fv.map.zoom Or Not _prevCenter.Equals(fv.map.mapCenter) Or fv.map.forceRedraw Then
                    shadowMask = create_shadow_mask()

                    baseVisual = draw_background()
                    infoVisual = draw_info()
                    airportVisual = draw_airports()
                    nightVisual = draw_night()
                    labelVisual = draw_labels()
                    fv.map.redrawNight = False
                End If

                ' Cheaper path when only the sun position changed: only the mask and night layer
                ' are rebuilt and the other layers are kept.
                If fv.map.redrawNight Then
                    shadowMask = create_shadow_mask()
                    nightVisual = draw_night()
                    fv.map.redrawNight = False
                End If

                ' Refilled on every call, even without a rebuild, so toggling a setting takes
                ' effect on the next DrawMap. The order of Add calls sets the stacking: base tiles
                ' lowest, airports topmost.
                visualChildren.Clear()

                'Combine the background map, info layer, label layer, night layer, and airport layer
                visualChildren.Add(baseVisual)
                If fv.map.settings.drawBorders Then visualChildren.Add(infoVisual)
                If fv.map.settings.drawLabels Then visualChildren.Add(labelVisual)
                If fv.map.settings.drawNight Then visualChildren.Add(nightVisual)
                If fv.map.settings.drawAirport Then visualChildren.Add(airportVisual)

                ' Remembered for the change test at the top of the next call.
                _prevZoom = fv.map.zoom
                _prevCenter = DirectCast(fv.map.mapCenter.Clone, Location)

                ' Cleared only after the layers are rebuilt, so a redraw that SizeChanged asked
                ' for happens once.
                fv.map.forceRedraw = False
                GC.Collect()
            End If
        End Sub

        ''' <summary>
        ''' Each layer wrapper holds the DrawingVisuals of its content as children, so the layers
        ''' can be swapped or left out of visualChildren as a whole.
        ''' </summary>
        Private Function draw_background() As DrawingFlightViewBase
            Dim dv As New DrawingFlightViewBase
            dv.Children.Add(draw_backgroundMap())
            Return dv
        End Function
        Private Function draw_night() As DrawingFlightViewNight
            Dim dv As New DrawingFlightViewNight
            dv.Children.Add(draw_night_shadow())
            Return dv
        End Function
        Private Function draw_info() As DrawingFlightViewInfo
            Dim dv As New DrawingFlightViewInfo
            dv.Children.Add(draw_map_borders())
            Return dv
        End Function
        Private Function draw_airports() As DrawingFlightViewAirports
            Dim dv As New DrawingFlightViewAirports
            dv.Children.Add(draw_airport_symbols())
            Return dv
        End Function
        ''' <summary>
        ''' Map labels go in first and airport labels second, so airport labels are drawn above
        ''' them.
        ''' </summary>
        Private Function draw_labels() As DrawingFlightViewLabels
            Dim dv As New DrawingFlightViewLabels
            dv.Children.Add(draw_map_labels())
            dv.Children.Add(draw_airport_labels())
            Return dv
        End Function

        ''' <summary>
        ''' Tiles the background. startX/startY are chosen so that the map point fv.map.mapCorner,
        ''' measured from the first tile's corner, falls at the screen center. Each row starts again
        ''' at startX. When minColumn is greater than maxColumn the view crosses the map seam, so
        ''' the columns run from minColumn to maxImagesLon and then from 0 to maxColumn. For
        ''' example, with maxImagesLon 7 the range 6 to 1 draws 6, 7, 0, 1.
        ''' </summary>
        Private Function draw_backgroundMap() As DrawingVisual
            Dim bg As New DrawingVisual
            Using dc As DrawingContext = bg.RenderOpen
                Dim screenWidth As Double = ActualWidth
                Dim screenHeight As Double = ActualHeight
                Dim startX As Double = screenWidth / 2 - fv.map.mapCorner.X
                Dim startY As Double = screenHeight / 2 - fv.map.mapCorner.Y
                Dim curY As Integer = CInt(startY)
                Dim curX As Integer = CInt(startX)
                Dim usePixels As Integer = fv.map.imgPixels

                For y As Integer = fv.map.mapLimits.minRow To fv.map.mapLimits.maxRow
                    curX = CInt(startX)
                    If fv.map.mapLimits.minColumn > fv.map.mapLimits.maxColumn Then
                        For x As Integer = fv.map.mapLimits.minColumn To fv.map.maxImagesLon
                            draw_map_image(dc, usePixels, x, y, curX, curY)
                            curX += usePixels
                        Next
                        For x As Integer = 0 To fv.map.mapLimits.maxColumn
                            draw_map_image(dc, usePixels, x, y, curX, curY)
                            curX += usePixels
                        Next
                    ElseIf fv.map.mapLimits.minColumn = fv.map.mapLimits.maxColumn AndAlso fv.map.imgPixels < ActualWidth Then
                        For x As Integer = fv.map.mapLimits.minColumn To fv.map.maxImagesLon
                            draw_map_image(dc, usePixels, x, y, curX, curY)
                            curX += usePixels
                        Next
                        For x As Integer = 0 To fv.map.mapLimits.minColumn
                            draw_map_image(dc, usePixels, x, y, curX, curY)
                            curX += usePixels
                        Next
                    Else
                        For x As Integer = fv.map.mapLimits.minColumn To fv.map.mapLimits.maxColumn
                            draw_map_image(dc, usePixels, x, y, curX, curY)
                            curX += usePixels
                        Next
                    End If
                    ' Rows are stepped by the tile size.
                    curY += usePixels
                Next
            End Using
            Return bg
        End Function
        ''' <summary>
        ''' Draws one tile from productPath\Imagery\Maps\{zoom}_{row}_{column}.png and falls back to
        ''' blank.png when that file does not exist. At zoom 0 the column is forced to 0 and the
        ''' tile is drawn 1350 px tall, whatever the tile width.
        ''' </summary>
        Private Sub draw_map_image(ByRef dContext As DrawingContext, ByVal usePixels As Integer, ByVal x As Integer, ByVal y As Integer, ByVal curX As Integer, ByVal curY As Integer)
            Dim useSize = usePixels
            If fv.map.zoom = 0 Then
                useSize = 1350
            End If

            If fv.map.zoom = 0 AndAlso Not x = 0 Then
                x = 0
            End If

            Dim thePic As String = fv.productPath & "\Imagery\Maps\" & fv.map.zoom.ToString & "_" & y.ToString & "_" & x.ToString & ".png"
            Dim blankPic As String = fv.productPath & "\Imagery\Maps\blank.png"

            Dim useImageSource As ImageSource
            Dim theURI As Uri

            If IO.File.Exists(thePic) Then
                theURI = New Uri(thePic, UriKind.Absolute)
                useImageSource = New BitmapImage(theURI)
            Else
                theURI = New Uri(blankPic, UriKind.Absolute)
                useImageSource = New BitmapImage(theURI)
            End If

            Dim useRect As New Rect(curX, curY, usePixels, useSize)
            dContext.DrawImage(useImageSource, useRect)
        End Sub
        ''' <summary>
        ''' Uses the same column and height rules as draw_map_image but loads tiles from the Night
        ''' folder with a night_ prefix, without the blank-tile fallback.
        ''' </summary>
        Private Sub draw_city_image(ByRef dContext As DrawingContext, ByVal usePixels As Integer, ByVal x As Integer, ByVal y As Integer, ByVal curX As Integer, ByVal curY As Integer)
            Dim useSize = usePixels
            If fv.map.zoom = 0 Then
                useSize = 1350
            End If

            If fv.map.zoom = 0 AndAlso Not x = 0 Then
                x = 0
            End If

            Dim thePic As String = fv.productPath & "\Imagery\Maps\Night\night_" & fv.map.zoom.ToString & "_" & y.ToString & "_" & x.ToString & ".png"

            Dim useImageSource As ImageSource
            Dim theURI As Uri

            theURI = New Uri(thePic, UriKind.Absolute)
            useImageSource = New BitmapImage(theURI)

            Dim useRect As New Rect(curX, curY, usePixels, useSize)
            dContext.DrawImage(useImageSource, useRect)
        End Sub
        ''' <summary>
        ''' Fills the night polygon with black inside a clip of the same shape, then blurs the whole
        ''' visual by 50 px and draws it at 25% opacity, giving a soft darkening over the night
        ''' side.
        ''' </summary>
        Private Function draw_night_shadow() As DrawingVisual
            Dim nightVisual As New DrawingVisual
            Using dcNight As DrawingContext = nightVisual.RenderOpen
                dcNight.PushClip(shadowMask)
                dcNight.DrawGeometry(Brushes.Black, Nothing, shadowMask)
                dcNight.Pop()
            End Using
            nightVisual.Effect = blurEffect
            nightVisual.Opacity = 0.25
            Return nightVisual
        End Function
        ''' <summary>
        ''' Adds the warm glow effect to the city-light tiles that get_city_visual has already
        ''' clipped to the night area.
        ''' </summary>
        Private Function draw_city_lights() As DrawingVisual
            Dim nightVisual As DrawingVisual = get_city_visual()
            nightVisual.Effect = nightGlowEffect
            Return nightVisual
        End Function
        ''' <summary>
        ''' Uses the same row and column walk as draw_backgroundMap but loads the night tiles and
        ''' clips everything to shadowMask, so lights appear only where it is dark. The PushClip is
        ''' matched by the Pop before the context closes.
        ''' </summary>
        Private Function get_city_visual() As DrawingVisual
            Dim cityVisual As New DrawingVisual
            Using dcCity As DrawingContext = cityVisual.RenderOpen
                dcCity.PushClip(shadowMask)
                Dim screenWidth As Double = ActualWidth
                Dim screenHeight As Double = ActualHeight
                Dim startX As Double = screenWidth / 2 - fv.map.mapCorner.X
                Dim startY As Double = screenHeight / 2 - fv.map.mapCorner.Y
                Dim curY As Integer = CInt(startY)
                Dim curX As Integer = CInt(startX)
                Dim usePixels As Integer = fv.map.imgPixels

                For y As Integer = fv.map.mapLimits.minRow To fv.map.mapLimits.maxRow
                    curX = CInt(startX)
                    If fv.map.mapLimits.minColumn > fv.map.mapLimits.maxColumn Then
                        For x As Integer = fv.map.mapLimits.minColumn To fv.map.maxImagesLon
                            draw_city_image(dcCity, usePixels, x, y, curX, curY)
                            curX += usePixels
                        Next
                        For x As Integer = 0 To fv.map.mapLimits.maxColumn
                            draw_city_image(dcCity, usePixels, x, y, curX, curY)
                            curX += usePixels
                        Next
                    ElseIf fv.map.mapLimits.minColumn = fv.map.mapLimits.maxColumn AndAlso fv.map.imgPixels < ActualWidth Then
                        For x As Integer = fv.map.mapLimits.minColumn To fv.map.maxImagesLon
                            draw_city_image(dcCity, usePixels, x, y, curX, curY)
                            curX += usePixels
                        Next
                        For x As Integer = 0 To fv.map.mapLimits.minColumn
                            draw_city_image(dcCity, usePixels, x, y, curX, curY)
                            curX += usePixels
                        Next
                    Else
                        For x As Integer = fv.map.mapLimits.minColumn To fv.map.mapLimits.maxColumn
                            draw_city_image(dcCity, usePixels, x, y, curX, curY)
                            curX += usePixels
                        Next
                    End If
                    curY += usePixels
                Next
                dcCity.Pop()
            End Using
            Return cityVisual
        End Function
        ''' <summary>
        ''' Builds a filled, closed polygon from fv.map.sunPoints in screen pixels. At least one
        ''' point is needed, because item 0 starts the figure.
        ''' </summary>
        Private Function create_shadow_mask() As Geometry
            Dim shadowArea As New StreamGeometry
            Using sg As StreamGeometryContext = shadowArea.Open
                sg.BeginFigure(fv.map.sunPoints(0), True, True)
                For x As Integer = 1 To fv.map.sunPoints.Count - 1
                    sg.LineTo(fv.map.sunPoints(x), False, True)
                Next
            End Using
            shadowArea.Freeze()

            ' Checks whether the view runs past -180 (center west of 0) or past +180 (center east
            ' of 0). The test does not depend on the point, so the first iteration decides: with
            ' no crossing the single polygon is returned at once. Otherwise every point is shifted
            ' by one map width toward the wrapped side.
            Dim sa2 As New List(Of Point)
            For Each sp In fv.map.sunPoints
                If fv.map.mapCenter.Lon - _halfScreenLon < -180 AndAlso fv.map.mapCenter.Lon <= 0 Then
                    sa2.Add(New Point(sp.X - _maxX, sp.Y))
                ElseIf fv.map.mapCenter.Lon + _halfScreenLon > 180 AndAlso fv.map.mapCenter.Lon >= 0 Then
                    sa2.Add(New Point(sp.X + _maxX, sp.Y))
                Else
                    Return shadowArea
                End If
            Next
            Dim shadowArea2 As New StreamGeometry
            Using sg As StreamGeometryContext = shadowArea2.Open
                ' sa2 is non-empty here because the loop above only falls through after adding a
                ' point for each sun point.
                sg.BeginFigure(sa2(0), True, True)
                For x As Integer = 1 To sa2.Count - 1
                    sg.LineTo(sa2(x), False, True)
                Next
            End Using
            shadowArea2.Freeze()

            ' The union lets one geometry serve both as the fill and as the clip for the city
            ' lights, including the copy on the far side of the seam.
            Dim totalArea As New CombinedGeometry(GeometryCombineMode.Union, shadowArea, shadowArea2)
            totalArea.Freeze()

            Return totalArea
        End Function

        ''' <summary>
        ''' Draws named map labels that are on screen. colorIndex 0 means an 18 pt italic label in
        ''' the ocean brush at every zoom; any other value means an 11 pt normal label in the sea
        ''' brush, drawn only from zoom 2 up. These labels are not added to textLocations.
        ''' </summary>
        Private Function draw_map_labels() As DrawingVisual
            Dim labels As New DrawingVisual
            Using dc As DrawingContext = labels.RenderOpen
                For Each curLabel In fv.map.fvData.labels
                    If isLocationOnScreen(curLabel.loc) Then
                        Dim colorBrush As SolidColorBrush
                        Dim theTypeface As Typeface
                        Dim textSize As Double

                        colorBrush = IIf(curLabel.colorIndex = 0, vBrushes.globe.text_ocean, vBrushes.globe.text_sea)
                        theTypeface = IIf(curLabel.colorIndex = 0, Vars.fvItalicTypeFace, Vars.fvNormalTypeFace)
                        textSize = IIf(curLabel.colorIndex = 0, 18, 11)

                        Dim apt As New FormattedTextObject(curLabel.theLabel,
                                                               theTypeface,
                                                               textSize,
                                                               colorBrush)
                        ' Center alignment makes the x of the draw origin the middle of the text,
                        ' so each label is centered horizontally on its location, with its top
                        ' edge at that point.
                        apt.TextAlignment = TextAlignment.Center

                        If apt IsNot Nothing Then
                            ' The rolled conversion is used so a label in the wrapped part of the
                            ' view lands on the visible copy.
                            Dim ctrPoint = ConvertToPoint(curLabel.loc.Lat, curLabel.loc.Lon, False)
                            If curLabel.colorIndex <> 0 Then
                                If fv.map.zoom >= 2 Then
                                    dc.DrawText(apt, ctrPoint)
                                End If
                            Else
                                dc.DrawText(apt, ctrPoint)
                            End If
                        End If
                    End If
                Next
            End Using
            ' One effect on the whole visual halos every map label at once.
            labels.Effect = textWhiteEffect
            Return labels
        End Function
        ''' <summary>
        ''' Draws each border segment that passes isSegmentVisible as an open polyline. A
        ''' zoom-dependent outer pen comes first (border_1 up to zoom 3, border_2 at 4, border_3
        ''' above), then border_inner on top of it. Points come from the unrolled conversion so a
        ''' line is never split across the screen.
        ''' </summary>
        Private Function draw_map_borders() As DrawingVisual
            Dim borders As New DrawingVisual
            If fv.map.borders.Count > 0 Then
                Using dc As DrawingContext = borders.RenderOpen
                    For Each curBorder In fv.map.borders
                        If isSegmentVisible(curBorder) Then
                            'Draw the lines
                            Dim screenPoints As List(Of Point) = get_point_list(curBorder)
                            ' At least two points are needed to make a visible line.
                            If screenPoints.Count > 1 Then
                                Dim borderSegment As New StreamGeometry
                                Using sg As StreamGeometryContext = borderSegment.Open
                                    sg.BeginFigure(screenPoints.First, True, False)
                                    sg.PolyLineTo(screenPoints, True, True)
                                End Using
                                borderSegment.Freeze()
                                Select Case fv.map.zoom
                                    Case 0 To 3
                                        dc.DrawGeometry(Nothing, Vars.utlPens.globe.border_1, borderSegment)
                                    Case 4
                                        dc.DrawGeometry(Nothing, Vars.utlPens.globe.border_2, borderSegment)
                                    Case Else
                                        dc.DrawGeometry(Nothing, Vars.utlPens.globe.border_3, borderSegment)
                                End Select
                                dc.DrawGeometry(Nothing, Vars.utlPens.globe.border_inner, borderSegment)
                            End If

                            'Check to see if we need to draw another on the other side...
                            Dim screenPoints2 As New List(Of Point)
                            ' When the view straddles the seam, a second copy is drawn shifted by
                            ' one map width. Example at zoom 2 (_maxX 3200) with center -170: a
                            ' point at 175 maps to about W/2 + 3067 px, off screen, and its
                            ' shifted copy lands at about W/2 - 133, 15 degrees west of center.
                            If fv.map.mapCenter.Lon - _halfScreenLon < -180 AndAlso fv.map.mapCenter.Lon <= 0 Then
                                For Each curPt In screenPoints
                                    screenPoints2.Add(New Point(curPt.X - _maxX, curPt.Y))
                                Next
                            ElseIf fv.map.mapCenter.Lon + _halfScreenLon > 180 AndAlso fv.map.mapCenter.Lon >= 0 Then
                                For Each curPt In screenPoints
                                    screenPoints2.Add(New Point(curPt.X + _maxX, curPt.Y))
                                Next
                            End If

                            ' Empty when the view does not cross the seam, so nothing extra is
                            ' drawn.
                            If screenPoints2.Count > 0 Then
                                Dim borderSegment2 As New StreamGeometry
                                Using sg As StreamGeometryContext = borderSegment2.Open
                                    sg.BeginFigure(screenPoints2.First, True, False)
                                    sg.PolyLineTo(screenPoints2, True, True)
                                End Using
                                borderSegment2.Freeze()

                                Select Case fv.map.zoom
                                    Case 0 To 3
                                        dc.DrawGeometry(Nothing, Vars.utlPens.globe.border_1, borderSegment2)
                                    Case 4
                                        dc.DrawGeometry(Nothing, Vars.utlPens.globe.border_2, borderSegment2)
                                    Case Else
                                        dc.DrawGeometry(Nothing, Vars.utlPens.globe.border_3, borderSegment2)
                                End Select
                                dc.DrawGeometry(Nothing, Vars.utlPens.globe.border_inner, borderSegment2)
                            End If
                        End If
                    Next
                End Using
            End If
            Return borders
        End Function

        ''' <summary>
        ''' Adds one child visual per airport, including off-screen ones, which stay empty; each
        ''' child keeps its airport in the apt property.
        ''' </summary>
        Private Function draw_airport_symbols() As DrawingVisual
            Dim annotations As New DrawingVisual
            For Each curAirport In fv.map.airports
                annotations.Children.Add(draw_individual_airport(curAirport))
            Next
            Return annotations
        End Function
        ''' <summary>
        ''' The symbol size grows with zoom: radius 1 at zooms 1 and 2, 1.5 at 3, and 3 with a white
        ''' outline at 4. Any other zoom, 0 included, gets radius 4 with an outline. Blue marks
        ''' airports with hasIntl and magenta marks the rest.
        ''' </summary>
        Private Function draw_individual_airport(ByVal ai As fltinfo.airport_information) As DrawingFlightViewIndividualAirport
            Dim dv As New DrawingFlightViewIndividualAirport With {.apt = ai}
            Using dc As DrawingContext = dv.RenderOpen
                If isLocationOnScreen(ai.loc) Then
                    Dim ctrPoint = ConvertToPoint(ai.loc.Lat, ai.loc.Lon, False)
                    Select Case fv.map.zoom
                        Case 1, 2
                            If ai.hasIntl Then
                                dc.DrawEllipse(Vars.utlBrushes.globe.blue_airport, Nothing, ctrPoint, 1.0, 1.0)
                            Else
                                dc.DrawEllipse(Vars.utlBrushes.globe.magenta_airport, Nothing, ctrPoint, 1.0, 1.0)
                            End If
                        Case 3
                            If ai.hasIntl Then
                                dc.DrawEllipse(Vars.utlBrushes.globe.blue_airport, Nothing, ctrPoint, 1.5, 1.5)
                            Else
                                dc.DrawEllipse(Vars.utlBrushes.globe.magenta_airport, Nothing, ctrPoint, 1.5, 1.5)
                            End If
                        Case 4
                            If ai.hasIntl Then
                                dc.DrawEllipse(Vars.utlBrushes.globe.blue_airport, Vars.utlPens.globe.white05, ctrPoint, 3.0, 3.0)
                            Else
                                dc.DrawEllipse(Vars.utlBrushes.globe.magenta_airport, Vars.utlPens.globe.white05, ctrPoint, 3.0, 3.0)
                            End If
                            ' From zoom 4 up the symbol's square is registered so that airport
                            ' labels, placed later in the same rebuild, do not cover it.
                            textLocations.Add(New Rect(ctrPoint.X - 3, ctrPoint.Y - 3, 6, 6))
                        Case Else
                            If ai.hasIntl Then
                                dc.DrawEllipse(Vars.utlBrushes.globe.blue_airport, Vars.utlPens.globe.white05, ctrPoint, 4.0, 4.0)
                            Else
                                dc.DrawEllipse(Vars.utlBrushes.globe.magenta_airport, Vars.utlPens.globe.white05, ctrPoint, 4.0, 4.0)
                            End If
                            textLocations.Add(New Rect(ctrPoint.X - 3.5, ctrPoint.Y - 3.5, 7, 7))
                    End Select
                End If
            End Using
            Return dv
        End Function
        ''' <summary>
        ''' Airport labels appear from zoom 4: the IATA code at zoom 4 and the full name above, 14
        ''' pt for large airports and 12 pt otherwise. Each label tries up to 96 positions, at
        ''' distances 20, 30, 40 and 50 and 24 angles each, and takes the first one that overlaps
        ''' nothing in textLocations. A label with no free position is not drawn.
        ''' </summary>
        Private Function draw_airport_labels() As DrawingVisual
            Dim labels As New DrawingVisual
            If fv.map.zoom >= 4 Then
                Using dc As DrawingContext = labels.RenderOpen
                    For Each curAirport In fv.map.airports
                        If isLocationOnScreen(curAirport.loc) Then
                            Dim ctrPoint = ConvertToPoint(curAirport.loc.Lat, curAirport.loc.Lon, False)
                            Dim font As Double = IIf(curAirport.isLarge, 14, 12)
                            Dim useText As String = IIf(fv.map.zoom = 4, curAirport.iata, curAirport.name)
                            Dim apt As New FormattedTextObject(useText,
                                                               Vars.fvSemiBoldTypeFace,
                                                               font,
                                                               Vars.utlBrushes.globe.white_airport)
                            Dim textWidth = apt.WidthIncludingTrailingWhitespace
                            ' Baseline rather than full height is used as the label height for
                            ' placement and collision.
                            Dim textHeight = apt.Baseline

                            Dim placedLabel As Boolean = False
                            For dist = 20 To 50 Step 10
                                For angle = 0.0 To 345.0 Step 15.0
                                    ' The ellipse passed in is the text size grown by the
                                    ' distance, so TextCheckPoint returns the top-left corner for
                                    ' text that keeps clear of the airport by about half that
                                    ' distance.
                                    Dim possPos = TextCheckPoint(textWidth + dist, textHeight + dist, ctrPoint, angle, dist)
                                    Dim curPos = New Rect(possPos, New Size(textWidth, textHeight))
                                    If IsTextspaceAvailable(curPos) Then
                                        dc.DrawText(apt, New Point(curPos.Left, curPos.Top))
                                        ' The stored rectangle is 2 px larger on every side than
                                        ' the text, which keeps later labels from crowding it.
                                        textLocations.Add(New Rect(curPos.Left - 2,
                                                                   curPos.Top - 2,
                                                                   textWidth + 4,
                                                                   textHeight + 4))
                                        placedLabel = True
                                        Exit For
                                    End If
                                Next
                                If placedLabel Then Exit For
                            Next
                        End If
                    Next
                End Using
            End If
            ' The effect is set even when no label was drawn.
            labels.Effect = textBlackEffect
            Return labels
        End Function

        ''' <summary>
        ''' Draws every on-screen aircraft from acft with the heavy shape for equip "H", the medium
        ''' shape for "M" and the small shape for any other code. The shapes come from
        ''' reset_aircraft_geometry and must have been built first.
        ''' </summary>
        Private Function draw_aircraft() As DrawingVisual
            Dim annotations As New DrawingVisual
            For Each curAircraft In acft
                If isLocationOnScreen(curAircraft.curPosInfo.loc) Then
                    Dim ctrPoint = ConvertToPoint(curAircraft.curPosInfo.loc.Lat, curAircraft.curPosInfo.loc.Lon, False)
                    Select Case curAircraft.equip
                        Case "H"
                            annotations.Children.Add(draw_single_aircraft(heavyGeo, ctrPoint, curAircraft))
                        Case "M"
                            annotations.Children.Add(draw_single_aircraft(mediumGeo, ctrPoint, curAircraft))
                        Case Else
                            annotations.Children.Add(draw_single_aircraft(smallGeo, ctrPoint, curAircraft))
                    End Select
                End If
            Next
            Return annotations
        End Function

        ''' <summary>
        ''' Shapes are built around (100, 100) in a 200x200 box. The rotation turns the shape about
        ''' that point by the heading, and the translate pushed outside it then moves that point
        ''' onto ctrPoint. Positive angles turn clockwise on screen because y grows downward.
        ''' </summary>
        Private Function draw_single_aircraft(ByVal streamGeo As StreamGeometry,
                                              ByVal ctrPoint As Point,
                                              ByRef df As fltinfo.aircraft_drawing_information) As DrawingVisual
            Dim acft As New DrawingVisual
            Dim halfScreenX As Integer = CInt(CLng(ActualWidth) \ 2)
            Dim halfScreenY As Integer = CInt(CLng(ActualHeight) \ 2)

            Dim rotTransform As New RotateTransform(df.curPosInfo.hdg, 100, 100)
            Dim acftTransform As New TranslateTransform(ctrPoint.X - 100, ctrPoint.Y - 100)
            Using dc As DrawingContext = acft.RenderOpen
                dc.PushTransform(acftTransform)
                dc.PushTransform(rotTransform)
                dc.DrawGeometry(Vars.utlBrushes.globe.aircraft, Vars.utlPens.globe.aircraft, streamGeo)
                dc.Pop()
                dc.Pop()
            End Using
            Return acft
        End Function
        ''' <summary>
        ''' Draws a red crosshair at the control center: a circle of radius 3 with four ticks from 6
        ''' to 12 px out. The pen alpha is 178 of 255, and calling this also sets the whole
        ''' control's Opacity to 0.7.
        ''' </summary>
        Private Function draw_centerPoint() As DrawingVisual
            Dim pt As New DrawingVisual
            Me.Opacity = 0.7
            Dim pn As New Pen(New SolidColorBrush(Color.FromArgb(178, 255, 0, 0)), 1)
            Dim cp As New Point(ActualWidth / 2, ActualHeight / 2)
            Using dc = pt.RenderOpen
                dc.DrawEllipse(Nothing, pn, cp, 3, 3)
                dc.DrawLine(pn, New Point(cp.X, cp.Y - 12), New Point(cp.X, cp.Y - 6))
                dc.DrawLine(pn, New Point(cp.X, cp.Y + 12), New Point(cp.X, cp.Y + 6))
                dc.DrawLine(pn, New Point(cp.X - 12, cp.Y), New Point(cp.X - 6, cp.Y))
                dc.DrawLine(pn, New Point(cp.X + 12, cp.Y), New Point(cp.X + 6, cp.Y))
            End Using
            Return pt
        End Function

        ''' <summary>
        ''' A zero width or height means layout has not run yet; DrawMap skips all drawing until
        ''' both are positive.
        ''' </summary>
        Private Function DrawSizeValid() As Boolean
            If ActualHeight > 0 AndAlso ActualWidth > 0 Then
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' A linear projection about the center. For example, at zoom 2 (3200x1600) with width
        ''' 1000, height 600, center (0, 0) and a point at latitude 10, longitude 20: x = 500 +
        ''' 20*3200/360 ≈ 677.8 and y = 300 - 10*1600/180 ≈ 211.1. The half sizes use integer
        ''' division, so a width of 1001 gives 500.
        ''' </summary>
        Private Function ConvertToPoint(ByVal lat As Double, ByVal lon As Double, ByVal suppressRoll As Boolean) As Point
            Dim londiff = fv.map.mapCenter.Lon - lon
            Dim latdiff = lat - fv.map.mapCenter.Lat
            Dim xOnScreen = CLng(ActualWidth) \ 2 - londiff * _maxX / 360
            Dim yOnScreen = CLng(ActualHeight) \ 2 - latdiff * _maxY / 180
            ' Rolling applies only when the view crosses the seam: a point that falls outside 0 to
            ' the control width is moved by one map width toward the wrapped side. suppressRoll
            ' keeps the raw position for callers that draw their own shifted copy.
            If Not suppressRoll Then
                If fv.map.mapCenter.Lon - _halfScreenLon < -180 AndAlso fv.map.mapCenter.Lon <= 0 Then
                    If xOnScreen >= 0 AndAlso xOnScreen <= ActualWidth Then
                        Return New Point(xOnScreen, yOnScreen)
                    Else
                        Return New Point(xOnScreen - _maxX, yOnScreen)
                    End If
                ElseIf fv.map.mapCenter.Lon + _halfScreenLon > 180 AndAlso fv.map.mapCenter.Lon >= 0 Then
                    If xOnScreen >= 0 AndAlso xOnScreen <= ActualWidth Then
                        Return New Point(xOnScreen, yOnScreen)
                    Else
                        Return New Point(xOnScreen + _maxX, yOnScreen)
                    End If
                Else
                    Return New Point(xOnScreen, yOnScreen)
                End If
            Else
                Return New Point(xOnScreen, yOnScreen)
            End If
        End Function
        ''' <summary>
        ''' Bounding-box test of a border segment against the view corners in mapCoordinates. Flags
        ''' record whether the segment's min and max latitude and longitude each fall inside the
        ''' view. Longitude uses the two ranges blc.Lon to 180 and -180 to brc.Lon when the view
        ''' crosses the seam.
        ''' </summary>
        Private Function isSegmentVisible(ByRef seg As flightview.border_information) As Boolean
            'Start by checking to see if the minimum and maximum latitudes are within the screen border
            Dim startInSegLat As Boolean = False
            Dim endInSegLat As Boolean = False
            If seg.minmax.minLat >= fv.map.mapCoordinates.blc.Lat AndAlso seg.minmax.minLat <= fv.map.mapCoordinates.tlc.Lat Then
                startInSegLat = True
            End If
            If seg.minmax.maxLat >= fv.map.mapCoordinates.blc.Lat AndAlso seg.minmax.maxLat <= fv.map.mapCoordinates.tlc.Lat Then
                endInSegLat = True
            End If

            'Next check to see if the minimum and maximum longitudes are within the screen border
            Dim startInSegLon As Boolean = False
            Dim endInSegLon As Boolean = False
            ' A top-left longitude east of the top-right one means the view crosses the ±180 line.
            If fv.map.mapCoordinates.tlc.Lon > fv.map.mapCoordinates.trc.Lon Then
                'Map is crossing over 180/-180 line
                If (seg.minmax.minLon >= fv.map.mapCoordinates.blc.Lon And seg.minmax.minLon <= 180) Or (seg.minmax.minLon >= -180 And seg.minmax.minLon <= fv.map.mapCoordinates.brc.Lon) Then
                    startInSegLon = True
                End If
                If (seg.minmax.maxLon >= fv.map.mapCoordinates.blc.Lon And seg.minmax.maxLon <= 180) Or (seg.minmax.maxLon >= -180 And seg.minmax.maxLon <= fv.map.mapCoordinates.brc.Lon) Then
                    endInSegLon = True
                End If
            Else
                'Map is not crossing the 180/-180 line
                If seg.minmax.minLon >= fv.map.mapCoordinates.blc.Lon And seg.minmax.minLon <= fv.map.mapCoordinates.brc.Lon Then
                    startInSegLon = True
                End If
                If seg.minmax.maxLon >= fv.map.mapCoordinates.blc.Lon And seg.minmax.maxLon <= fv.map.mapCoordinates.brc.Lon Then
                    endInSegLon = True
                End If
            End If

            'By this time, we should be able to know if our segment exists within the screen bounding box. If so, we should return true
            If startInSegLat And (startInSegLon Or endInSegLon) Then Return True
            If endInSegLat And (startInSegLon Or endInSegLon) Then Return True
            If (startInSegLon Or endInSegLon) And seg.minmax.minLat < fv.map.mapCoordinates.blc.Lat And seg.minmax.maxLat > fv.map.mapCoordinates.tlc.Lat Then Return True
            If (startInSegLat Or endInSegLat) And fv.map.mapCoordinates.tlc.Lon <= fv.map.mapCoordinates.trc.Lon And seg.minmax.minLon < fv.map.mapCoordinates.blc.Lon And seg.minmax.maxLon > fv.map.mapCoordinates.brc.Lon Then Return True

            'Lastly, we should check to make sure a box doesn't come between the center of the screen
            If (seg.minmax.maxLat > fv.map.mapCoordinates.tlc.Lat And
                seg.minmax.minLat < fv.map.mapCoordinates.blc.Lat And
                seg.minmax.minLon < fv.map.mapCoordinates.blc.Lon And
                seg.minmax.maxLon > fv.map.mapCoordinates.brc.Lon) Then Return True

            Return False
        End Function
        ''' <summary>
        ''' Uses the edges DrawMap set, with inclusive bounds. With a wrapped view such as left 170
        ''' and right -160, longitudes 175 and -165 count as visible and 0 does not.
        ''' </summary>
        Private Function isLocationOnScreen(ByVal loc As Location) As Boolean
            If _topLatitude >= loc.Lat AndAlso _bottomLatitude <= loc.Lat Then
                If _leftLongitude > _rightLongitude Then
                    If _leftLongitude <= loc.Lon AndAlso loc.Lon <= 180 Then
                        Return True
                    Else
                        If loc.Lon >= -180 AndAlso _rightLongitude >= loc.Lon Then
                            Return True
                        End If
                    End If
                Else
                    If _leftLongitude <= loc.Lon AndAlso _rightLongitude >= loc.Lon Then
                        Return True
                    End If
                End If
            End If

            Return False
        End Function
        ''' <summary>
        ''' Points are converted with suppressRoll True so a border line keeps continuous x values;
        ''' rolling single points would split it across the screen.
        ''' </summary>
        Private Function get_point_list(ByRef seg As flightview.border_information) As List(Of Point)
            Dim pointList As New List(Of Point)
            For Each curPoint In seg.pt
                pointList.Add(ConvertToPoint(curPoint.Lat, curPoint.Lon, True))
            Next
            Return pointList
        End Function
        ''' <summary>
        ''' Finds the point on an ellipse with half axes wid/2 and ht/2 around ctrPoint in the
        ''' direction of angle. It then returns the top-left corner of a text box centered there,
        ''' since the offset works out to half the text size. Example with angle 0: tan is 0, so the
        ''' ellipse point is (ctr.X + wid/2, ctr.Y) and the label starts offsetAmount/2 to the
        ''' right, centered vertically. 90 degrees lies below the center.
        ''' </summary>
        Private Function TextCheckPoint(ByVal wid As Double, ByVal ht As Double, ByVal ctrPoint As Point, ByVal angle As Double, ByVal offsetAmount As Double) As Point
            Dim radAngle = DegreesToRadians(angle)
            Dim w = wid / 2
            Dim h = ht / 2
            Dim tanVal = Math.Tan(radAngle)
            Dim rVal As Double = Math.Sqrt(h ^ 2 + w ^ 2 * tanVal ^ 2)
            Dim offsetVector As New Vector(wid / 2 - offsetAmount / 2, ht / 2 - offsetAmount / 2)

            Dim xVal As Double = w * h / rVal
            Dim yVal = (w * h * Math.Tan(radAngle)) / rVal
            ' The tangent alone cannot tell opposite quadrants apart, so both results are negated
            ' between 90 and 270. Where case ranges share an end value, the first matching case is
            ' used.
            Select Case angle
                Case 0 To 90
                    xVal = w * h / rVal
                    yVal = (w * h * Math.Tan(radAngle)) / rVal
                Case 90 To 180
                    xVal = -(w * h / rVal)
                    yVal = -(w * h * Math.Tan(radAngle)) / rVal
                Case 180 To 270
                    xVal = -(w * h / rVal)
                    yVal = -(w * h * Math.Tan(radAngle)) / rVal
                Case Else
                    xVal = w * h / rVal
                    yVal = (w * h * Math.Tan(radAngle)) / rVal
            End Select
            Dim z0 = New Point(ctrPoint.X + xVal, ctrPoint.Y + yVal)
            Return New Point(z0.X - offsetVector.X, z0.Y - offsetVector.Y)
        End Function
        ''' <summary>
        ''' True when no recorded rectangle intersects the candidate, which includes the case of an
        ''' empty list.
        ''' </summary>
        Private Function IsTextspaceAvailable(ByVal testRect As Rect) As Boolean
            Return textLocations.All(Function(t) Not t.IntersectsWith(testRect))
        End Function

        ''' <summary>
        ''' The shapes are scaled for the current zoom, so this must run again after a zoom change
        ''' for aircraft to get the new size.
        ''' </summary>
        Private Sub reset_aircraft_geometry()
            heavyGeo = Nothing
            mediumGeo = Nothing
            smallGeo = Nothing

            heavyGeo = create_aircraft_geometery(_acftHeavy)
            mediumGeo = create_aircraft_geometery(_acftMedium)
            smallGeo = create_aircraft_geometery(_acftSmall)
        End Sub

        ''' <summary>
        ''' Each point is a polar pair (angle in degrees, distance) around (100, 100), divided by a
        ''' zoom factor: 4 at zooms 0 and 1, 3 at 2, 2 at 3 and 2.5 otherwise. Example at zoom 2
        ''' with angle 90 and distance 40: the angle becomes 89.9, x = Fix(100.02) = 100 and y =
        ''' Fix(100 - 13.33) = 86.
        ''' </summary>
        Private Function create_aircraft_geometery(ByRef theAircraft As flightview_aircraft) As StreamGeometry
            Dim rotAirAmount As Double = 0.1
            Dim ctrCoord As New Point(100, 100)
            Dim streamGeo As New StreamGeometry
            Dim scalingFactor As Double = 2.5
            Select Case fv.map.zoom
                Case 0, 1
                    scalingFactor = 4
                Case 2
                    scalingFactor = 3
                Case 3
                    scalingFactor = 2
            End Select
            Using sg As StreamGeometryContext = streamGeo.Open
                ' Each angle is turned back by 0.1 degree; only results at or above 360 are
                ' wrapped, while negative angles are left as they are since cosine and sine accept
                ' them.
                Dim angle = theAircraft.points(0).angle + -1.0 * rotAirAmount
                If angle >= 360.0 Then
                    angle = angle - 360.0
                End If

                Dim useCoord As New Point
                useCoord.X = Fix(Math.Cos(DegreesToRadians(angle)) * (theAircraft.points(0).dist / scalingFactor) + ctrCoord.X)
                ' Sine is subtracted because screen y grows downward, so angles run
                ' counterclockwise on screen; Fix truncates toward zero.
                useCoord.Y = Fix(ctrCoord.Y - Math.Sin(DegreesToRadians(angle)) * theAircraft.points(0).dist / scalingFactor)

                ' The figure is filled and closed, so the last point joins back to the first.
                sg.BeginFigure(useCoord, True, True)
                For j As Integer = 1 To theAircraft.points.Count - 1
                    angle = theAircraft.points(j).angle + -1.0 * rotAirAmount
                    If angle >= 360.0 Then
                        angle = angle - 360.0
                    End If
                    Dim useCoord2 As New Point
                    useCoord2.X = Fix(Math.Cos(DegreesToRadians(angle)) * (theAircraft.points(j).dist / scalingFactor) + ctrCoord.X)
                    useCoord2.Y = Fix(ctrCoord.Y - Math.Sin(DegreesToRadians(angle)) * theAircraft.points(j).dist / scalingFactor)

                    sg.LineTo(useCoord2, False, True)
                Next
            End Using
            ' Frozen so the cached shape can be shared by every aircraft visual drawn from it.
            If streamGeo.CanFreeze Then streamGeo.Freeze()
            Return streamGeo
        End Function
    End Class
End Namespace
