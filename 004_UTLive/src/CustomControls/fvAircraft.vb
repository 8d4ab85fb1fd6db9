' Draws the live aircraft layer of a flat world map as a WPF element that holds its own visual
' tree. Bindings to the view model supply the flight list, zoom, map centre, brushes and pens.
' Only a change to the update-trigger property starts a redraw. DrawMap derives the scale and the
' visible longitude and latitude window from zoom and size. It then rebuilds one DrawingVisual
' holding the selected flight's plan, its waypoints, all aircraft and a centre crosshair, and
' swaps it in as the only child. Clicks are hit-tested against the drawn aircraft visuals, and the
' chosen ID is passed to the view model's selection command.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports AviationMath

Namespace CustomControls
Public Class fvAircraft
    Inherits FrameworkElement
    ''' <summary>
    ''' Filled by MyHitTestResult during one hit test and cleared before each click's test, so it
    ''' only ever holds the current click's hits.
    ''' </summary>
    Private ReadOnly hitResultsList As New List(Of Object)
    ''' <summary>
    ''' ID of the selected aircraft, or empty for none. It is set by clicks and cleared in DrawMap
    ''' when the view model no longer has a selected flight.
    ''' </summary>
    Private _selectedID As String = String.Empty
    ''' <summary>
    ''' Holds at most one DrawingVisual after each DrawMap, because the collection is cleared before
    ''' the new drawing is added.
    ''' </summary>
    Private ReadOnly visualChildren As VisualCollection
    Private ReadOnly vm As utlive_ViewModel

    ''' <summary>
    ''' Shape sources, one per equipment level, each paired with the Geo field of the same class
    ''' below. reset_aircraft_geometry turns each into a geometry.
    ''' </summary>
    Private _acftUltra As New DataContainers.drawing_objects.flightview_aircraft(0)
    Private _acftHeavy As New DataContainers.drawing_objects.flightview_aircraft(1)
    Private _acftMedium As New DataContainers.drawing_objects.flightview_aircraft(2)
    Private _acftNormal As New DataContainers.drawing_objects.flightview_aircraft(3)
    Private _acftDash As New DataContainers.drawing_objects.flightview_aircraft(4)
    Private _acftTurbo As New DataContainers.drawing_objects.flightview_aircraft(5)
    Private _acftRJ As New DataContainers.drawing_objects.flightview_aircraft(6)
    Private _acftBiz As New DataContainers.drawing_objects.flightview_aircraft(7)
    Private _acftTwin As New DataContainers.drawing_objects.flightview_aircraft(8)
    Private _acftLight As New DataContainers.drawing_objects.flightview_aircraft(9)

    ''' <summary>
    ''' Cached outline geometries, rebuilt only when the zoom changes, because their size depends on
    ''' zoom. They are shared by every aircraft of that class.
    ''' </summary>
    Private ultraGeo As StreamGeometry
    Private heavyGeo As StreamGeometry
    Private mediumGeo As StreamGeometry
    Private normalGeo As StreamGeometry
    Private dashGeo As StreamGeometry
    Private turboGeo As StreamGeometry
    Private rjGeo As StreamGeometry
    Private bizGeo As StreamGeometry
    Private twinGeo As StreamGeometry
    Private lightGeo As StreamGeometry

    ''' <summary>
    ''' Pixel width and height of the whole world at the current zoom, so one degree of longitude is
    ''' _maxX / 360 pixels.
    ''' </summary>
    Private _maxX As Integer = 0
    Private _maxY As Integer = 0
    ''' <summary>
    ''' Visible window in degrees, recomputed on each DrawMap. The left longitude is greater than
    ''' the right one when the view spans the 180 meridian.
    ''' </summary>
    Private _halfScreenLon As Double = 0.0
    Private _halfScreenLat As Double = 0.0
    Private _leftLongitude As Double = 0.0
    Private _rightLongitude As Double = 0.0
    Private _topLatitude As Double = 0.0
    Private _bottomLatitude As Double = 0.0
    ''' <summary>
    ''' Starts at -1, which no zoom level matches, so the first DrawMap always builds the
    ''' geometries.
    ''' </summary>
    Private _prevZoom As Integer = -1

    Private ShadowEffect As DropShadowEffect
    Private WhiteBlurEffect As DropShadowEffect

    ' Create a collection of child visual objects. 
    Sub New()
        visualChildren = New VisualCollection(Me)

        ' The view model must be reachable as a resource keyed "utlvm" when the control is
        ' constructed, because FindResource throws if the key is not found.
        vm = DirectCast(FindResource("utlvm"), utlive_ViewModel)
        SetupBindings()

        ' Frozen effects are immutable and can be reused by every new visual that DrawMap builds.
        ShadowEffect = New DropShadowEffect With {.BlurRadius = 2.0, .Direction = 0, .ShadowDepth = 1, .Opacity = 0.5, .RenderingBias = RenderingBias.Performance, .Color = Color.FromArgb(255, 0, 0, 0)}
        If ShadowEffect.CanFreeze Then ShadowEffect.Freeze()

        WhiteBlurEffect = New DropShadowEffect With {.BlurRadius = 6.0, .Direction = 0, .ShadowDepth = 0, .Opacity = 1, .RenderingBias = RenderingBias.Performance, .Color = Color.FromArgb(255, 255, 255, 255)}
        If WhiteBlurEffect.CanFreeze Then WhiteBlurEffect.Freeze()

    End Sub

    ''' <summary>
    ''' Overriding the child count and GetVisualChild exposes the DrawingVisual in visualChildren to
    ''' WPF, so it is rendered and can be hit-tested.
    ''' </summary>
    Protected Overrides ReadOnly Property VisualChildrenCount As Integer
        Get
            Return visualChildren.Count
        End Get
    End Property
    Protected Overrides Function GetVisualChild(index As Integer) As Visual
        If index < 0 OrElse index >= visualChildren.Count Then _
        Throw New ArgumentOutOfRangeException("index")
        Return visualChildren(index)
    End Function
    ''' <summary>
    ''' A transparent rectangle over the full size makes every point of the element hit-testable.
    ''' Without it, clicks on empty map would not raise MouseLeftButtonDown, and nothing could be
    ''' deselected.
    ''' </summary>
    Protected Overrides Sub OnRender(drawingContext As DrawingContext)
        drawingContext.DrawRectangle(Brushes.Transparent, Nothing, New Rect(0.0, 0.0, ActualWidth, ActualHeight))
        MyBase.OnRender(drawingContext)
    End Sub


    ''' <summary>
    ''' Brushes and pens bind two-way. The others are one-way reads from the view model. Only
    ''' updateTrigger has a change callback, so new zoom, centre or flight data is drawn only after
    ''' fvAircraftUpdated changes.
    ''' </summary>
    Private Sub SetupBindings()
        SetSingleBinding(vm, "fv", fvProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "fv.sim.drawFlights", acftProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "fv.map.zoom", zoomProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "fv.map.mapCenter", mapCenterProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "fv.map.fvAircraftUpdated", updateTriggerProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "var.utlBrushes", vBrushesProperty, BindingMode.TwoWay)
        SetSingleBinding(vm, "var.utlPens", vPensProperty, BindingMode.TwoWay)
    End Sub

    ''' <summary>
    ''' Binds one dependency property of this control to a path on the given view model.
    ''' </summary>
    Private Sub SetSingleBinding(ViewModel As utlive_ViewModel, bindingPath As String, dp As DependencyProperty, mode As BindingMode)
        Dim MyBinding = New Binding()
        MyBinding.Source = ViewModel
        MyBinding.Path = New PropertyPath(bindingPath)
        MyBinding.Mode = mode
        MyBinding.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
        BindingOperations.SetBinding(Me, dp, MyBinding)
    End Sub

    ''' <summary>
    ''' Collects every visual under the point and returns Continue, so the test runs through all
    ''' layers instead of stopping at the first hit.
    ''' </summary>
    Public Function MyHitTestResult(ByVal result As HitTestResult) As HitTestResultBehavior
        hitResultsList.Add(result.VisualHit)
        Return HitTestResultBehavior.[Continue]
    End Function

    ''' <summary>
    ''' Hits are reported topmost first, and the loop stops at the first aircraft visual. Clicking
    ''' the aircraft that is already selected clears the selection. Clicking where no aircraft is
    ''' hit also clears it, because newId stays empty.
    ''' </summary>
    Private Sub fvAircraft_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        hitResultsList.Clear()
        ' For hit testing: perform the hit testing routine. Calls callback for results.
        VisualTreeHelper.HitTest(Me, Nothing, New HitTestResultCallback(AddressOf MyHitTestResult), New PointHitTestParameters(Mouse.GetPosition(Me)))
        Dim newId = String.Empty
        Dim ID = _selectedID
        If hitResultsList.Count > 0 Then
            For Each fp As Object In hitResultsList
                If TypeOf fp Is DataContainers.drawing_objects.DrawingFlightViewAircraft Then
                    Dim fvac As DataContainers.drawing_objects.DrawingFlightViewAircraft = TryCast(fp, DataContainers.drawing_objects.DrawingFlightViewAircraft)
                    If fvac IsNot Nothing Then
                        If fvac.info.acID = _selectedID Then
                            'did click on same aircraft
                            newId = String.Empty
                        Else
                            newId = fvac.info.acID
                        End If
                    End If
                    Exit For
                End If
            Next
            _selectedID = newId
        Else
            _selectedID = String.Empty
        End If

        ' Passes the new ID to the view model even when it is empty, so the view model sees
        ' deselection as well.
        If (fv.setSelectedAircraft.CanExecute(Nothing)) Then fv.setSelectedAircraft.Execute(_selectedID)

    End Sub

    ''' <summary>
    ''' Does nothing until the element has a size and a flight list. Children added later draw on
    ''' top, so the plan lies under the aircraft and the crosshair is topmost.
    ''' </summary>
    Public Sub DrawMap()
        If DrawSizeValid() AndAlso acft IsNot Nothing Then
            Dim drawingVisual As New DrawingVisual

            ' World size doubles with each zoom step from 2 up. Zoom 0 and 1 share 1600x800, and
            ' any zoom above 4 uses 25600x12800.
            Select Case zoom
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

            ' Example: width 800 at zoom 2 gives 400*360/3200 = 45 degrees each side of centre. A
            ' centre at 170 then gives left 125 and right 215 - 360 = -145, which marks a view
            ' across the 180 meridian.
            _halfScreenLon = (ActualWidth \ 2) * 360 / _maxX
            _halfScreenLat = (ActualHeight \ 2) * 180 / _maxY
            _leftLongitude = CDbl(IIf(mapCenter.Lon - _halfScreenLon < -180, mapCenter.Lon - _halfScreenLon + CDbl(360), mapCenter.Lon - _halfScreenLon))
            _rightLongitude = CDbl(IIf(mapCenter.Lon + _halfScreenLon > 180, mapCenter.Lon + _halfScreenLon - CDbl(360), mapCenter.Lon + _halfScreenLon))
            ' Latitude is clamped at the poles instead of wrapped.
            _topLatitude = Math.Min(90, mapCenter.Lat + _halfScreenLat)
            _bottomLatitude = Math.Max(-90, mapCenter.Lat - _halfScreenLat)

            ' Geometry size depends on zoom, so it is rebuilt only when zoom differs from the last
            ' drawn value.
            If _prevZoom <> zoom Then reset_aircraft_geometry()

            ' A selection the view model has dropped (reset) is dropped here too.
            If fv.map.selectedSimFlight Is Nothing Then _selectedID = String.Empty

            ' The plan and waypoints are drawn only while an aircraft is selected.
            If _selectedID <> String.Empty Then
                'draw selected plan
                drawingVisual.Children.Add(draw_selected_plan())

                'draw selected plan waypoints 
                drawingVisual.Children.Add(draw_plan_waypoints())
            End If

            'draw aircraft
            drawingVisual.Children.Add(draw_aircraft())

            drawingVisual.Children.Add(draw_centerPoint())

            visualChildren.Clear()
            visualChildren.Add(drawingVisual)
            ' Recorded only after a successful draw, so the next zoom change is compared against
            ' the zoom actually drawn.
            _prevZoom = zoom
        End If
    End Sub

    ''' <summary>
    ''' Draws every on-screen aircraft except the selected one, then draws the selected one last so
    ''' it sits on top. Any exception is caught, and the visual is returned with whatever was added
    ''' before the failure.
    ''' </summary>
    Private Function draw_aircraft() As DrawingVisual
        Dim drawingVisual As New DrawingVisual

        Try
            ' When any aircraft is selected, all the others are drawn in the dark style.
            Dim haveSelected = CBool(IIf(_selectedID = String.Empty, False, True))
            ' ToList iterates over a copy, so changes to the bound collection during the loop do
            ' not break enumeration.
            For Each apinfo In acft.ToList
                If _selectedID <> String.Empty AndAlso _selectedID = apinfo.acID Then
                    'do not draw the selected aircraft here
                Else
                    If isLocationOnScreen(apinfo.curPosInfo.loc) Then
                        Dim ctrPoint = ConvertToPoint(apinfo.curPosInfo.loc.Lat, apinfo.curPosInfo.loc.Lon, False)
                        ' An equipment level with no matching case draws nothing.
                        Select Case apinfo.equip
                            Case areqEquipLevel.ultra
                                drawingVisual.Children.Add(draw_single_aircraft(ultraGeo, ctrPoint, apinfo, False, haveSelected))
                            Case areqEquipLevel.heavy
                                drawingVisual.Children.Add(draw_single_aircraft(heavyGeo, ctrPoint, apinfo, False, haveSelected))
                            Case areqEquipLevel.medium
                                drawingVisual.Children.Add(draw_single_aircraft(mediumGeo, ctrPoint, apinfo, False, haveSelected))
                            Case areqEquipLevel.normal
                                drawingVisual.Children.Add(draw_single_aircraft(normalGeo, ctrPoint, apinfo, False, haveSelected))
                            Case areqEquipLevel.dashEight
                                drawingVisual.Children.Add(draw_single_aircraft(dashGeo, ctrPoint, apinfo, False, haveSelected))
                            Case areqEquipLevel.turboprop
                                drawingVisual.Children.Add(draw_single_aircraft(turboGeo, ctrPoint, apinfo, False, haveSelected))
                            Case areqEquipLevel.regionalJet
                                drawingVisual.Children.Add(draw_single_aircraft(rjGeo, ctrPoint, apinfo, False, haveSelected))
                            Case areqEquipLevel.bizjet
                                drawingVisual.Children.Add(draw_single_aircraft(bizGeo, ctrPoint, apinfo, False, haveSelected))
                            Case areqEquipLevel.twinProp
                                drawingVisual.Children.Add(draw_single_aircraft(twinGeo, ctrPoint, apinfo, False, haveSelected))
                            Case areqEquipLevel.lightProp
                                drawingVisual.Children.Add(draw_single_aircraft(lightGeo, ctrPoint, apinfo, False, haveSelected))
                        End Select
                    End If
                End If
            Next

            ' The selected aircraft is rebuilt from the view model's selected flight rather than
            ' taken from acft. Its position and label come from that flight, with a "dep - arr"
            ' code description.
            If _selectedID <> String.Empty Then
                Dim sfltDesc = fv.map.selectedSimFlight.dep.iata & " - " & fv.map.selectedSimFlight.arr.iata
                Dim slctdFlight = New DataContainers.fltinfo.aircraft_drawing_information(fv.map.selectedSimFlight.acID, fv.map.selectedSimFlight.callsign, fv.map.selectedSimFlight.equip.drawSize, fv.map.selectedSimFlight.curSimPos, fv.map.selectedSimFlight.equip.code, sfltDesc)
                If isLocationOnScreen(slctdFlight.curPosInfo.loc) Then
                    Dim ctrPoint = ConvertToPoint(slctdFlight.curPosInfo.loc.Lat, slctdFlight.curPosInfo.loc.Lon, False)
                    Select Case slctdFlight.equip
                        Case areqEquipLevel.ultra
                            drawingVisual.Children.Add(draw_single_aircraft(ultraGeo, ctrPoint, slctdFlight, True, haveSelected))
                        Case areqEquipLevel.heavy
                            drawingVisual.Children.Add(draw_single_aircraft(heavyGeo, ctrPoint, slctdFlight, True, haveSelected))
                        Case areqEquipLevel.medium
                            drawingVisual.Children.Add(draw_single_aircraft(mediumGeo, ctrPoint, slctdFlight, True, haveSelected))
                        Case areqEquipLevel.normal
                            drawingVisual.Children.Add(draw_single_aircraft(normalGeo, ctrPoint, slctdFlight, True, haveSelected))
                        Case areqEquipLevel.dashEight
                            drawingVisual.Children.Add(draw_single_aircraft(dashGeo, ctrPoint, slctdFlight, True, haveSelected))
                        Case areqEquipLevel.turboprop
                            drawingVisual.Children.Add(draw_single_aircraft(turboGeo, ctrPoint, slctdFlight, True, haveSelected))
                        Case areqEquipLevel.regionalJet
                            drawingVisual.Children.Add(draw_single_aircraft(rjGeo, ctrPoint, slctdFlight, True, haveSelected))
                        Case areqEquipLevel.bizjet
                            drawingVisual.Children.Add(draw_single_aircraft(bizGeo, ctrPoint, slctdFlight, True, haveSelected))
                        Case areqEquipLevel.twinProp
                            drawingVisual.Children.Add(draw_single_aircraft(twinGeo, ctrPoint, slctdFlight, True, haveSelected))
                        Case areqEquipLevel.lightProp
                            drawingVisual.Children.Add(draw_single_aircraft(lightGeo, ctrPoint, slctdFlight, True, haveSelected))
                    End Select
                End If
            End If

            ' One drop shadow on the parent visual applies to all aircraft at once.
            drawingVisual.Effect = ShadowEffect
        Catch ex As Exception
        End Try

        Return drawingVisual
    End Function

    ''' <summary>
    ''' Geometries are built around (100,100), so the translation moves that centre onto ctrPoint.
    ''' Transforms pushed later apply first: the outline is rotated by heading around its centre,
    ''' doubled in size if selected, then translated.
    ''' </summary>
    Private Function draw_single_aircraft(streamGeo As StreamGeometry, ctrPoint As Point, ByRef df As DataContainers.fltinfo.aircraft_drawing_information, doSelected As Boolean, haveSelected As Boolean) As DataContainers.drawing_objects.DrawingFlightViewAircraft
        Dim acftVis As New DataContainers.drawing_objects.DrawingFlightViewAircraft With {.info = df}
        Dim dv = Me
        Dim ActualX = CInt(dv.ActualWidth \ 2)
        Dim ActualY = CInt(dv.ActualHeight \ 2)
        Dim rotateTransform = New RotateTransform(df.curPosInfo.hdg, 100, 100)
        Dim translateTransform = New TranslateTransform(ctrPoint.X - 100, ctrPoint.Y - 100)
        Using dc As DrawingContext = acftVis.RenderOpen()
            dc.PushTransform(translateTransform)
            dc.PushTransform(rotateTransform)
            If doSelected Then
                Dim scaleTransform = New ScaleTransform(2, 2, 100, 100)
                dc.PushTransform(scaleTransform)
                dc.DrawGeometry(dv.vBrushes.globe.selAircraft, dv.vPens.globe.selAircraft, streamGeo)
                ' Pops the scale. The two pops below remove the rotation and the translation,
                ' keeping pushes and pops balanced.
                dc.Pop()
            Else
                If haveSelected Then
                    dc.DrawGeometry(dv.vBrushes.globe.aircraft_dark, dv.vPens.globe.aircraft_dark, streamGeo)
                Else
                    dc.DrawGeometry(dv.vBrushes.globe.aircraft, dv.vPens.globe.aircraft, streamGeo)
                End If
            End If

            dc.Pop()
            dc.Pop()

        End Using
        Return acftVis
    End Function


    ''' <summary>
    ''' Draws the selected flight's route as a great-circle polyline, with a thick pen first and a
    ''' thin pen on top. Points come from ConvertToLocationPoint, which places each point within 180
    ''' degrees of the centre, without wrap-around.
    ''' </summary>
    Private Function draw_selected_plan() As DrawingVisual
        Dim dv = Me
        Dim drawingVisual As New DrawingVisual
        If _selectedID <> String.Empty Then
            Using dc As DrawingContext = drawingVisual.RenderOpen()
                Dim thePoints = dv.get_flight_plan_points(dv.fv.map.selectedSimFlight.flightPlan)
                ' At least two points are needed to form a line.
                If thePoints.Count > 1 Then
                    Dim planGeo = New StreamGeometry()
                    Using streamGeo = planGeo.Open()
                        streamGeo.BeginFigure(thePoints.First, True, False)
                        streamGeo.PolyLineTo(thePoints, True, True)
                    End Using
                    If planGeo.CanFreeze Then planGeo.Freeze()
                    dc.DrawGeometry(Nothing, dv.vPens.globe.planThick, planGeo)
                    dc.DrawGeometry(Nothing, dv.vPens.globe.planThin, planGeo)
                End If
                Dim xOffset = New List(Of Point)
                ' When the view spans the 180 meridian, a second copy shifted by one whole world
                ' width is drawn. That way the part of the route lying across the boundary also
                ' appears on the far side. The tests match the ones in ConvertToPoint.
                If dv.fv.map.mapCenter.Lon - dv._halfScreenLon < -180 AndAlso dv.fv.map.mapCenter.Lon <= 0 Then
                    For Each pt As Point In thePoints
                        xOffset.Add(New Point(pt.X - dv._maxX, pt.Y))
                    Next
                ElseIf dv.fv.map.mapCenter.Lon + dv._halfScreenLon > 180 AndAlso dv.fv.map.mapCenter.Lon >= 0 Then
                    For Each pt As Point In thePoints
                        xOffset.Add(New Point(pt.X + dv._maxX, pt.Y))
                    Next
                End If
                If xOffset.Count > 0 Then
                    Dim planGeo = New StreamGeometry()
                    Using streamGeo = planGeo.Open()
                        streamGeo.BeginFigure(xOffset.First, True, False)
                        streamGeo.PolyLineTo(xOffset, True, True)
                    End Using
                    If planGeo.CanFreeze Then planGeo.Freeze()
                    dc.DrawGeometry(Nothing, dv.vPens.globe.planThick, planGeo)
                    dc.DrawGeometry(Nothing, dv.vPens.globe.planThin, planGeo)
                End If
            End Using
        End If
        Return drawingVisual
    End Function

    ''' <summary>
    ''' Marks the inner legs of the selected plan and skips the first and last. A plan with fewer
    ''' than three legs draws no waypoints.
    ''' </summary>
    Private Function draw_plan_waypoints() As DrawingVisual
        Dim thisFV_Visual As New DrawingVisual
        For i = 1 To fv.map.selectedSimFlight.flightPlan.legs.Count - 2
            Dim fp As DataContainers.fltinfo.plan_leg_information = fv.map.selectedSimFlight.flightPlan.legs(i)
            thisFV_Visual.Children.Add(draw_individual_waypoint(ConvertToLocationPoint(fp.loc.Lat, fp.loc.Lon, True), fp.ident))

        Next
        Return thisFV_Visual
    End Function

    Private Function draw_individual_waypoint(thePoint As Point, ident As String) As DataContainers.drawing_objects.DrawingFlightViewWaypoint
        Dim thisFV_Visual As New DataContainers.drawing_objects.DrawingFlightViewWaypoint With {
            .ident = ident
        }

        Dim dv = Me
        Using dc As DrawingContext = thisFV_Visual.RenderOpen()


            ' Dot radius grows with zoom: 1.5 px up to zoom 2, then 2, 3 and 5.5.
            Select Case dv.fv.map.zoom
                Case 0, 1, 2
                    dc.DrawEllipse(dv.vBrushes.globe.waypoint, dv.vPens.globe.white05, thePoint, 1.5, 1.5)
                Case 3
                    dc.DrawEllipse(dv.vBrushes.globe.waypoint, dv.vPens.globe.white05, thePoint, 2, 2)
                Case 4
                    dc.DrawEllipse(dv.vBrushes.globe.waypoint, dv.vPens.globe.white05, thePoint, 3, 3)
                Case Else
                    dc.DrawEllipse(dv.vBrushes.globe.waypoint, dv.vPens.globe.white05, thePoint, 5.5, 5.5)
            End Select
        End Using
        Return thisFV_Visual
    End Function

    ''' <summary>
    ''' Draws the red crosshair at the element's centre: a 3 px ring with four ticks running from 6
    ''' to 12 px out. The visual's 0.7 opacity multiplies the pen colour's own alpha.
    ''' </summary>
    Private Function draw_centerPoint() As DrawingVisual
        Dim thisFV_Visual As New DrawingVisual
        thisFV_Visual.Opacity = 0.7
        Dim myPen = New Pen(New SolidColorBrush(Color.FromArgb(&HB2, &HFF, &H0, &H0)), 1)
        Dim ptCenter = New Point(ActualWidth / 2.0, ActualHeight / 2.0)
        Using dc As DrawingContext = thisFV_Visual.RenderOpen()
            dc.DrawEllipse(Nothing, myPen, ptCenter, 3, 3)
            dc.DrawLine(myPen, New Point(ptCenter.X, ptCenter.Y - 12), New Point(ptCenter.X, ptCenter.Y - 6))
            dc.DrawLine(myPen, New Point(ptCenter.X, ptCenter.Y + 12), New Point(ptCenter.X, ptCenter.Y + 6))
            dc.DrawLine(myPen, New Point(ptCenter.X - 12, ptCenter.Y), New Point(ptCenter.X - 6, ptCenter.Y))
            dc.DrawLine(myPen, New Point(ptCenter.X + 12, ptCenter.Y), New Point(ptCenter.X + 6, ptCenter.Y))
        End Using
        Return thisFV_Visual
    End Function

    ''' <summary>
    ''' Width and height are 0 before layout, and drawing then would divide the window into nothing.
    ''' </summary>
    Private Function DrawSizeValid() As Boolean
        If ActualHeight > 0 AndAlso ActualWidth > 0 Then
            Return True
        End If
        Return False
    End Function

    Public Shared ReadOnly fvProperty As DependencyProperty = _
        DependencyProperty.Register("fv", GetType(FV_ViewModel), GetType(fvAircraft))

    Public Shared ReadOnly zoomProperty As DependencyProperty = _
        DependencyProperty.Register("zoom", GetType(Integer), GetType(fvAircraft))

    Public Shared ReadOnly mapCenterProperty As DependencyProperty = _
        DependencyProperty.Register("mapCenter", GetType(Location), GetType(fvAircraft))

    Public Shared ReadOnly acftProperty As DependencyProperty = _
        DependencyProperty.Register("acft", GetType(ObservableCollection(Of DataContainers.fltinfo.aircraft_drawing_information)), GetType(fvAircraft))

    Public Shared ReadOnly vBrushesProperty As DependencyProperty = _
                DependencyProperty.Register("vBrushes", GetType(DataContainers.drawing_objects.DrawingBrushes), GetType(fvAircraft))
    Public Shared ReadOnly vPensProperty As DependencyProperty = _
                DependencyProperty.Register("vPens", GetType(DataContainers.drawing_objects.DrawingPens), GetType(fvAircraft))

    ''' <summary>
    ''' The only property with a change callback. Changing its bound value is what makes the control
    ''' redraw.
    ''' </summary>
    Public Shared ReadOnly updateTriggerProperty As DependencyProperty = _
            DependencyProperty.Register("updateTrigger", GetType(Integer), GetType(fvAircraft), New FrameworkPropertyMetadata(AddressOf updateTriggerProperty_Changed))

    Public Property fv() As FV_ViewModel
        Get
            Return CType(GetValue(fvProperty), FV_ViewModel)
        End Get
        Set(ByVal value As FV_ViewModel)
            SetValue(fvProperty, value)
        End Set
    End Property

    Public Property zoom() As Integer
        Get
            Return CInt(GetValue(zoomProperty))
        End Get
        Set(ByVal value As Integer)
            SetValue(zoomProperty, value)
        End Set
    End Property

    Public Property mapCenter() As Location
        Get
            Return CType(GetValue(mapCenterProperty), Location)
        End Get
        Set(ByVal value As Location)
            SetValue(mapCenterProperty, value)
        End Set
    End Property

    Public Property acft() As ObservableCollection(Of DataContainers.fltinfo.aircraft_drawing_information)
        Get
            Return CType(GetValue(acftProperty), ObservableCollection(Of DataContainers.fltinfo.aircraft_drawing_information))
        End Get
        Set(ByVal value As ObservableCollection(Of DataContainers.fltinfo.aircraft_drawing_information))
            SetValue(acftProperty, value)
        End Set
    End Property
    Public Property vBrushes() As DataContainers.drawing_objects.DrawingBrushes
        Get
            Return CType(GetValue(vBrushesProperty), DataContainers.drawing_objects.DrawingBrushes)
        End Get
        Set(ByVal value As DataContainers.drawing_objects.DrawingBrushes)
            SetValue(vBrushesProperty, value)
        End Set
    End Property
    Public Property vPens() As DataContainers.drawing_objects.DrawingPens
        Get
            Return CType(GetValue(vPensProperty), DataContainers.drawing_objects.DrawingPens)
        End Get
        Set(ByVal value As DataContainers.drawing_objects.DrawingPens)
            SetValue(vPensProperty, value)
        End Set
    End Property

    Public Property updateTrigger() As Integer
        Get
            Return CInt(GetValue(updateTriggerProperty))
        End Get
        Set(ByVal value As Integer)
            SetValue(updateTriggerProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Static callback required by the dependency property system. It forwards to the instance that
    ''' changed.
    ''' </summary>
    Private Shared Sub updateTriggerProperty_Changed(obj As System.Windows.DependencyObject, e As System.Windows.DependencyPropertyChangedEventArgs)
        Dim fvac As fvAircraft = TryCast(obj, fvAircraft)
        If fvac IsNot Nothing Then
            fvac.DrawMap()
        End If
    End Sub

    ''' <summary>
    ''' Latitude bounds are inclusive. When left is greater than right, the window spans the 180
    ''' meridian, and a longitude counts as visible if it lies from left up to 180 or from -180 up
    ''' to right.
    ''' </summary>
    Private Function isLocationOnScreen(ByVal loc As Location) As Boolean
        If _topLatitude >= loc.Lat AndAlso _bottomLatitude <= loc.Lat Then
            If _leftLongitude > _rightLongitude Then
                'map crosses the 180 boundary
                If _leftLongitude <= loc.Lon AndAlso loc.Lon <= 180 Then
                    Return True
                ElseIf loc.Lon >= -180 AndAlso _rightLongitude >= loc.Lon Then
                    Return True
                End If
            ElseIf _leftLongitude <= loc.Lon AndAlso _rightLongitude >= loc.Lon Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' x offset equals (centre lon - lon) * _maxX / 360 pixels from the middle. Example: width 800,
    ''' zoom 2, centre 170, lon -170 gives 400 - 340*8.89 = -2622. The view spans 180, so the point
    ''' is off-screen and one world width is added, giving 577.8, 20 degrees east of centre.
    ''' </summary>
    Private Function ConvertToPoint(ByVal lat As Double, ByVal lon As Double, ByVal suppressRoll As Boolean) As Point

        Dim x As Double = mapCenter.Lon - lon
        Dim y As Double = lat - mapCenter.Lat

        Dim xPos = CDbl(ActualWidth \ 2L) - x * _maxX / 360.0
        Dim yPos = CDbl(ActualHeight \ 2L) - y * _maxY / 180.0

        ' With suppressRoll True, the raw position is returned even if it lies a whole world width
        ' away.
        If suppressRoll = False Then
            If (mapCenter.Lon - _halfScreenLon < -180 AndAlso mapCenter.Lon <= 0) Then
                'map crosses the -180 boundary
                'make adjustments to rollover at 180
                If (xPos >= 0 AndAlso xPos <= ActualWidth) Then
                    Return New Point(xPos, yPos)
                Else
                    Return New Point(xPos - _maxX, yPos)
                End If
            ElseIf (mapCenter.Lon + _halfScreenLon > 180 AndAlso mapCenter.Lon >= 0) Then
                'map crosses the 180 boundary
                'make adjustments to rollover at 180
                If (xPos >= 0 AndAlso xPos <= ActualWidth) Then
                    Return New Point(xPos, yPos)
                Else
                    Return New Point(xPos + _maxX, yPos)
                End If
            Else
                Return New Point(xPos, yPos)
            End If
        Else
            Return New Point(xPos, yPos)
        End If

    End Function

    ''' <summary>
    ''' Like ConvertToPoint, but it first wraps the longitude difference into -180 to 180. Example:
    ''' centre 170 and lon -170 give x = 340, which becomes -20, so the point is placed 20 degrees
    ''' east of centre without any roll step.
    ''' </summary>
    Private Function ConvertToLocationPoint(ByVal lat As Double, ByVal lon As Double, ByVal suppressRoll As Boolean) As Point

        Dim x As Double = mapCenter.Lon - lon
        Dim y As Double = lat - mapCenter.Lat

        If x > 180 Then x -= 360
        If x < -180 Then x += 360
        Dim xPos = CDbl(ActualWidth \ 2L) - x * _maxX / 360.0
        Dim yPos = CDbl(ActualHeight \ 2L) - y * _maxY / 180.0

        If suppressRoll = False Then
            If (mapCenter.Lon - _halfScreenLon < -180 AndAlso mapCenter.Lon <= 0) Then
                'map crosses the -180 boundary
                'make adjustments to rollover at 180
                If (xPos >= 0 AndAlso xPos <= ActualWidth) Then
                    Return New Point(xPos, yPos)
                Else
                    Return New Point(xPos - _maxX, yPos)
                End If
            ElseIf (mapCenter.Lon + _halfScreenLon > 180 AndAlso mapCenter.Lon >= 0) Then
                'map crosses the 180 boundary
                'make adjustments to rollover at 180
                If (xPos >= 0 AndAlso xPos <= ActualWidth) Then
                    Return New Point(xPos, yPos)
                Else
                    Return New Point(xPos + _maxX, yPos)
                End If
            Else
                Return New Point(xPos, yPos)
            End If
        Else
            Return New Point(xPos, yPos)
        End If

    End Function


    ''' <summary>
    ''' Converts plan legs directly, without great-circle points and without roll correction.
    ''' </summary>
    Private Function get_fp_point_list(ByRef fp As DataContainers.fltinfo.flight_plan) As List(Of Point)
        Dim thePoints As New List(Of Point)
        For Each fpi As DataContainers.fltinfo.plan_leg_information In fp.legs
            thePoints.Add(ConvertToPoint(fpi.loc.Lat, fpi.loc.Lon, True))
        Next
        Return thePoints
    End Function

    ''' <summary>
    ''' Rebuilds all ten class geometries at the current zoom. It must run after zoom changes and
    ''' before draw_aircraft uses the Geo fields.
    ''' </summary>
    Private Sub reset_aircraft_geometry()
        ultraGeo = Nothing
        heavyGeo = Nothing
        mediumGeo = Nothing
        normalGeo = Nothing
        dashGeo = Nothing
        turboGeo = Nothing
        rjGeo = Nothing
        bizGeo = Nothing
        twinGeo = Nothing
        lightGeo = Nothing

        ultraGeo = create_aircraft_geometery(_acftUltra)
        heavyGeo = create_aircraft_geometery(_acftHeavy)
        mediumGeo = create_aircraft_geometery(_acftMedium)
        normalGeo = create_aircraft_geometery(_acftNormal)
        dashGeo = create_aircraft_geometery(_acftDash)
        turboGeo = create_aircraft_geometery(_acftTurbo)
        rjGeo = create_aircraft_geometery(_acftRJ)
        bizGeo = create_aircraft_geometery(_acftBiz)
        twinGeo = create_aircraft_geometery(_acftTwin)
        lightGeo = create_aircraft_geometery(_acftLight)

    End Sub


    ''' <summary>
    ''' Each source point is polar, an angle in degrees and a distance from (100,100), divided by a
    ''' zoom-based factor. Y is subtracted because screen y grows downward. Fix truncates toward
    ''' zero. Example: angle 90 and distance 40 at zoom 3 give scale 4 and the point (100, 90). The
    ''' figure is closed and filled, and it needs at least one point.
    ''' </summary>
    Private Function create_aircraft_geometery(ByRef theAircraft As DataContainers.drawing_objects.flightview_aircraft) As StreamGeometry
        Dim rotateAngle As Double = 0.1
        Dim myCenter As Point = New Point(100, 100)

        ' 2.5 is kept for zoom levels above 5. Lower zooms divide by more, giving smaller shapes.
        Dim scaleFactor = 2.5
        Select Case zoom
            Case 0, 1, 2, 3
                scaleFactor = 4
            Case 4
                scaleFactor = 3
            Case 5
                scaleFactor = 2
        End Select

        Dim theAircraftGeometry As New StreamGeometry
        Using streamGeo As StreamGeometryContext = theAircraftGeometry.Open()

            ' The 0.1 degree is subtracted from every angle, and a result of 360 or more is
            ' wrapped back.
            Dim a = theAircraft.points(0).angle + (-1 * rotateAngle)
            If a >= 360 Then a = a - 360
            Dim thePoint As New Point
            thePoint.X = Fix(Math.Cos(DegreesToRadians(a)) * (theAircraft.points(0).dist / scaleFactor) + myCenter.X)
            thePoint.Y = Fix(myCenter.Y - Math.Sin(DegreesToRadians(a)) * theAircraft.points(0).dist / scaleFactor)
            streamGeo.BeginFigure(thePoint, True, True)
            For i = 1 To theAircraft.points.Count - 1
                Dim b = theAircraft.points(i).angle + (-1 * rotateAngle)
                If b >= 360 Then b = b - 360
                Dim nextPoint As New Point
                nextPoint.X = Fix(Math.Cos(DegreesToRadians(b)) * (theAircraft.points(i).dist / scaleFactor) + myCenter.X)
                nextPoint.Y = Fix(myCenter.Y - Math.Sin(DegreesToRadians(b)) * theAircraft.points(i).dist / scaleFactor)
                streamGeo.LineTo(nextPoint, True, True)
            Next
        End Using
        If theAircraftGeometry.CanFreeze Then theAircraftGeometry.Freeze()
        Return theAircraftGeometry
    End Function


    ''' <summary>
    ''' Densifies the plan so it draws as a curve. Along each leg, points are added 50 distance
    ''' units apart, re-aiming at the leg's end after each step, until 50 or less remains. Example:
    ''' a leg 120 long gets points at 50 and 100, then its end. The plan needs at least one leg,
    ''' because First is read before the loop.
    ''' </summary>
    Private Function create_gc_flightplan(ByRef fp As DataContainers.fltinfo.flight_plan) As List(Of Location)
        Dim greatCircleList As New List(Of Location)

        ' Each leg's end is added inside the loop, so only the very first location is added here,
        ' and no point is duplicated.
        greatCircleList.Add(fp.legs.First.loc)
        For i = 0 To fp.legs.Count - 2
            Dim thisLocation = fp.legs(i).loc
            Dim nextLocation = fp.legs(i + 1).loc
            Dim totalDistance = DistanceBetweenPoints(thisLocation, nextLocation)
            Dim iPoint = thisLocation
            Dim ipDistance = totalDistance
            Do While ipDistance > 50
                Dim heading = HeadingBetweenPoints(iPoint, nextLocation)
                iPoint = LocationFromPointAndHeading(iPoint, heading, 50)
                ipDistance = DistanceBetweenPoints(iPoint, nextLocation)
                greatCircleList.Add(iPoint)
            Loop
            greatCircleList.Add(nextLocation)
        Next
        Return greatCircleList
    End Function

    ''' <summary>
    ''' Feeds the densified route through ConvertToLocationPoint, keeping each point within half a
    ''' world of the map centre.
    ''' </summary>
    Private Function get_flight_plan_points(ByRef fp As DataContainers.fltinfo.flight_plan) As List(Of Point)
        Dim thePoints As New List(Of Point)
        Dim gcPoints = create_gc_flightplan(fp)
        For Each fpi As Location In gcPoints
            thePoints.Add(ConvertToLocationPoint(fpi.Lat, fpi.Lon, True))
        Next
        Return thePoints
    End Function

End Class
End Namespace
