' Hosts a MapControl child as a pan-and-zoom canvas. The map is scaled by resizing it to its
' original size times ContentScale, and shifted by a TranslateTransform that every pan and zoom
' path writes and then copies into the map's Translation before asking the map to redraw. Dragging
' with the left button pans within clamped limits, the wheel halves or doubles the scale around
' the cursor, and mouse moves show a hover preview adorner. Right click selects a country, an
' airport or the whole world in the view model found in resources. mapMode, dataMode and
' isUpdating are bound to that view model, and isUpdating shows or hides an updating adorner.
' Every panel resize resets zoom and pan to the centred world, so a MapControl child has to be
' present before the first SizeChanged.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Input
Imports DataContainers
Imports DataContainers.drawing_objects
Imports DataContainers.visualization


Namespace CustomControls
Public Class ZoomControl
    Inherits System.Windows.Controls.Canvas

    ''' <summary>
    ''' Visuals collected by MyHitTestResult during one hit test, front to back. OnMouseMove and
    ''' OnMouseRightButtonDown clear it before each test and read it afterwards.
    ''' </summary>
    Private ReadOnly hitResultsList As New List(Of Object)
    ''' <summary>
    ''' View model looked up by resource key in the Initialized handler. It is the source of all
    ''' three bindings and the target of the selection calls.
    ''' </summary>
    Private vm As utlive_ViewModel

    ''' <summary>
    ''' Adorner layer fetched lazily by whichever of AddPreviewAdorner or DisplayAdorner runs first,
    ''' then reused by both.
    ''' </summary>
    Dim adornLayer As AdornerLayer
    ''' <summary>
    ''' Shown while the bound isUpdating flag is True.
    ''' </summary>
    Dim currentAdorner As UpdatingAdorner
    ''' <summary>
    ''' Hover label, replaced by a new instance on every mouse move that hits an airport, a country
    ''' or the panel.
    ''' </summary>
    Dim countryPreviewAdorner As PreviewAdorner

    ''' <summary>
    ''' Open and closed hand cursors built from resource bytes at initialization. grabCursor is the
    ''' idle cursor and grabbingCursor is shown while dragging.
    ''' </summary>
    Dim grabCursor As Cursor
    Dim grabbingCursor As Cursor


    ''' <summary>
    ''' The MapControl being zoomed: the last MapControl added as a visual child. Most methods use
    ''' it without a null check.
    ''' </summary>
    Private _zoomableObject As MapControl

    ''' <summary>
    ''' Map size at scale 1, rebuilt on every resize as the panel width by half that width. Zooming
    ''' multiplies it by the scale.
    ''' </summary>
    Private _zoomableObjectOriginalSize As Size

    ''' <summary>
    ''' Zoom threshold for the map mode switch in ZoomChangeMode. It is set from the selected
    ''' country's fitted scale on each country right-click and is 0 until then.
    ''' </summary>
    Dim changeScale As Double

    ''' <summary>
    ''' Last panel size from SizeChanged, used by the fit-to-bounds and reset calculations.
    ''' </summary>
    Public containerSize As Size

    ''' <summary>
    ''' Point in map coordinates grabbed at left button down; the default Point (0,0) means no drag
    ''' is in progress.
    ''' </summary>
    Dim DragOffset As Point
    ''' <summary>
    ''' Offset applied as the map's RenderTransform. The pan and zoom methods write it, then copy it
    ''' to the map's Translation.
    ''' </summary>
    Dim contentOffsetTransform As TranslateTransform

    ''' <summary>
    ''' Current zoom factor, defaulting to 1, where 1 shows the map at its original size.
    ''' </summary>
    Public Shared ReadOnly ContentScaleProperty As DependencyProperty =
        DependencyProperty.Register(
           "ContentScale",
           GetType(Double),
           GetType(ZoomControl),
           New FrameworkPropertyMetadata(1D, AddressOf ContentScale_PropertyChanged)
        )

    ' MinContentScale
    Public Shared ReadOnly MinContentScaleProperty As DependencyProperty =
        DependencyProperty.Register(
           "MinContentScale",
           GetType(Double),
           GetType(ZoomControl),
           New FrameworkPropertyMetadata(1D, AddressOf MinOrMaxContentScale_PropertyChanged)
        )

    ' MaxContentScale
    Public Shared ReadOnly MaxContentScaleProperty As DependencyProperty =
        DependencyProperty.Register(
           "MaxContentScale",
           GetType(Double),
           GetType(ZoomControl),
           New FrameworkPropertyMetadata(256D, AddressOf MinOrMaxContentScale_PropertyChanged)
        )


    ''' <summary>
    ''' Driven one way from the view model; its change callback shows or removes the updating
    ''' adorner.
    ''' </summary>
    Public Shared ReadOnly isUpdatingProperty As DependencyProperty =
        DependencyProperty.Register(
           "isUpdating",
           GetType(Boolean),
           GetType(ZoomControl),
           New FrameworkPropertyMetadata(False, AddressOf isUpdating_PropertyChanged)
        )

    ''' <summary>
    ''' DependencyProperty definition for the mode of the map
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ReadOnly mapModeProperty As DependencyProperty =
        DependencyProperty.Register(
            "mapMode",
            GetType(DataContainers.MapType),
            GetType(ZoomControl)
        )

    ''' <summary>
    ''' DependencyProperty definition for the datamode of the aviation data being displayed on the map.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ReadOnly dataModeProperty As DependencyProperty =
        DependencyProperty.Register(
            "dataMode",
            GetType(DataContainers.DataType),
            GetType(ZoomControl)
        )

    ' ContentScale
    Public Property ContentScale As Double
        Get
            Return GetValue(ContentScaleProperty)
        End Get
        Set(value As Double)
            SetValue(ContentScaleProperty, value)
        End Set
    End Property

    ' MinContentScale
    Public Property MinContentScale As Double
        Get
            Return GetValue(MinContentScaleProperty)
        End Get
        Set(value As Double)
            SetValue(MinContentScaleProperty, value)
        End Set
    End Property

    ' MaxContentScale
    Public Property MaxContentScale As Double
        Get
            Return GetValue(MaxContentScaleProperty)
        End Get
        Set(value As Double)
            SetValue(MaxContentScaleProperty, value)
        End Set
    End Property

    ' isUpdating
    Public Property isUpdating As Boolean
        Get
            Return GetValue(isUpdatingProperty)
        End Get
        Set(value As Boolean)
            SetValue(isUpdatingProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The mode of the map
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property mapMode As DataContainers.MapType
        Get
            Return CType(GetValue(mapModeProperty), DataContainers.MapType)
        End Get
        Set(value As DataContainers.MapType)
            SetValue(mapModeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The datamode for aviation data
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property dataMode As DataContainers.DataType
        Get
            Return CType(GetValue(dataModeProperty), DataContainers.DataType)
        End Get
        Set(value As DataContainers.DataType)
            SetValue(dataModeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Nothing is needed on ContentScale changes, because the zoom methods resize and redraw the
    ''' map themselves after setting it.
    ''' </summary>
    Private Shared Sub ContentScale_PropertyChanged(ByVal obj As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        ' Not much to do here
    End Sub

    ''' <summary>
    ''' Runs when either bound changes and pulls ContentScale into the Min to Max range; for
    ''' example, setting MinContentScale to 2 while ContentScale is 1 makes it 2. ResetWorld changes
    ''' MinContentScale before writing ContentScale, so this clamp runs first and the explicit value
    ''' then replaces it.
    ''' </summary>
    Private Shared Sub MinOrMaxContentScale_PropertyChanged(ByVal obj As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ctrl As ZoomControl = TryCast(obj, ZoomControl)

        ' Ensure ContentScale is set to something sensible
        ctrl.ContentScale = Math.Min(Math.Max(ctrl.ContentScale, ctrl.MinContentScale), ctrl.MaxContentScale)
    End Sub

    ''' <summary>
    ''' Reacts to the bound isUpdating flag: True replaces any updating adorner with a new one,
    ''' False removes it.
    ''' </summary>
    Private Shared Sub isUpdating_PropertyChanged(ByVal obj As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim ctrl As ZoomControl = TryCast(obj, ZoomControl)

        If ctrl IsNot Nothing Then
            Select Case CType(e.NewValue, Boolean)
                Case True
                    ctrl.DisplayAdorner()
                Case False
                    ctrl.RemoveAdorner()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Arranges every child over the full panel rectangle. The map is asked for an update redraw
    ''' only when the arranged size differs from the previous arrange.
    ''' </summary>
    Protected Overrides Function ArrangeOverride(ByVal finalSize As Size) As Size
        ' A Static local in an instance method is kept per instance across calls, so repeated
        ' layout passes at the same size cause no redraw.
        Static lastArrangeSize As Size

        For Each element As UIElement In Me.InternalChildren
            element.Arrange(New Rect(finalSize))
        Next

        If finalSize.Width <> lastArrangeSize.Width Or lastArrangeSize.Height <> finalSize.Height Then
            lastArrangeSize = finalSize
            If _zoomableObject IsNot Nothing Then
                _zoomableObject.RedrawMap(redrawType.update)
            End If
        End If

        Return MyBase.ArrangeOverride(finalSize)
    End Function

    ''' <summary>
    ''' Records where on the map the press landed and captures the mouse on the map child. Because
    ''' the map is a child, its captured move and release events bubble up to this panel even when
    ''' the pointer leaves it.
    ''' </summary>
    Protected Overrides Sub OnMouseLeftButtonDown(e As MouseButtonEventArgs)
        ' Setup for dragging the canvas

        If _zoomableObject IsNot Nothing Then
            DragOffset = e.GetPosition(_zoomableObject)
            _zoomableObject.CaptureMouse()
        End If

        MyBase.OnMouseLeftButtonDown(e)
    End Sub

    ''' <summary>
    ''' Runs on every move: it updates the cursor, pans while a drag is active, then hit-tests to
    ''' refresh the hover preview.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)

        Dim isMoving As Boolean = e.LeftButton = MouseButtonState.Pressed

        ' Passes the button state as the mouseDown argument and True as isMoving, so the cursor
        ' becomes grabbing while the button is pressed and otherwise depends on what is under the
        ' mouse.
        SetCursor(isMoving, True)

        ' Comparing with Nothing compares with the default Point (0,0), which the button-up
        ' handler restores, so panning happens only between a press and its release.
        If DragOffset <> Nothing Then
            'START MOVING

            If e.LeftButton = MouseButtonState.Pressed Then
                If Me.Cursor IsNot grabbingCursor Then Me.Cursor = grabbingCursor
            End If

            ' The position is relative to the map, which itself moves with the transform. The gap
            ' to the grabbed map point is therefore the shift still needed to bring that point
            ' back under the mouse. Example: grabbed at (100,40) and now at (130,40) gives diffX
            ' 30.
            Dim curPos As Point = e.GetPosition(_zoomableObject)
            ' Limit transforms to include inside of the canvas
            ' i.e we can push the child around as much as we want, but we don't want any empty space to be displayed


            Dim diffX As Double = curPos.X - DragOffset.X
            Dim diffY As Double = curPos.Y - DragOffset.Y

            ' Adds the shift to the offset and clamps it. The map's Translation is only updated at
            ' button up.
            LimitTransformOffset(diffX, diffY)


        End If
        ' <Hit Test>
        hitResultsList.Clear()
        ' Collects every visual under the mouse, not only the topmost, so the loop below can find
        ' the frontmost airport, country or the panel itself.
        VisualTreeHelper.HitTest(Me, Nothing, New HitTestResultCallback(AddressOf MyHitTestResult), New PointHitTestParameters(Mouse.GetPosition(Me)))

        If hitResultsList.Count > 0 Then
            For Each element As Object In hitResultsList
                ' Elements arrive front to back, so the first airport, country or panel found
                ' decides the preview, and the loop stops there.
                If TypeOf element Is DrawingVisualAirport Then
                    Dim ar = TryCast(element, DrawingVisualAirport).info
                    ' An airport visual without info ends the search, so the preview is not
                    ' updated on that move.
                    If ar Is Nothing Then Exit For
                    Dim arptText = ar.icao + " - "

                    ' The label is the icao value followed by the city, plus the state when there
                    ' is one, or the country when the state is empty.
                    If ar.state = String.Empty Then
                        arptText &= ar.city & ", " & ar.country
                    Else
                        arptText &= ar.city & ", " & ar.state
                    End If
                    ' Replaces the previous preview adorner with a fresh one before its Code and
                    ' Title are set.
                    AddPreviewAdorner()

                    countryPreviewAdorner.Code = "ZZZ"
                    countryPreviewAdorner.Title = arptText
                    Exit For
                ElseIf TypeOf element Is DrawingVisualCountry Then
                    AddPreviewAdorner()
                    countryPreviewAdorner.Code = (TryCast(element, DrawingVisualCountry)).info.Code
                    countryPreviewAdorner.Title = (TryCast(element, DrawingVisualCountry)).info.Name
                    Exit For
                ElseIf TypeOf element Is ZoomControl Then
                    AddPreviewAdorner()
                    countryPreviewAdorner.Code = "XXX"
                    countryPreviewAdorner.Title = "World"
                    e.Handled = True

                    Exit For
                End If
            Next
        End If

        ' </Hit Test>

        MyBase.OnMouseMove(e)
    End Sub


    ''' <summary>
    ''' Ends a drag: restores the cursor, clears DragOffset, releases capture, then hands the final
    ''' offset to the map and redraws it with an update.
    ''' </summary>
    Protected Overrides Sub OnMouseLeftButtonUp(e As MouseButtonEventArgs)
        ' Reset dragging
        SetCursor(False, False)
        If _zoomableObject IsNot Nothing Then
            ' Reset dragging state and release the mouse
            DragOffset = New Point()
            _zoomableObject.ReleaseMouseCapture()

            _zoomableObject.Translation = New Vector(contentOffsetTransform.X, contentOffsetTransform.Y)

            _zoomableObject.RedrawMap(redrawType.update)
        End If

        MyBase.OnMouseLeftButtonUp(e)
    End Sub

    ''' <summary>
    ''' Uses the same all-depth hit test as OnMouseMove and routes the frontmost match to the
    ''' matching SetViewMode overload: an airport, a country, or the panel for the whole world.
    ''' </summary>
    Protected Overrides Sub OnMouseRightButtonDown(e As MouseButtonEventArgs)
        hitResultsList.Clear()
        VisualTreeHelper.HitTest(Me, Nothing, New HitTestResultCallback(AddressOf MyHitTestResult), New PointHitTestParameters(Mouse.GetPosition(Me)))

        If hitResultsList.Count > 0 Then
            For Each element As Object In hitResultsList
                If TypeOf element Is DrawingVisualAirport Then
                    SetViewMode(TryCast(element, DrawingVisualAirport))
                    Exit For
                ElseIf TypeOf element Is DrawingVisualCountry Then
                    SetViewMode(TryCast(element, DrawingVisualCountry))
                    Exit For
                ElseIf TypeOf element Is ZoomControl Then
                    SetViewMode()
                    Exit For
                End If
            Next
        End If

        MyBase.OnMouseRightButtonDown(e)
    End Sub

    ''' <summary>
    ''' Each wheel event halves or doubles the requested scale, so zoom moves in factors of two, and
    ''' a zero delta changes nothing. ZoomAroundPoint clamps the request, so at the maximum another
    ''' step up leaves the scale where it is.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(e As MouseWheelEventArgs)
        If _zoomableObject IsNot Nothing Then
            ' Scroll wheel was used
            ' Create zoom centered at current mouse position
            Dim curPos As Point = e.GetPosition(_zoomableObject)

            If e.Delta < 0 Then
                ' Scrolling down == shrink
                Dim newScale As Double = ContentScale / 2

                ZoomAroundPoint(newScale, curPos)
            ElseIf e.Delta > 0 Then
                ' Scrolling up == grow
                Dim newScale As Double = ContentScale * 2

                ZoomAroundPoint(newScale, curPos)
            End If
        End If

        MyBase.OnMouseWheel(e)
    End Sub

    ''' <summary>
    ''' Callback for the hit tests above. Returning Continue keeps the enumeration going, so visuals
    ''' at every depth are collected.
    ''' </summary>
    Public Function MyHitTestResult(ByVal result As HitTestResult) As HitTestResultBehavior
        ' Add the hit test result to the list that will be processed after the enumeration.
        hitResultsList.Add(result.VisualHit)

        ' Set the behavior to return visuals at all z-order levels. 
        Return HitTestResultBehavior.Continue
    End Function


    ''' <summary>
    ''' Each time a MapControl is added, it becomes the zoom target and receives a new
    ''' TranslateTransform, which starts its pan offset at zero.
    ''' </summary>
    Protected Overrides Sub OnVisualChildrenChanged(ByVal visualAdded As DependencyObject, ByVal visualRemoved As DependencyObject)
        ' As we add visuals to this visual container, see if we can find and track an MapControl object
        Dim zo As MapControl = TryCast(visualAdded, MapControl)

        If zo IsNot Nothing Then
            ' Store reference to MapControl
            _zoomableObject = TryCast(visualAdded, MapControl)

            ' All pan and zoom methods mutate this same transform object in place, so the map
            ' moves as soon as X or Y changes.
            contentOffsetTransform = New TranslateTransform()
            _zoomableObject.RenderTransform = contentOffsetTransform
        End If

        MyBase.OnVisualChildrenChanged(visualAdded, visualRemoved)
    End Sub

    ''' <summary>
    ''' Clipping keeps the enlarged map from drawing outside the panel. The view model must exist as
    ''' a resource under this key before the bindings are set up.
    ''' </summary>
    Private Sub ZoomControl_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        SetValue(Canvas.ClipToBoundsProperty, True)

        grabCursor = New Cursor(New IO.MemoryStream(My.Resources.grab))
        grabbingCursor = New Cursor(New IO.MemoryStream(My.Resources.grabbing))

        Cursor = grabCursor

        vm = CType(FindResource("utlvm"), utlive_ViewModel)
        SetupBindings()
    End Sub

    ''' <summary>
    ''' Switches mapMode by zoom direction relative to changeScale. Zooming in to changeScale or
    ''' above selects mode 2, and any zoom that is not an increase and ends below changeScale
    ''' selects mode 1; Airport mode is left alone. Example with changeScale 8: 4 to 8 gives mode 2,
    ''' 8 to 4 gives mode 1, and 2 to 4 leaves the mode unchanged. Because mapMode is bound two way,
    ''' the change reaches the view model.
    ''' </summary>
    Private Sub ZoomChangeMode(prevZoom As Double, newZoom As Double)
        If Me.mapMode = MapType.Airport Then
            Return
        End If

        If prevZoom < newZoom Then
            'initiate route mode on zoom ie line routes, vectors etc
            If newZoom >= changeScale Then
                If Me.mapMode <> 2 Then Me.mapMode = 2
            End If
        ElseIf newZoom < changeScale Then
            'initiate xy routes and no vectors
            If Me.mapMode <> 1 Then Me.mapMode = 1
        End If

    End Sub

    ''' <summary>
    ''' mapMode and dataMode are two way, so writes made here, such as by ZoomChangeMode and the
    ''' world selection, reach the view model. isUpdating only flows from the view model.
    ''' </summary>
    Private Sub SetupBindings()
        SetSingleBinding(vm, "stats.mapMode", ZoomControl.mapModeProperty, Data.BindingMode.TwoWay)
        SetSingleBinding(vm, "stats.dataMode", ZoomControl.dataModeProperty, Data.BindingMode.TwoWay)
        SetSingleBinding(vm, "stats.isUpdating", ZoomControl.isUpdatingProperty, Data.BindingMode.OneWay)
    End Sub

    ''' <summary>
    ''' Binds a dependency property of this control to a path on the view model. The PropertyChanged
    ''' trigger pushes two-way changes back immediately.
    ''' </summary>
    Private Sub SetSingleBinding(ViewModel As utlive_ViewModel, bindingPath As String, dp As DependencyProperty, mode As System.Windows.Data.BindingMode)

        Dim bx As New Data.Binding
        bx.Source = ViewModel
        bx.Path = New PropertyPath(bindingPath)
        bx.Mode = mode
        bx.UpdateSourceTrigger = System.Windows.Data.UpdateSourceTrigger.PropertyChanged

        System.Windows.Data.BindingOperations.SetBinding(Me, dp, bx)
    End Sub


    ''' <summary>
    ''' Zooms so the map point under the mouse stays under it. It clamps the scale, updates mapMode,
    ''' and stores ContentScale. It then either zeroes the offset at the minimum scale or shifts it
    ''' by how far the point would move, and finally resizes and redraws the map.
    ''' </summary>
    Private Sub ZoomAroundPoint(ByVal newScale As Double, ByVal thePoint As Point)

        Dim prevZoom As Double = ContentScale

        ' Limit new Scale to a min and max ranger
        newScale = Math.Min(Math.Max(newScale, MinContentScale), MaxContentScale)

        ZoomChangeMode(prevZoom, newScale)

        ' Update ContentScale
        ContentScale = newScale

        Dim diffX As Double
        Dim diffY As Double

        ' At the minimum scale the offset is reset to the origin instead of following the cursor.
        If ContentScale = MinContentScale Then
            contentOffsetTransform.X = 0
            contentOffsetTransform.Y = 0
        Else
            Dim newPoint As Point
            Dim newVisualPoint As Point
            Dim visualPoint As Point

            ' thePoint is in map coordinates; TransformToVisual includes the current translate,
            ' giving where the point sits on the panel now.
            visualPoint = _zoomableObject.TransformToVisual(Me).Transform(thePoint)

            ' Example: zooming 2 to 4 at map point (100,50) with offset X -40 puts the point at
            ' panel x 60. Its scaled position 200 would show at 160, so diffX is 100 and the
            ' offset becomes -140, keeping map x 200 at panel x 60.
            Dim scaleDiff = newScale / prevZoom


            newPoint.X = thePoint.X * scaleDiff
            newPoint.Y = thePoint.Y * scaleDiff


            newVisualPoint = _zoomableObject.TransformToVisual(Me).Transform(newPoint)

            diffX = newVisualPoint.X - visualPoint.X
            diffY = newVisualPoint.Y - visualPoint.Y


            ' The map's Width has not been updated yet, so the limits are computed from the new
            ' scale rather than from the map's current width.
            LimitZoomTransformOffset(diffX, diffY, newScale)
        End If
        ' Size all the layers


        With _zoomableObject
            ' The map is given its new size and offset together, and recalculation redraws its
            ' content for the new scale.
            .Width = _zoomableObjectOriginalSize.Width * newScale
            .Height = _zoomableObjectOriginalSize.Height * newScale

            .ContentScale = newScale
            .Translation = New Vector(contentOffsetTransform.X, contentOffsetTransform.Y)

            .RedrawMap(redrawType.recalculation)

        End With

    End Sub


    ''' <summary>
    ''' Clamps a drag, where the proposed offset is the current one plus the shift. Horizontally,
    ''' the map may move right by 15/360 of its width, and left until its right edge plus that
    ''' margin meets the panel's right edge. Vertically, its top may not move below the panel top,
    ''' and its bottom, at half its width, may not rise above the panel bottom. Example: width 2000
    ''' and panel 1000 by 400 give X in -1083.3 to 83.3 and Y in -600 to 0.
    ''' </summary>
    Private Sub LimitTransformOffset(ByVal dX As Double, ByVal dY As Double)
        Dim proposedTransformX As Double = contentOffsetTransform.X + dX
        Dim proposedTransformY As Double = contentOffsetTransform.Y + dY

        Dim minTranslateX As Double = -(((375 * _zoomableObject.Width) / 360) - Me.ActualWidth)
        Dim maxTranslateX As Double = (15 * _zoomableObject.Width) / 360
        Dim minTranslateY As Double = -(((180 * _zoomableObject.Width) / 360) - Me.ActualHeight)

        contentOffsetTransform.X = Math.Max(Math.Min(proposedTransformX, maxTranslateX), minTranslateX)
        ' The upper bound of 0 is applied before the lower bound, so when the map is shorter than
        ' the panel, minTranslateY is positive and decides the result.
        contentOffsetTransform.Y = Math.Max(Math.Min(proposedTransformY, 0), minTranslateY)
    End Sub

    ''' <summary>
    ''' Uses the same limits as LimitTransformOffset but for a zoom: the shift is subtracted, and
    ''' the width comes from the new scale.
    ''' </summary>
    Private Sub LimitZoomTransformOffset(ByVal dX As Double, ByVal dY As Double, ByVal newScale As Double)
        Dim currentWidth As Double = _zoomableObjectOriginalSize.Width * newScale

        Dim proposedTransformX As Double = contentOffsetTransform.X - dX
        Dim proposedTransformY As Double = contentOffsetTransform.Y - dY


        Dim minTranslateX As Double = -(((375 * currentWidth) / 360) - Me.ActualWidth)
        Dim maxTranslateX As Double = (15 * currentWidth) / 360
        Dim minTranslateY As Double = -(((180 * currentWidth) / 360) - Me.ActualHeight)


        contentOffsetTransform.X = Math.Max(Math.Min(proposedTransformX, maxTranslateX), minTranslateX)
        contentOffsetTransform.Y = Math.Max(Math.Min(proposedTransformY, 0), minTranslateY)
    End Sub


    ''' <summary>
    ''' Chooses the cursor from the topmost visual only: a hand over a country or an airport,
    ''' otherwise the open grab cursor. When isMoving and mouseDown are both True, the closed
    ''' grabbing cursor is used instead. Each assignment is skipped when the cursor is already that
    ''' one.
    ''' </summary>
    Private Sub SetCursor(mouseDown As Boolean, isMoving As Boolean)
        Dim movingCountry As Boolean = True
        Dim isOverCountry As Boolean = False
        Dim isOverAirport As Boolean = False

        Dim VisualHitCheck As HitTestResult = System.Windows.Media.VisualTreeHelper.HitTest(Me, Mouse.GetPosition(Me))

        If VisualHitCheck IsNot Nothing AndAlso TypeOf VisualHitCheck.VisualHit Is DrawingVisualCountry Then
            isOverCountry = True
        End If

        If VisualHitCheck IsNot Nothing AndAlso TypeOf VisualHitCheck.VisualHit Is DrawingVisualAirport Then
            isOverAirport = True
        End If

        If isMoving = False Then
            If isOverCountry Then

                If Cursor IsNot Cursors.Hand Then Cursor = Cursors.Hand

            Else
                If isOverAirport Then
                    If Cursor IsNot Cursors.Hand Then Cursor = Cursors.Hand
                Else
                    If Cursor IsNot grabCursor Then Cursor = grabCursor
                End If
            End If

            Return
        End If


        ' movingCountry is always True, so this branch runs on every call with isMoving True.
        If isMoving = movingCountry Then

            If mouseDown Then
                If Cursor IsNot grabbingCursor Then Cursor = grabbingCursor
            Else
                If isOverCountry Then
                    If Cursor IsNot Cursors.Hand Then Cursor = Cursors.Hand

                Else
                    If isOverAirport Then
                        If Cursor IsNot Cursors.Hand Then Cursor = Cursors.Hand
                    Else
                        If Cursor IsNot grabCursor Then Cursor = grabCursor
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Obtains the adorner layer on first use; after that, it removes the previous preview before
    ''' adding a new one. If no layer is found, the adorner is still created, so callers can set its
    ''' Code and Title, but it is not shown.
    ''' </summary>
    Private Sub AddPreviewAdorner()
        If adornLayer IsNot Nothing Then
            RemovePreviewAdorner()

            countryPreviewAdorner = New PreviewAdorner(Me)

            If adornLayer IsNot Nothing AndAlso countryPreviewAdorner IsNot Nothing Then
                adornLayer.Add(countryPreviewAdorner)
            End If

        Else

            adornLayer = System.Windows.Documents.AdornerLayer.GetAdornerLayer(Me)
            countryPreviewAdorner = New PreviewAdorner(Me)

            If adornLayer IsNot Nothing AndAlso countryPreviewAdorner IsNot Nothing Then
                adornLayer.Add(countryPreviewAdorner)
            End If


        End If
    End Sub

    ''' <summary>
    ''' Removes only the adorner currently referenced; nothing happens before the first preview
    ''' exists.
    ''' </summary>
    Private Sub RemovePreviewAdorner()
        If adornLayer IsNot Nothing AndAlso countryPreviewAdorner IsNot Nothing Then
            adornLayer.Remove(countryPreviewAdorner)
        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern as AddPreviewAdorner for the updating adorner, so a second True
    ''' replaces the adorner rather than stacking another.
    ''' </summary>
    Private Sub DisplayAdorner()
        If adornLayer IsNot Nothing Then
            RemoveAdorner()

            currentAdorner = New UpdatingAdorner(Me)

            If adornLayer IsNot Nothing AndAlso currentAdorner IsNot Nothing Then
                adornLayer.Add(currentAdorner)
            End If
        Else
            adornLayer = System.Windows.Documents.AdornerLayer.GetAdornerLayer(Me)
            currentAdorner = New UpdatingAdorner(Me)

            If adornLayer IsNot Nothing AndAlso currentAdorner IsNot Nothing Then
                adornLayer.Add(currentAdorner)
            End If
        End If
    End Sub


    Private Sub RemoveAdorner()
        If adornLayer IsNot Nothing AndAlso currentAdorner IsNot Nothing Then
            adornLayer.Remove(currentAdorner)
        End If
    End Sub

    ''' <summary>
    ''' Country right-click: stores the country's fitted scale as the mode threshold, then acts by
    ''' mapMode. Mode 0 only selects the country. In mode 1, a second click on the current country
    ''' selects it with 2 and zooms to it; otherwise the new country is selected with 1. In mode 2,
    ''' only a different country is selected and zoomed to. Mode 3 always selects and zooms.
    ''' </summary>
    Private Sub SetViewMode(item As DrawingVisualCountry)
        changeScale = ScaleModeChange(item)

        Select Case mapMode
            Case 0
                _zoomableObject.currentISO = item.info.Code
                vm.SetSelectedCountry(item.info, 1, 0)

            Case 1


                If item.info.Code = _zoomableObject.currentISO Then
                    vm.SetSelectedCountry(item.info, 2, 0)

                    ResizeForCountry(item)
                Else
                    _zoomableObject.currentISO = item.info.Code
                    vm.SetSelectedCountry(item.info, 1, 0)
                End If

            Case 2
                If item.info.Code <> _zoomableObject.currentISO Then
                    _zoomableObject.currentISO = item.info.Code
                    vm.SetSelectedCountry(item.info, 2, 0)
                    ResizeForCountry(item)
                End If

            Case 3
                _zoomableObject.currentISO = item.info.Code
                vm.SetSelectedCountry(item.info, 2, 0)

                ResizeForCountry(item)
        End Select

    End Sub

    ''' <summary>
    ''' Airport right-click passes the icao value to the view model; visuals without info are
    ''' ignored.
    ''' </summary>
    Private Sub SetViewMode(item As DrawingVisualAirport)
        If item.info Is Nothing Then Return
        vm.SetSelectedAirport(item.info.icao, 3, 2)
    End Sub

    ''' <summary>
    ''' World selection: sets mapMode 0, which the two-way binding pushes to the view model, clears
    ''' the current country, selects a fixed world entry and resets zoom and pan.
    ''' </summary>
    Private Sub SetViewMode()
        mapMode = 0
        _zoomableObject.currentISO = String.Empty

        vm.SetSelectedCountry(New visualization.statistics.SelectedCountryData With {.Code = "XXX", .Name = "World", .Abbrev = "World", .Continent = "All Countries"}, 0, 0)
        ResetWorld(animateType.NA)
    End Sub

    ''' <summary>
    ''' Returns the largest power of two not above the number of whole times the country's bounds
    ''' fit in the panel, taking the smaller of the width and height fits. Example: panel 1000 by
    ''' 500 and bounds 36 by 18 give a 100 by 50 box. Both fit 10 times, log2 of 10 floors to 3, and
    ''' the result is 8.
    ''' </summary>
    Private Function ScaleModeChange(curCountry As DrawingVisualCountry) As Double
        Dim CountryRectWidth As Double
        Dim CountryRectHeight As Double
        Dim addScale As Double

        CountryRectWidth = (curCountry.info.Bounds.Width * containerSize.Width) / 360
        CountryRectHeight = (curCountry.info.Bounds.Height * containerSize.Width) / 360

        Dim AddScale1 As Integer = Fix(containerSize.Width / CountryRectWidth)
        Dim AddScale2 As Integer = Fix(containerSize.Height / CountryRectHeight)
        addScale = Math.Min(AddScale1, AddScale2)
        Return Math.Pow(2, Math.Floor((Math.Log(addScale) / Math.Log(2))))
    End Function

    ''' <summary>
    ''' Fits a longitude and latitude box into the panel the same way as ResizeForCountry, without
    ''' clamping to MinContentScale or MaxContentScale. A box that does not fit at least twice in
    ''' both directions gives a scale of 1 or 0, so the method falls back to the animated world
    ''' reset.
    ''' </summary>
    Public Sub ResizeForAirline(lonRange As Double, latRange As Double, minLon As Double, maxLat As Double)

        Dim CountryRectWidth As Double = (lonRange * containerSize.Width) / 360

        Dim CountryRectHeight As Double = (latRange * containerSize.Width) / 360
        Dim AddScale1 As Integer = Fix(containerSize.Width / CountryRectWidth)
        Dim AddScale2 As Integer = Fix(containerSize.Height / CountryRectHeight)
        Dim addScale As Double = Math.Min(AddScale1, AddScale2)
        Dim newScale As Double = Math.Pow(2, Math.Floor((Math.Log(addScale) / Math.Log(2))))

        If newScale > 1 Then

            Dim newWidth As Double = newScale * _zoomableObjectOriginalSize.Width
            ' minLon and maxLat are scaled like country bounds, by newWidth/360, to pixel
            ' positions on the enlarged map. GraphLeft and GraphTop are the margins that centre
            ' the box in the panel.
            Dim CountryRectLeft As Double = newWidth * minLon / 360
            Dim GraphLeft As Double = (containerSize.Width - (newWidth * lonRange / 360)) / 2
            Dim CountryRectTop As Double = newWidth * maxLat / 360
            Dim GraphTop As Double = (containerSize.Height - (newWidth * latRange / 360)) / 2

            contentOffsetTransform.X = -(CountryRectLeft - GraphLeft)
            contentOffsetTransform.Y = -(CountryRectTop - GraphTop)
            ContentScale = newScale


            With _zoomableObject
                .Width = _zoomableObjectOriginalSize.Width * newScale
                .Height = _zoomableObjectOriginalSize.Height * newScale
                .ContentScale = newScale
                .Translation = New Vector(contentOffsetTransform.X, contentOffsetTransform.Y)
                .minAirportZoom = newScale
                .RedrawMapForAirlineRouteAnimation()

            End With
        Else
            ResetWorld(animateType.airlineAnimation)
        End If
    End Sub

    ''' <summary>
    ''' Performs the same fit and centring as ResizeForAirline, differing only in the map redraw it
    ''' triggers and in the reset animation used when the scale would be 1 or less.
    ''' </summary>
    Public Sub ResizeForAirport(lonRange As Double, latRange As Double, minLon As Double, maxLat As Double)

        Dim CountryRectWidth As Double = (lonRange * containerSize.Width) / 360

        Dim CountryRectHeight As Double = (latRange * containerSize.Width) / 360
        Dim AddScale1 As Integer = Fix(containerSize.Width / CountryRectWidth)
        Dim AddScale2 As Integer = Fix(containerSize.Height / CountryRectHeight)
        Dim addScale As Double = Math.Min(AddScale1, AddScale2)
        Dim newScale As Double = Math.Pow(2, Math.Floor((Math.Log(addScale) / Math.Log(2))))

        If newScale > 1 Then
            Dim newWidth As Double = newScale * _zoomableObjectOriginalSize.Width

            Dim CountryRectLeft As Double = newWidth * minLon / 360
            Dim GraphLeft As Double = (containerSize.Width - (newWidth * lonRange / 360)) / 2
            Dim CountryRectTop As Double = newWidth * maxLat / 360
            Dim GraphTop As Double = (containerSize.Height - (newWidth * latRange / 360)) / 2

            contentOffsetTransform.X = -(CountryRectLeft - GraphLeft)
            contentOffsetTransform.Y = -(CountryRectTop - GraphTop)


            ContentScale = newScale

            With _zoomableObject
                .Width = _zoomableObjectOriginalSize.Width * newScale
                .Height = _zoomableObjectOriginalSize.Height * newScale
                .ContentScale = newScale
                .Translation = New Vector(contentOffsetTransform.X, contentOffsetTransform.Y)
                .minAirportZoom = newScale
                .RedrawMapAirportRouteAnimation()

            End With
        Else
            ResetWorld(animateType.airportAnimation)
        End If
    End Sub

    ''' <summary>
    ''' Zooms to a country's bounds with a fitted power-of-two scale, then sets an offset that puts
    ''' the bounds' left and top where a centred box would start. Example: original width 1000,
    ''' panel 1000 by 500, scale 8 and bounds left 100 with width 36 put the left edge at 2222.2 px
    ''' and the centred start at 100, so the offset X is -2122.2.
    ''' </summary>
    Public Sub ResizeForCountry(curCountry As DrawingVisualCountry)
        ' The ideal scale compares the container size with the country's size, floored to a power of two

        Dim CountryRectWidth As Double = (curCountry.info.Bounds.Width * containerSize.Width) / 360
        ' all entities are scaled by 360 (width), so the width is used as the benchmark
        Dim CountryRectHeight As Double = (curCountry.info.Bounds.Height * containerSize.Width) / 360
        Dim AddScale1 As Integer = Fix(containerSize.Width / CountryRectWidth)
        Dim AddScale2 As Integer = Fix(containerSize.Height / CountryRectHeight)
        Dim addScale As Double = Math.Min(AddScale1, AddScale2)
        Dim newScale As Double = Math.Pow(2, Math.Floor((Math.Log(addScale) / Math.Log(2))))
        ' Unlike the airline and airport fits, this clamp applies, and a fit of 1 still zooms
        ' rather than resetting.
        newScale = Math.Min(Math.Max(newScale, MinContentScale), MaxContentScale)

        Dim newWidth As Double = newScale * _zoomableObjectOriginalSize.Width

        Dim CountryRectLeft As Double = newWidth * curCountry.info.Bounds.Left / 360
        Dim GraphLeft As Double = (containerSize.Width - (newWidth * curCountry.info.Bounds.Width / 360)) / 2
        Dim CountryRectTop As Double = newWidth * curCountry.info.Bounds.Top / 360
        Dim GraphTop As Double = (containerSize.Height - (newWidth * curCountry.info.Bounds.Height / 360)) / 2


        contentOffsetTransform.X = -(CountryRectLeft - GraphLeft)
        contentOffsetTransform.Y = -(CountryRectTop - GraphTop)

        ContentScale = newScale

        With _zoomableObject
            .Width = _zoomableObjectOriginalSize.Width * newScale
            .Height = _zoomableObjectOriginalSize.Height * newScale
            .ContentScale = newScale
            .Translation = New Vector(contentOffsetTransform.X, contentOffsetTransform.Y)
            .RedrawMap(redrawType.recalculation)
        End With
    End Sub

    ''' <summary>
    ''' Shows the whole map centred at scale 1, or 2 when the panel is wider than 390/360 of the
    ''' map's original width. It sets MinContentScale to match, so wheel zoom cannot go below it.
    ''' While no original size has been recorded, it falls back to the map's actual size. aType
    ''' picks which map redraw follows.
    ''' </summary>
    Public Sub ResetWorld(aType As animateType)

        'currentscale is related to an orginal ratio of 1to2 in the current control i.e 1x2 screensize
        Dim newScale As Double = 1

        Dim origWidth As Double = 0
        Dim origHeight As Double = 0

        If _zoomableObjectOriginalSize.Width > 0 AndAlso _zoomableObjectOriginalSize.Height > 0 Then
            origWidth = _zoomableObjectOriginalSize.Width
            origHeight = _zoomableObjectOriginalSize.Height

        Else
            origWidth = _zoomableObject.ActualWidth
            origHeight = _zoomableObject.ActualHeight
        End If

        ' Example: a panel 800 wide and an original width of 800 give 866.7, which the panel does
        ' not exceed, so the scale stays 1.
        Dim minContentScaleSize As Double = (390 * origWidth) / 360
        If containerSize.Width > minContentScaleSize Then
            'force it to keep a 390 width min
            newScale = 2
            MinContentScale = 2

        Else
            MinContentScale = 1
        End If

        'finds the X,Y coord on the ORIGINAL image that will go in the center
        Dim newWidth As Double = newScale * origWidth

        Dim GraphLeft As Double = (containerSize.Width - newWidth) / 2
        ' Height is taken as half the scaled width, matching the 2:1 original size, and both
        ' margins centre the map. A negative margin means the map overflows the panel on that
        ' axis.
        Dim newHeight As Double = (newWidth * 180) / 360
        Dim GraphTop As Double = (containerSize.Height - newHeight) / 2

        contentOffsetTransform.X = GraphLeft
        contentOffsetTransform.Y = GraphTop

        ContentScale = newScale

        With _zoomableObject
            .Width = origWidth * newScale
            .Height = origHeight * newScale
            .ContentScale = newScale
            .Translation = New Vector(contentOffsetTransform.X, contentOffsetTransform.Y)
            Select Case aType
                Case animateType.NA
                    .RedrawMap(redrawType.recalculation)
                Case animateType.airportAnimation
                    .RedrawMapAirportRouteAnimation()
                Case animateType.airlineAnimation
                    .RedrawMapForAirlineRouteAnimation()
            End Select

        End With
    End Sub

    ''' <summary>
    ''' Every resize records the panel size, rebuilds the original size and discards the current
    ''' zoom and pan by resetting to the world view.
    ''' </summary>
    Private Sub ZoomControl_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        ' The unzoomed map is the whole world, 360 by 180 degrees, as wide as the panel.
        containerSize = e.NewSize
        _zoomableObjectOriginalSize = New Size(e.NewSize.Width, e.NewSize.Width / 2)
        ResetWorld(animateType.NA)
    End Sub

End Class
End Namespace
