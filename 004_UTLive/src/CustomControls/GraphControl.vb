' Draws a flight-statistics panel in one of three layouts, chosen by the bound graphMode. The
' weekly layout is a ring chart of the domestic and international share. The daily layout is a
' seven-day stacked bar chart. The hourly layout is a line chart one step per hour of the week; it
' is laid out seven viewport-widths wide and is panned by dragging. Data, brushes, pens, language
' strings and popup values reach the control through dependency properties that the constructor
' binds to the view model under resource key "utlvm". A size change or a change of the update
' trigger leads to DrawGraph or to an animation timer, and each drawing pass builds new
' DrawingVisual trees that replace the contents of the single VisualCollection. Weekly and daily
' changes animate by re-arming a 50 ms DispatcherTimer until the drawn angle or bar tops reach
' their targets, and isAnimating holds back hover popups until then.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Windows.Data
Imports System.Globalization
Imports AviationMath
Imports System.Windows.Controls
Imports System.Windows.Media.Effects
Imports System.Windows.Threading
Imports DataContainers
Imports DataContainers.UI

Namespace CustomControls
    ''' <summary>
    ''' A FrameworkElement that hosts its own visuals: the VisualChildrenCount and GetVisualChild
    ''' overrides expose visualChildren to WPF layout and rendering, so whatever is placed in that
    ''' collection is what appears on screen.
    ''' </summary>
    Public Class GraphControl
        Inherits FrameworkElement

#Region "Variables"
        ''' <summary>
        ''' Set in the Initialized handler from Parent; stays Nothing when the parent is not a
        ''' GraphContainer, and every user checks for that before reading the container's width.
        ''' </summary>
        Dim pContainer As GraphContainer
        ''' <summary>
        ''' Holds the current composite graph visual, plus at most one hover indicator visual added
        ''' after it; drawing passes clear it and add a fresh graph.
        ''' </summary>
        Private ReadOnly visualChildren As VisualCollection
        Private ReadOnly vm As utlive_ViewModel
        ''' <summary>
        ''' Pointer position at the moment the left button went down in hourly mode; each move
        ''' subtracts it from the live position to get the drag distance.
        ''' </summary>
        Private DragOffset As Point

        'Drawing transform. The same transform instance is applied to the hourly graph visual;
        'therefore, changes to the values of this instance will automatically update the
        'transformation of the graph. See LimitTransformOffset().
        Private ReadOnly contentOffsetTransform As TranslateTransform

        '--Cursors for the different drag states
        Private ReadOnly _grabCursor As Cursor
        Private ReadOnly _grabbingCursor As Cursor
        ''' <summary>
        ''' Captured once, from the first non-zero size. Drawing scales radii, gaps and step sizes
        ''' by ActualWidth / _originalSize.Width; for example, an original width of 400 and a
        ''' current width of 600 give a ratio of 1.5.
        ''' </summary>
        Private _originalSize As Size   'For determining when to rescale stroke thicknesses etc.
        ''' <summary>
        ''' Transform offset at the start of a drag; LimitTransformOffset adds the drag distance to
        ''' these values, so panning is measured from where the drag began, not accumulated per
        ''' move.
        ''' </summary>
        Private _origX, _origY As Double

        Private ReadOnly nfi As NumberFormatInfo

        ''' <summary>
        ''' Set true whenever an animation timer is re-armed and false when the animation completes;
        ''' while it is true, mouse moves do not build hover popups.
        ''' </summary>
        Private isAnimating As Boolean
        ''' <summary>
        ''' Tracks whether a daily popup indicator is currently among visualChildren, so OnMouseMove
        ''' knows whether to keep, drop or create one.
        ''' </summary>
        Private DailyPopVisible As Boolean

        '--Weekly Graph Animation
        Private _updateWeeklyTimer As DispatcherTimer
        ''' <summary>
        ''' Used as the weekly animation step in degrees per tick, and also as a general size of 10
        ''' for font sizes, the right margin, the shadow blur and the base gap between daily bars.
        ''' </summary>
        Private Const dChange As Double = 10
        ''' <summary>
        ''' Boundary angle the weekly ring is drawn at on the current tick; it moves toward
        ''' _DomesticAngle by dChange degrees per tick.
        ''' </summary>
        Private dCurrent As Double
        ''' <summary>
        ''' Target boundary angle, computed as the domestic share times 360, minus 90. Since -90
        ''' degrees points straight up in anglePoint, a 30% share gives 18 degrees.
        ''' </summary>
        Private _DomesticAngle As Double

        '--Daily Graph Animation
        Private _updateDailyTimer As DispatcherTimer
        ''' <summary>
        ''' Current bar tops, one entry per day; CalculateDailyTargets fills seven entries on its
        ''' first call, and the animation indexes them 0 to 6, so that call must come before any
        ''' tick.
        ''' </summary>
        Private ReadOnly dCurrentTop, iCurrentTop As List(Of Double)
        ''' <summary>
        ''' Whole lists are replaced by DailyTops on each target calculation.
        ''' </summary>
        Private dTargetTop, iTargetTop As List(Of Double)
        ''' <summary>
        ''' Per-day rectangles: the Current lists hold the animated frame being drawn, and the
        ''' Target lists are used for drawing without animation and for hit-testing the daily popup.
        ''' </summary>
        Private ReadOnly dCurrentList, iCurrentList, dTargetList, iTargetList As List(Of Rect)

#End Region

        ''' <summary>
        ''' vm must be resolved before SetupBindings, because every binding uses it as its source.
        ''' </summary>
        Public Sub New()
            visualChildren = New VisualCollection(Me)
            contentOffsetTransform = New TranslateTransform()

            ' Each cursor is built from resource bytes through a MemoryStream; the grab cursor
            ' marks the pannable hourly chart, and the grabbing cursor is shown while it is being
            ' dragged.
            _grabCursor = New Cursor(New IO.MemoryStream(My.Resources.grab))
            _grabbingCursor = New Cursor(New IO.MemoryStream(My.Resources.grabbing))

            ' Shares in whole percent, e.g. "75%".
            nfi = New NumberFormatInfo With {.PercentDecimalDigits = 0, .PercentPositivePattern = 1}

            dCurrentTop = New List(Of Double)
            iCurrentTop = New List(Of Double)
            dCurrentList = New List(Of Rect)
            iCurrentList = New List(Of Rect)
            dTargetList = New List(Of Rect)
            iTargetList = New List(Of Rect)

            ' The animation steps re-arm these; they only act on a timer that exists.
            _updateWeeklyTimer = New DispatcherTimer
            _updateDailyTimer = New DispatcherTimer

            ' FindResource throws if the key cannot be found, so the control cannot be built
            ' without a "utlvm" resource that is reachable from it.
            vm = DirectCast(FindResource("utlvm"), utlive_ViewModel)
            SetupBindings()
        End Sub

#Region "draw functions"
        Private Sub GraphControl_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
            ' TryCast yields Nothing rather than throwing when the parent is some other element
            ' type.
            pContainer = TryCast(Parent, GraphContainer)
        End Sub

        Protected Overrides Sub OnRender(ByVal dc As DrawingContext)
            ' Filling the whole render area, even with the default Transparent brush, makes the
            ' control hit-testable everywhere, so mouse events arrive over empty parts of the
            ' graph.
            dc.DrawRectangle(Background, Nothing, New Rect(RenderSize))
        End Sub

        Protected Overrides ReadOnly Property VisualChildrenCount() As Integer
            Get
                Return visualChildren.Count
            End Get
        End Property

        Protected Overrides Function GetVisualChild(ByVal index As Integer) As Visual
            ' Guards the override contract: WPF only asks for indices below VisualChildrenCount.
            If index < 0 OrElse index >= visualChildren.Count Then
                Throw New ArgumentOutOfRangeException("index")
            End If
            Return visualChildren(index)
        End Function

        Protected Overrides Sub OnRenderSizeChanged(ByVal sizeInfo As SizeChangedInfo)
            ' Only the first real size is stored, which makes it the reference for every later
            ' changeRatio.
            If _originalSize.Width = 0 Or _originalSize.Height = 0 Then
                _originalSize.Width = ActualWidth
                _originalSize.Height = ActualHeight
            End If

            ' Resizing sets Width, which can start another layout pass; the current pass still
            ' draws at the RenderSize it was given.
            If Me.graphMode = GraphType.hourly Then
                ResizeToHourly()
            Else
                ResizeToStandard()
            End If

            DrawGraph(New Size(RenderSize.Width, RenderSize.Height))
            MyBase.OnRenderSizeChanged(sizeInfo)
        End Sub 'OnRenderSizeChanged

        ''' <summary>
        ''' Panning exists only in hourly mode: the hover indicator is removed, the start offset and
        ''' press point are recorded, and mouse capture keeps move events arriving while the pointer
        ''' is outside the control.
        ''' </summary>
        Protected Overrides Sub OnMouseLeftButtonDown(ByVal e As MouseButtonEventArgs)
            If Me.graphMode = GraphType.hourly Then
                Me.RemoveFlightsHourlyIndicator()

                _origX = contentOffsetTransform.X
                _origY = contentOffsetTransform.Y
                DragOffset = e.GetPosition(Me)

                CaptureMouse()
            End If
            MyBase.OnMouseLeftButtonDown(e)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            ' Dragging is read from the button state rather than from capture, so it is also true
            ' when the button was pressed outside the control and then moved in.
            Dim isDragging As Boolean = e.LeftButton = MouseButtonState.Pressed
            Me.SetCursor(isDragging, True)
            Dim mousePos As Point = e.GetPosition(Me)

            ' Drag distance is the live position minus the press point; LimitTransformOffset adds
            ' it to the starting offset and clamps the result.
            If isDragging = True AndAlso Me.graphMode = GraphType.hourly Then
                Dim offsetX As Double = mousePos.X - DragOffset.X
                Dim offsetY As Double = mousePos.Y - DragOffset.Y

                LimitTransformOffset(offsetX, offsetY)
            ElseIf isDragging = False AndAlso Me.graphMode = GraphType.daily Then
                If Not isAnimating Then
                    If DailyPopVisible Then
                        ' SetDailyPopValues also refreshes the bound popup data, but the indicator
                        ' visual already on screen is left as it is while the pointer stays over
                        ' any bar.
                        If Not SetDailyPopValues(mousePos) Then
                            RemoveFlightsDailyIndicator()
                        End If
                    Else
                        If SetDailyPopValues(mousePos) Then
                            ' Called before adding so that visualChildren holds only the graph
                            ' when the new indicator is appended.
                            RemoveFlightsDailyIndicator()
                            AddFlightsDailyIndicator(mousePos)
                        End If
                    End If
                Else
                    ' Hides any popup while bars are moving, because the rectangles it was
                    ' hit-tested against are changing.
                    If DailyPopVisible Then RemoveFlightsDailyIndicator()
                End If
            ElseIf isDragging = False AndAlso Me.graphMode = GraphType.hourly AndAlso Not isAnimating Then
                RemoveFlightsHourlyIndicator()
                AddFlightsHourlyIndicator(mousePos.X)
            End If

            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseLeftButtonUp(ByVal e As MouseButtonEventArgs)
            ' Passing isMoving False selects the resting cursor for the mode: grab for hourly,
            ' arrow otherwise.
            Me.SetCursor(False, False)

            If Me.graphMode = GraphType.hourly Then
                DragOffset = New Point()
                ReleaseMouseCapture()
                ' Redraws the full hourly graph after the drag; the pan offset is kept because
                ' DrawFlightsHourly reuses contentOffsetTransform without resetting it.
                DrawGraph(New Size(ActualWidth, ActualHeight))
            End If
            MyBase.OnMouseLeftButtonUp(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As MouseEventArgs)
            If Me.graphMode = GraphType.daily Then RemoveFlightsDailyIndicator()
            If Me.graphMode = GraphType.hourly Then RemoveFlightsHourlyIndicator()
            MyBase.OnMouseLeave(e)
        End Sub

        ''' <summary>
        ''' Clamps the pan so the wide hourly chart never leaves a gap. For a container 500 wide,
        ''' graphMinX = 75 + 425 * 7 = 3050, which matches the Width set by ResizeToHourly, and X is
        ''' kept in [-2550, 0]. Y is always clamped to 0, so only horizontal panning has any effect.
        ''' </summary>
        Private Sub LimitTransformOffset(ByVal dX As Double, ByVal dY As Double)
            Dim maxX As Double = 0
            If Not pContainer Is Nothing Then maxX = pContainer.ActualWidth

            Dim graphMinX As Double = 75 + ((maxX - 75) * 7)

            Dim left As Double = _origX + dX
            Dim top As Double = _origY + dY

            Dim maxLeftOffset As Double = -(graphMinX - maxX)
            Dim maxTopOffset As Double = 0
            contentOffsetTransform.X = Math.Max(Math.Min(left, 0), maxLeftOffset)
            contentOffsetTransform.Y = Math.Max(Math.Min(top, 0), maxTopOffset)

        End Sub 'LimitTransformOffset()

        ''' <summary>
        ''' Result by case: not moving gives grab in hourly mode and arrow otherwise; moving with
        ''' the button down gives grabbing in hourly mode; moving without the button gives grab in
        ''' hourly mode; any other mode always gets arrow. The cursor is only assigned when it
        ''' differs, so repeated moves do not reset it.
        ''' </summary>
        Private Sub SetCursor(ByVal mouseDown As Boolean, ByVal isMoving As Boolean)
            Dim moving As Boolean = True
            If isMoving = False Then
                If Me.graphMode = GraphType.hourly Then
                    If Not (Me.Cursor Is _grabCursor) Then
                        Me.Cursor = _grabCursor
                    End If
                Else
                    If Not (Me.Cursor Is Cursors.Arrow) Then
                        Me.Cursor = Cursors.Arrow
                    End If
                End If
            ElseIf isMoving = moving Then
                If mouseDown = True Then
                    If Me.graphMode = GraphType.hourly Then
                        If Not (Me.Cursor Is _grabbingCursor) Then
                            Me.Cursor = _grabbingCursor
                        End If
                    Else
                        If Not (Me.Cursor Is Cursors.Arrow) Then
                            Me.Cursor = Cursors.Arrow
                        End If
                    End If
                Else
                    If Me.graphMode = GraphType.hourly Then
                        If Not (Me.Cursor Is _grabCursor) Then
                            Me.Cursor = _grabCursor
                        End If
                    Else
                        If Not (Me.Cursor Is Cursors.Arrow) Then
                            Me.Cursor = Cursors.Arrow
                        End If
                    End If
                End If
            End If
        End Sub

#Region "weekly animation"

        ''' <summary>
        ''' Each call stops and discards the previous timer before creating and starting a new one,
        ''' so only one timer ever ticks. Because the tick handler re-arms it, the timer fires once
        ''' per step rather than repeating on its own. Nothing happens if the field is Nothing.
        ''' </summary>
        Private Sub resetWeeklyAnimationTimer(newInterval As Long)
            If Not _updateWeeklyTimer Is Nothing Then
                isAnimating = True
                _updateWeeklyTimer.Stop()
                _updateWeeklyTimer = Nothing
                _updateWeeklyTimer = New DispatcherTimer
                ' UpdateWeeklyValues takes no parameters; Visual Basic's relaxed delegate
                ' conversion lets it handle the Tick event anyway.
                AddHandler _updateWeeklyTimer.Tick, AddressOf UpdateWeeklyValues
                ' The five-argument TimeSpan reads days, hours, minutes, seconds, milliseconds, so
                ' 50 gives a 50 ms step.
                _updateWeeklyTimer.Interval = New TimeSpan(0, 0, 0, 0, CInt(newInterval))
                _updateWeeklyTimer.Start()
            End If
        End Sub

        ''' <summary>
        ''' One animation step. The target is recomputed from Stats on every tick. Example: Domestic
        ''' 30 and International 70 give a target of 18; starting from -90, the angle moves 10
        ''' degrees per tick to 10, then the remaining 8 is within the step, so it snaps to 18 and
        ''' stops after 11 ticks.
        ''' </summary>
        Public Sub UpdateWeeklyValues()
            Dim complete As Boolean = False
            If Not _updateWeeklyTimer Is Nothing Then
                Dim change As Integer

                Dim total As Double = Stats.Domestic + Stats.International
                ' With both counts zero this is 0 / 0, which in Double arithmetic gives NaN rather
                ' than an exception; the NumberValid check below turns that into -90, an empty
                ' domestic slice.
                Dim domDec As Double = Stats.Domestic / total

                _DomesticAngle = (domDec * 360) - 90
                If (NumberValid(_DomesticAngle) = False) Then _DomesticAngle = -90  'something odd happened, just reset

                ' CInt rounds the difference to a whole number before it is compared with the
                ' 10-degree step.
                change = CInt(_DomesticAngle - dCurrent)

                If Math.Abs(change) > Math.Abs(dChange) Then
                    'still far from the target angle, move by dChange
                    If dCurrent < _DomesticAngle Then
                        dCurrent = dCurrent + dChange
                    Else
                        dCurrent = dCurrent - dChange
                    End If
                Else
                    'close enough, snap to the target angle
                    dCurrent = _DomesticAngle
                    complete = True
                End If

                ' Draws the intermediate frame every tick, including the final snapped one.
                DrawFlightsWeeklyAnimateTo(dCurrent)

                If complete Then
                    isAnimating = False
                    _updateWeeklyTimer.Stop()
                Else
                    ' Re-arming, rather than leaving the timer running, lets each step pick up
                    ' freshly recomputed stats.
                    resetWeeklyAnimationTimer(50)
                End If
            End If
        End Sub

#End Region

#Region "daily animation"
        ''' <summary>
        ''' Same single-timer re-arm pattern as the weekly timer, but driving UpdateDailyValues.
        ''' </summary>
        Private Sub resetDailyAnimationTimer(newInterval As Long)
            If Not _updateDailyTimer Is Nothing Then
                isAnimating = True
                _updateDailyTimer.Stop()
                _updateDailyTimer = Nothing
                _updateDailyTimer = New DispatcherTimer
                AddHandler _updateDailyTimer.Tick, AddressOf UpdateDailyValues
                _updateDailyTimer.Interval = New TimeSpan(0, 0, 0, 0, CInt(newInterval))
                _updateDailyTimer.Start()
            End If
        End Sub

        ''' <summary>
        ''' One frame of the daily bar animation. complete starts True, and any top that still has
        ''' more than one step to go clears it, so the timer keeps re-arming until all fourteen tops
        ''' have settled.
        ''' </summary>
        Public Sub UpdateDailyValues()
            Dim complete As Boolean = True

            Dim stepChange As Integer = 5
            If Not _updateDailyTimer Is Nothing Then

                'calculate the widths for the bars
                Dim changeRatio As Double = ActualWidth / _originalSize.Width
                ' The per-tick movement scales with width: a ratio of 1.5 gives 5 * 1.5 = 7.5,
                ' which CInt rounds to 8 px per tick.
                stepChange = CInt(stepChange * changeRatio)

                Dim intervalLineHeight As Double
                ' The plot area leaves 20 px on the right and 50 px at the bottom for day labels
                ' and the legend.
                Dim actualGraphWidth As Double = ActualWidth - 20
                Dim actualGraphHeight As Double = ActualHeight - 50

                intervalLineHeight = ((dChange * changeRatio))

                ' Seven bars share the width after a 65 px left offset and seven gaps. At width
                ' 600 with ratio 1.5: the graph width is 580 and the gap is 15, so each bar is
                ' (580 - 65 - 105) / 7 ≈ 58.6, the first bar starts at 72.5, and each next one is
                ' 73.6 to the right. DrawFlightsDailyFramework repeats this layout so that day
                ' ticks sit under bar centres.
                Dim barWidth = (actualGraphWidth - 65 - (intervalLineHeight * 7)) / 7
                Dim drawXBase As Double = 65 + (intervalLineHeight / 2)

                Dim skipWidth = barWidth + intervalLineHeight
                Dim drawX = drawXBase
                For dayCount = 0 To 6
                    ' Inside the loop this local hides the class constant: it is the pixel
                    ' distance from the current domestic top to its target, positive when the
                    ' target is lower on screen.
                    Dim dChange As Double = (dTargetTop(dayCount) - dCurrentTop(dayCount))
                    Dim iChange As Double = (iTargetTop(dayCount) - iCurrentTop(dayCount))

                    Dim dCurY As Double = dCurrentTop(dayCount)
                    Dim iCurY As Double = iCurrentTop(dayCount)

                    ' Screen y grows downward, so adding the step lowers the top and shortens the
                    ' bar; within one step the top snaps exactly onto its target.
                    If Math.Abs(dChange) > stepChange Then
                        'still far from the target, move the bar top by stepChange
                        If dCurrentTop(dayCount) < dTargetTop(dayCount) Then
                            dCurY = dCurrentTop(dayCount) + stepChange
                            dCurrentTop(dayCount) = dCurY
                        Else
                            dCurY = dCurrentTop(dayCount) - stepChange
                            dCurrentTop(dayCount) = dCurY
                        End If
                        complete = False
                    Else
                        'close enough, so put the bar top right at the destination
                        dCurY = dTargetTop(dayCount)
                        dCurrentTop(dayCount) = dTargetTop(dayCount)
                    End If

                    If Math.Abs(iChange) > stepChange Then
                        'still far from the target, move the bar top by stepChange
                        If iCurrentTop(dayCount) < iTargetTop(dayCount) Then
                            iCurY = iCurrentTop(dayCount) + stepChange
                            iCurrentTop(dayCount) = iCurY
                        Else
                            iCurY = iCurrentTop(dayCount) - stepChange
                            iCurrentTop(dayCount) = iCurY
                        End If
                        complete = False
                    Else
                        'close enough, so put the bar top right at the destination
                        iCurY = iTargetTop(dayCount)
                        iCurrentTop(dayCount) = iTargetTop(dayCount)
                    End If

                    ' International is the bottom segment, from its top down to the axis line;
                    ' domestic is stacked above it, ending 4 px above the international top to
                    ' leave a visible gap.
                    Dim origHeight = actualGraphHeight - iCurY

                    Dim dcHeight = iCurY - dCurY - 4
                    Dim origHeight2 = actualGraphHeight - iTargetTop(dayCount)
                    Dim dttHeight = iTargetTop(dayCount) - dTargetTop(dayCount) - 4
                    ' Rect throws on a negative height, so a segment whose top has passed its
                    ' lower edge during animation is drawn with zero height instead.
                    If dcHeight > 0 Then
                        dCurrentList(dayCount) = New Rect(drawX, dCurY, barWidth, dcHeight)
                    Else
                        dCurrentList(dayCount) = New Rect(drawX, dCurY, barWidth, 0)
                    End If
                    If origHeight > 0 Then
                        iCurrentList(dayCount) = New Rect(drawX, iCurY, barWidth, origHeight)
                    Else
                        iCurrentList(dayCount) = New Rect(drawX, iCurY, barWidth, 0)
                    End If

                    ' Target rectangles take the current tops as Y with the final heights; once
                    ' every top has reached its target they are the final bars, and the popup
                    ' hit-test uses them.
                    If dttHeight > 0 Then
                        dTargetList(dayCount) = New Rect(drawX, dCurrentTop(dayCount), barWidth, dttHeight)
                    Else
                        dTargetList(dayCount) = New Rect(drawX, dCurrentTop(dayCount), barWidth, 0)
                    End If
                    If origHeight2 > 0 Then
                        iTargetList(dayCount) = New Rect(drawX, iCurrentTop(dayCount), barWidth, origHeight2)
                    Else
                        iTargetList(dayCount) = New Rect(drawX, iCurrentTop(dayCount), barWidth, 0)
                    End If

                    drawX += skipWidth
                Next

                ' True selects the Current rectangles, so this frame shows the intermediate bar
                ' positions.
                DrawFlightsDaily(True)


                If complete Then
                    isAnimating = False
                    _updateDailyTimer.Stop()
                Else
                    resetDailyAnimationTimer(50)
                End If
            End If
        End Sub
#End Region

#Region "graph drawing"
        ''' <summary>
        ''' Finds the first day whose settled domestic or international bar contains the point and
        ''' writes that day's figures into vm.stats.DailyPop; through the two-way binding that is
        ''' the object PopStats reads when the indicator is drawn. Any exception, for example from
        ''' lists not yet filled, is swallowed and reported as no hit.
        ''' </summary>
        Private Function SetDailyPopValues(mPos As Point) As Boolean
            Try
                For dayIndex As Integer = 0 To 6
                    If dTargetList(dayIndex).Contains(mPos) OrElse iTargetList(dayIndex).Contains(mPos) Then
                        With vm.stats.DailyPop
                            .DayValue = dayIndex
                            .DomesticValue = Stats.ListDomestic(dayIndex)
                            .InternationalValue = Stats.ListInternational(dayIndex)
                            .TotalValue = Stats.ListDomestic(dayIndex) + Stats.ListInternational(dayIndex)
                        End With
                        Return True
                    End If
                Next
            Catch ex As Exception
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Weekly draws straight at the target angle with no animation; daily recomputes targets
        ''' from the given size and animates from the current tops; hourly draws immediately.
        ''' </summary>
        Private Sub DrawGraph(sz As Size)
            Select Case graphMode
                Case GraphType.weekly
                    DrawFlightsWeeklySnapTo()
                Case GraphType.daily
                    CalculateDailyTargets(sz)
                    resetDailyAnimationTimer(50)
                Case GraphType.hourly
                    DrawFlightsHourly()
            End Select
        End Sub

        ''' <summary>
        ''' Builds three layers in drawing order (shadowed base ring, pie slices, legend and titles)
        ''' and swaps them in as the only child. At ratio 1 the base ring spans radius 43 to 103 and
        ''' the slices 48 to 98, so 5 px of base shows on each side. The centre sits 10 px plus the
        ''' outer radius from the right edge, at half height.
        ''' </summary>
        Private Sub DrawFlightsWeeklySnapTo()
            Dim weeklyVisual As New DrawingVisual
            setClip(5, dChange)
            ' Drawing is skipped while sizes are zero, because changeRatio divides by the
            ' reference width, and while the bound data is updating, which leaves the previous
            ' visuals in place.
            If DrawSizeValid() And Not isUpdating Then
                Dim changeRatio As Double = ActualWidth / _originalSize.Width
                Dim bgOuterRadius As Double = 103 * changeRatio
                Dim bgInnerRadius As Double = 43 * changeRatio
                Dim pieOuterRadius As Double = 98 * changeRatio
                Dim pieInnerRadius As Double = 48 * changeRatio
                Dim legendSize As New Size(125 * changeRatio, 25 * changeRatio)
                Dim ctrPoint As New Point(ActualWidth - dChange - bgOuterRadius, ActualHeight / 2)

                weeklyVisual.Children.Add(DrawFlightsWeeklyWorldBackground(ctrPoint, bgOuterRadius, bgInnerRadius))
                weeklyVisual.Children.Add(DrawFlightsWeeklyPieChartSnapTo(ctrPoint, pieOuterRadius, pieInnerRadius))
                weeklyVisual.Children.Add(DrawFlightsWeeklyWorldLegend(ctrPoint, legendSize))

                If Not weeklyVisual Is Nothing Then
                    visualChildren.Clear()
                    visualChildren.Add(weeklyVisual)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same layout as the snap version, but the slice boundary comes from the animated angle
        ''' passed in by UpdateWeeklyValues.
        ''' </summary>
        Private Sub DrawFlightsWeeklyAnimateTo(DomesticAngle As Double)
            Dim weeklyVisual As New DrawingVisual
            setClip(5, dChange)
            If DrawSizeValid() And Not isUpdating Then
                Dim changeRatio As Double = ActualWidth / _originalSize.Width
                Dim bgOuterRadius As Double = 103 * changeRatio
                Dim bgInnerRadius As Double = 43 * changeRatio
                Dim pieOuterRadius As Double = 98 * changeRatio
                Dim pieInnerRadius As Double = 48 * changeRatio
                Dim legendSize As New Size(125 * changeRatio, 25 * changeRatio)
                Dim ctrPoint As New Point(ActualWidth - dChange - bgOuterRadius, ActualHeight / 2)

                weeklyVisual.Children.Add(DrawFlightsWeeklyWorldBackground(ctrPoint, bgOuterRadius, bgInnerRadius))
                weeklyVisual.Children.Add(DrawFlightsWeeklyPieChartAnimateTo(ctrPoint, pieOuterRadius, pieInnerRadius, DomesticAngle))
                weeklyVisual.Children.Add(DrawFlightsWeeklyWorldLegend(ctrPoint, legendSize))

                If Not weeklyVisual Is Nothing Then
                    visualChildren.Clear()
                    visualChildren.Add(weeklyVisual)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Angles follow anglePoint, where -90 is the top and angles grow clockwise on screen.
        ''' Domestic runs from -90 to domAngle and international from there round to 270. For a 30%
        ''' share: domAngle = 18, the domestic label sits at (18 + 90) / 2 - 90 = -36, and the
        ''' international label at 18 + (270 - 18) / 2 = 144.
        ''' </summary>
        Private Function DrawFlightsWeeklyPieChartSnapTo(ctrPoint As Point, oRadius As Double, iRadius As Double) As DrawingVisual
            Dim pieVisual As New DrawingVisual
            Dim total As Double = Stats.Domestic + Stats.International
            Dim domDec As Double = Stats.Domestic / total
            Dim intDec As Double = Stats.International / total
            ' A zero total makes both ratios NaN; forcing them to 0 gives "0%" labels instead of
            ' NaN text.
            If (NumberValid(domDec) = False) Then domDec = 0
            If (NumberValid(intDec) = False) Then intDec = 0
            Dim domText As String = domDec.ToString("P", nfi)
            Dim intText As String = intDec.ToString("P", nfi)

            Dim domAngle As Double = domDec * 360 - 90
            Dim domMidAngle As Double = (domAngle - -90) / 2 - 90
            Dim intStartAngle As Double = domAngle
            Dim intMidAngle As Double = intStartAngle + (270 - intStartAngle) / 2

            ' atan(3 / r) is the angle that about 3 px of arc subtends at radius r; each slice is
            ' inset by it at both ends, so adjacent slices are separated by roughly 6 px at both
            ' the inner and outer edge. At r = 48 it is about 3.6 degrees.
            Dim iGapAngle As Double = AviationMath.AviationMath.RadiansToDegrees(Math.Atan(3 / iRadius))
            Dim oGapAngle As Double = AviationMath.AviationMath.RadiansToDegrees(Math.Atan(3 / oRadius))

            ' WPF needs the large-arc flag when a sweep exceeds 180 degrees; the domestic sweep is
            ' domAngle + 90, so the flag is set past 90, and international, the complement, takes
            ' the opposite flag.
            Dim domLargeArc As Boolean = CBool(IIf(domAngle > 90, True, False))
            Dim intLargeArc As Boolean = CBool(IIf(domLargeArc, False, True))

            Dim midRadius As Double = iRadius + (oRadius - iRadius) / 2
            ' A label is shown only when its slice spans more than three times the angle subtended
            ' by the 15 px label circle at mid radius. At ratio 1: midRadius 73 gives about 11.6
            ' degrees times 3 ≈ 34.8, so slices under roughly 9.7% lose their label.
            Dim labelAngle As Double = AviationMath.AviationMath.RadiansToDegrees(Math.Atan(15 / midRadius)) * 3
            Dim showDomLabel As Boolean = CBool(IIf(domAngle - -90 > labelAngle, True, False))
            Dim showIntLabel As Boolean = CBool(IIf(270 - domAngle > labelAngle, True, False))

            Dim domOuterStart As Point = anglePoint(-90 + oGapAngle, oRadius, ctrPoint)
            Dim domOuterEnd As Point = anglePoint(domAngle - oGapAngle, oRadius, ctrPoint)
            Dim domInnerEnd As Point = anglePoint(domAngle - iGapAngle, iRadius, ctrPoint)
            Dim domInnerStart As Point = anglePoint(-90 + iGapAngle, iRadius, ctrPoint)
            Dim domLabelPt As Point = anglePoint(domMidAngle, midRadius, ctrPoint)

            Dim intOuterStart As Point = anglePoint(intStartAngle + oGapAngle, oRadius, ctrPoint)
            Dim intOuterEnd As Point = anglePoint(270 - oGapAngle, oRadius, ctrPoint)
            Dim intInnerEnd As Point = anglePoint(270 - iGapAngle, iRadius, ctrPoint)
            Dim intInnerStart As Point = anglePoint(intStartAngle + iGapAngle, iRadius, ctrPoint)
            Dim intLabelPt As Point = anglePoint(intMidAngle, midRadius, ctrPoint)

            Dim domGeometry As New PathGeometry
            Dim domFigure As New PathFigure
            domGeometry.Figures.Add(domFigure)
            domFigure.StartPoint = domOuterStart
            ' Each slice is a closed band: outer arc clockwise, a straight line inward, the inner
            ' arc counter-clockwise back, then a line to the start.
            domFigure.Segments.Add(New ArcSegment(domOuterEnd, New Size(oRadius, oRadius), 0, domLargeArc, SweepDirection.Clockwise, True))
            domFigure.Segments.Add(New LineSegment(domInnerEnd, True))
            domFigure.Segments.Add(New ArcSegment(domInnerStart, New Size(iRadius, iRadius), 0, domLargeArc, SweepDirection.Counterclockwise, True))
            domFigure.Segments.Add(New LineSegment(domOuterStart, True))

            Dim intGeometry As New PathGeometry
            Dim intFigure As New PathFigure
            intGeometry.Figures.Add(intFigure)
            intFigure.StartPoint = intOuterStart
            intFigure.Segments.Add(New ArcSegment(intOuterEnd, New Size(oRadius, oRadius), 0, intLargeArc, SweepDirection.Clockwise, True))
            intFigure.Segments.Add(New LineSegment(intInnerEnd, True))
            intFigure.Segments.Add(New ArcSegment(intInnerStart, New Size(iRadius, iRadius), 0, intLargeArc, SweepDirection.Counterclockwise, True))
            intFigure.Segments.Add(New LineSegment(intOuterStart, True))

            ' Two concentric ellipses in a GeometryGroup fill, under its default EvenOdd rule,
            ' only the band between them, inset half a pixel from the slice edges; it is drawn
            ' over both slices as an overlay.
            Dim outerHighlight As New EllipseGeometry
            outerHighlight.Center = ctrPoint
            outerHighlight.RadiusX = oRadius - 0.5
            outerHighlight.RadiusY = oRadius - 0.5

            Dim innerHighlight As New EllipseGeometry
            innerHighlight.Center = ctrPoint
            innerHighlight.RadiusX = iRadius + 0.5
            innerHighlight.RadiusY = iRadius + 0.5

            Dim highlightGroup As New GeometryGroup
            highlightGroup.Children.Add(outerHighlight)
            highlightGroup.Children.Add(innerHighlight)

            Using dc As DrawingContext = pieVisual.RenderOpen()
                dc.DrawGeometry(vBrushes.stats.green_light, vPens.stats.Green10, domGeometry)
                dc.DrawGeometry(vBrushes.stats.blue_light, vPens.stats.Blue10, intGeometry)
                dc.DrawGeometry(vBrushes.stats.highlight, Nothing, highlightGroup)

                If showDomLabel Then
                    Dim domLabel As New FormattedText(domText, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.SemiBoldTypeFace, 10.5, vBrushes.stats.green_dark)
                    ' The percent sign is the last character under the nfi pattern, so only it is
                    ' reduced to 9 pt.
                    Dim pctIndex As Integer = domLabel.Text.Length - 1
                    domLabel.SetFontSize(9, pctIndex, 1)
                    Dim domLabelOrigin As New Point(domLabelPt.X - domLabel.WidthIncludingTrailingWhitespace / 2, domLabelPt.Y - domLabel.Height / 2)
                    ' A white 15 px disc at the slice midpoint serves as the label background; the
                    ' text is centred on it from its measured width and height.
                    dc.DrawEllipse(Brushes.White, vPens.stats.Green20, domLabelPt, 15, 15)
                    dc.DrawText(domLabel, domLabelOrigin)
                End If

                If showIntLabel Then
                    Dim intLabel As New FormattedText(intText, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.SemiBoldTypeFace, 10.5, vBrushes.stats.blue_dark)
                    Dim pctIndex As Integer = intLabel.Text.Length - 1
                    intLabel.SetFontSize(9, pctIndex, 1)
                    Dim intLabelOrigin As New Point(intLabelPt.X - intLabel.WidthIncludingTrailingWhitespace / 2, intLabelPt.Y - intLabel.Height / 2)
                    dc.DrawEllipse(Brushes.White, vPens.stats.Blue20, intLabelPt, 15, 15)
                    dc.DrawText(intLabel, intLabelOrigin)
                End If
            End Using

            Return pieVisual
        End Function

        ''' <summary>
        ''' Differs from the snap version in three ways: the boundary angle is a parameter, only
        ''' half the gap angle is applied at each slice end, and the percent resize is guarded for
        ''' short text. The share text is still computed from the current stats, so labels show the
        ''' final percentages while the ring moves.
        ''' </summary>
        Private Function DrawFlightsWeeklyPieChartAnimateTo(ctrPoint As Point, oRadius As Double, iRadius As Double, domesticAngle As Double) As DrawingVisual
            Dim pieVisual As New DrawingVisual
            Dim total As Double = Stats.Domestic + Stats.International
            Dim domDec As Double = Stats.Domestic / total
            Dim intDec As Double = Stats.International / total
            Dim domText As String = domDec.ToString("P", nfi)
            Dim intText As String = intDec.ToString("P", nfi)

            Dim domAngle As Double = domesticAngle
            Dim domMidAngle As Double = (domAngle - -90) / 2 - 90
            Dim intStartAngle As Double = domAngle
            Dim intMidAngle As Double = intStartAngle + (270 - intStartAngle) / 2

            Dim iGapAngle As Double = AviationMath.AviationMath.RadiansToDegrees(Math.Atan(3 / iRadius))
            Dim oGapAngle As Double = AviationMath.AviationMath.RadiansToDegrees(Math.Atan(3 / oRadius))
            ' Half gaps make the animated slices sit about 3 px apart rather than 6.
            Dim iHalfGap As Double = iGapAngle / 2
            Dim oHalfGap As Double = oGapAngle / 2

            Dim domLargeArc As Boolean = CBool(IIf(domAngle > 90, True, False))
            Dim intLargeArc As Boolean = CBool(IIf(domLargeArc, False, True))

            Dim midRadius As Double = iRadius + (oRadius - iRadius) / 2
            Dim labelAngle As Double = AviationMath.AviationMath.RadiansToDegrees(Math.Atan(15 / midRadius)) * 3
            Dim showDomLabel As Boolean = CBool(IIf(domAngle - -90 > labelAngle, True, False))
            Dim showIntLabel As Boolean = CBool(IIf(270 - domAngle > labelAngle, True, False))

            Dim domOuterStart As Point = anglePoint(-90 + oHalfGap, oRadius, ctrPoint)
            Dim domOuterEnd As Point = anglePoint(domAngle - oHalfGap, oRadius, ctrPoint)
            Dim domInnerEnd As Point = anglePoint(domAngle - iHalfGap, iRadius, ctrPoint)
            Dim domInnerStart As Point = anglePoint(-90 + iHalfGap, iRadius, ctrPoint)
            Dim domLabelPt As Point = anglePoint(domMidAngle, midRadius, ctrPoint)

            Dim intOuterStart As Point = anglePoint(intStartAngle + oHalfGap, oRadius, ctrPoint)
            Dim intOuterEnd As Point = anglePoint(270 - oHalfGap, oRadius, ctrPoint)
            Dim intInnerEnd As Point = anglePoint(270 - iHalfGap, iRadius, ctrPoint)
            Dim intInnerStart As Point = anglePoint(intStartAngle + iHalfGap, iRadius, ctrPoint)
            Dim intLabelPt As Point = anglePoint(intMidAngle, midRadius, ctrPoint)

            Dim domGeometry As New PathGeometry
            Dim domFigure As New PathFigure
            domGeometry.Figures.Add(domFigure)
            domFigure.StartPoint = domOuterStart
            domFigure.Segments.Add(New ArcSegment(domOuterEnd, New Size(oRadius, oRadius), 0, domLargeArc, SweepDirection.Clockwise, True))
            domFigure.Segments.Add(New LineSegment(domInnerEnd, True))
            domFigure.Segments.Add(New ArcSegment(domInnerStart, New Size(iRadius, iRadius), 0, domLargeArc, SweepDirection.Counterclockwise, True))
            domFigure.Segments.Add(New LineSegment(domOuterStart, True))

            Dim intGeometry As New PathGeometry
            Dim intFigure As New PathFigure
            intGeometry.Figures.Add(intFigure)
            intFigure.StartPoint = intOuterStart
            intFigure.Segments.Add(New ArcSegment(intOuterEnd, New Size(oRadius, oRadius), 0, intLargeArc, SweepDirection.Clockwise, True))
            intFigure.Segments.Add(New LineSegment(intInnerEnd, True))
            intFigure.Segments.Add(New ArcSegment(intInnerStart, New Size(iRadius, iRadius), 0, intLargeArc, SweepDirection.Counterclockwise, True))
            intFigure.Segments.Add(New LineSegment(intOuterStart, True))

            Dim outerHighlight As New EllipseGeometry
            outerHighlight.Center = ctrPoint
            outerHighlight.RadiusX = oRadius - 0.5
            outerHighlight.RadiusY = oRadius - 0.5

            Dim innerHighlight As New EllipseGeometry
            innerHighlight.Center = ctrPoint
            innerHighlight.RadiusX = iRadius + 0.5
            innerHighlight.RadiusY = iRadius + 0.5

            Dim highlightGroup As New GeometryGroup
            highlightGroup.Children.Add(outerHighlight)
            highlightGroup.Children.Add(innerHighlight)

            Using dc As DrawingContext = pieVisual.RenderOpen()
                dc.DrawGeometry(vBrushes.stats.green_light, vPens.stats.Green10, domGeometry)
                dc.DrawGeometry(vBrushes.stats.blue_light, vPens.stats.Blue10, intGeometry)
                dc.DrawGeometry(vBrushes.stats.highlight, Nothing, highlightGroup)

                If showDomLabel Then
                    Dim domLabel As New FormattedText(domText, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.SemiBoldTypeFace, 10.5, vBrushes.stats.green_dark)
                    Dim pctIndex As Integer = domLabel.Text.Length - 1
                    If pctIndex > 0 Then
                        domLabel.SetFontSize(9, pctIndex, 1)
                    End If
                    Dim domLabelOrigin As New Point(domLabelPt.X - domLabel.WidthIncludingTrailingWhitespace / 2, domLabelPt.Y - domLabel.Height / 2)
                    dc.DrawEllipse(Brushes.White, vPens.stats.Green20, domLabelPt, 15, 15)
                    dc.DrawText(domLabel, domLabelOrigin)
                End If

                If showIntLabel Then
                    Dim intLabel As New FormattedText(intText, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.SemiBoldTypeFace, 10.5, vBrushes.stats.blue_dark)
                    Dim pctIndex As Integer = intLabel.Text.Length - 1
                    If pctIndex > 0 Then
                        intLabel.SetFontSize(9, pctIndex, 1)
                    End If
                    Dim intLabelOrigin As New Point(intLabelPt.X - intLabel.WidthIncludingTrailingWhitespace / 2, intLabelPt.Y - intLabel.Height / 2)
                    dc.DrawEllipse(Brushes.White, vPens.stats.Blue20, intLabelPt, 15, 15)
                    dc.DrawText(intLabel, intLabelOrigin)
                End If
            End Using

            Return pieVisual
        End Function

        ''' <summary>
        ''' Draws the left-hand legend: two colour boxes around the ring's centre line, the title at
        ''' the top left, and the data source at the bottom left. The box font size is found by
        ''' fSize so that the international text fits the box with 5 px side and 2 px vertical
        ''' margins, trying 20 pt down to 6 pt in 0.5 steps.
        ''' </summary>
        Private Function DrawFlightsWeeklyWorldLegend(ctrPt As Point, sz As Size) As DrawingVisual
            Dim legendVisual As New DrawingVisual
            Dim changeRatio As Double = ActualWidth / _originalSize.Width
            Dim total As Double = Stats.Domestic + Stats.International
            Dim domDec As Double = Stats.Domestic / total
            Dim intDec As Double = Stats.International / total
            If (NumberValid(domDec) = False) Then domDec = 0
            If (NumberValid(intDec) = False) Then intDec = 0
            Dim domText As String = domDec.ToString("P", nfi) & " " & curLang.stats_domestic
            Dim intText As String = intDec.ToString("P", nfi) & " " & curLang.stats_international
            Dim fontSize As Double = fSize(intText, Vars.SemiBoldTypeFace, sz, 5, 2, 20, 6, 0.5)

            Dim domLabel As New FormattedText(domText, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.SemiBoldTypeFace, fontSize, Brushes.White)
            Dim intLabel As New FormattedText(intText, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.SemiBoldTypeFace, fontSize, Brushes.White)

            ' InStr is 1-based, so one is subtracted to get the character index passed to
            ' SetFontSize; the percent sign is drawn 3 pt smaller than the rest.
            Dim domPct As Integer = InStr(domLabel.Text, "%", CompareMethod.Text)
            If domPct > 0 Then
                domLabel.SetFontSize(fontSize - 3, domPct - 1, 1)
            End If
            Dim intPct As Integer = InStr(intLabel.Text, "%", CompareMethod.Text)
            If domPct > 0 Then
                intLabel.SetFontSize(fontSize - 3, intPct - 1, 1)
            End If

            ' The domestic box sits 5 px above the ring's centre line and the international box 5
            ' px below, so the pair is centred on the ring vertically.
            Dim domRect As New Rect(New Point(5, ctrPt.Y - 5 - sz.Height), sz)
            Dim intRect As New Rect(New Point(5, ctrPt.Y + 5), sz)
            Dim domTextPt As New Point(domRect.X + 5, domRect.Y + (sz.Height - domLabel.Height) / 2)
            Dim intTextPt As New Point(intRect.X + 5, intRect.Y + (sz.Height - intLabel.Height) / 2)

            Dim titleText As String = curLang.stats_weekly_percent
            Dim title As New FormattedText(titleText, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.SemiBoldTypeFace, 16, vBrushes.stats.text_dark)
            ' The title wraps once it is wider than 175 px scaled by changeRatio.
            title.MaxTextWidth = 175 * changeRatio
            Dim titlePt As New Point(5, 5)

            Dim sourceHeader As String = curLang.stats_data_source & " "
            Dim sourceName As String = String.Empty
            ' The source line depends on the bound data mode: country name, airport code plus
            ' name, or airline name; any other mode leaves it empty.
            Select Case dataMode
                Case DataType.country
                    sourceName = Country.Name
                Case DataType.airport
                    sourceName = Airport.icao & " - " & Airport.name
                Case DataType.airline
                    sourceName = Airline.oName
            End Select
            ' FormattedText rejects a null string, so a missing name becomes empty.
            If sourceName Is Nothing Then sourceName = String.Empty

            Dim headerText As New FormattedText(sourceHeader, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.NormalTypeFace, dChange, vBrushes.stats.text_dark)
            Dim nameText As New FormattedText(sourceName, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.SemiBoldTypeFace, dChange, vBrushes.stats.text_dark)
            Dim namePt As New Point(5, ActualHeight - 5 - nameText.Height)
            Dim headerPt As New Point(5, namePt.Y - 2 - headerText.Height)

            Dim domHighlight As New RectangleGeometry
            domHighlight.Rect = New Rect(domRect.Left + 0.5, domRect.Top + 0.5, domRect.Width - 1, domRect.Height - 1)
            Dim intHighlight As New RectangleGeometry
            intHighlight.Rect = New Rect(intRect.Left + 0.5, intRect.Top + 0.5, intRect.Width - 1, intRect.Height - 1)

            Dim highlightGroup As New GeometryGroup
            highlightGroup.Children.Add(domHighlight)
            highlightGroup.Children.Add(intHighlight)

            Using dc As DrawingContext = legendVisual.RenderOpen()
                dc.DrawRectangle(vBrushes.stats.green_light, vPens.stats.Green10, domRect)
                dc.DrawRectangle(vBrushes.stats.blue_light, vPens.stats.Blue10, intRect)
                dc.DrawGeometry(vBrushes.stats.highlight, Nothing, highlightGroup)
                dc.DrawText(domLabel, domTextPt)
                dc.DrawText(intLabel, intTextPt)
                dc.DrawText(title, titlePt)
                dc.DrawText(headerText, headerPt)
                dc.DrawText(nameText, namePt)
            End Using

            Return legendVisual
        End Function

        ''' <summary>
        ''' Draws the grey band behind the slices as a ring (two ellipses under EvenOdd) and gives
        ''' it a soft halo: zero shadow depth spreads the shadow evenly, blurred by 10 px at 10%
        ''' opacity.
        ''' </summary>
        Private Function DrawFlightsWeeklyWorldBackground(ctrPoint As Point, oRadius As Double, iRadius As Double) As DrawingVisual
            Dim bgVisual As New DrawingVisual
            Dim shadow As New DropShadowEffect With {
                .Color = Color.FromRgb(0, 0, 0),
                .ShadowDepth = 0,
                .BlurRadius = dChange,
                .Opacity = 0.1,
                .Direction = 0,
                .RenderingBias = RenderingBias.Performance
            }

            Dim outerEllipse As New EllipseGeometry
            outerEllipse.Center = ctrPoint
            outerEllipse.RadiusX = oRadius
            outerEllipse.RadiusY = oRadius

            Dim innerEllipse As New EllipseGeometry
            innerEllipse.Center = ctrPoint
            innerEllipse.RadiusX = iRadius
            innerEllipse.RadiusY = iRadius

            Dim ring As New GeometryGroup
            ring.Children.Add(outerEllipse)
            ring.Children.Add(innerEllipse)

            Using dc As DrawingContext = bgVisual.RenderOpen()
                dc.DrawGeometry(vBrushes.stats.base, Nothing, ring)
            End Using

            bgVisual.Effect = shadow
            Return bgVisual
        End Function

        ''' <summary>
        ''' The composite, and every layer, uses DrawingVisualDailyGraph, which lets the daily
        ''' indicator code recognise the graph among visualChildren by type. doAnimation selects the
        ''' moving Current rectangles or the settled Target rectangles.
        ''' </summary>
        Private Sub DrawFlightsDaily(doAnimation As Boolean)
            Dim graph As New DataContainers.drawing_objects.DrawingVisualDailyGraph
            setClip(5, dChange)
            If DrawSizeValid() And Not isUpdating Then
                graph.Children.Add(DrawFlightsDailyBars(doAnimation))
                graph.Children.Add(DrawFlightsDailyFramework())
                graph.Children.Add(DrawFlightsDailyLegend())
                graph.Children.Add(DrawFlightsDailyTitle())

                If Not graph Is Nothing Then
                    visualChildren.Clear()
                    visualChildren.Add(graph)
                End If
            End If
        End Sub

        Private Function DrawFlightsDailyBars(doAnimate As Boolean) As DataContainers.drawing_objects.DrawingVisualDailyGraph
            Dim graph As New DataContainers.drawing_objects.DrawingVisualDailyGraph

            Using dc As DrawingContext = graph.RenderOpen()
                For dayIndex As Integer = 0 To 6
                    ' IIf evaluates both branches, so both lists must already hold seven entries
                    ' even though only one is used.
                    Dim dRect As Rect = CType(IIf(doAnimate, dCurrentList(dayIndex), dTargetList(dayIndex)), Rect)
                    Dim iRect As Rect = CType(IIf(doAnimate, iCurrentList(dayIndex), iTargetList(dayIndex)), Rect)

                    Dim dHighlight As New RectangleGeometry
                    Dim iHighlight As New RectangleGeometry

                    ' Zero-height segments are skipped; a non-empty one gets a highlight inset 1
                    ' px on each side, or the full rectangle when it is 2 px or less tall. A
                    ' skipped segment keeps an empty RectangleGeometry, which draws nothing.
                    If dRect.Height > 0 Then
                        dc.DrawRoundedRectangle(vBrushes.stats.green_light, vPens.stats.Green10, dRect, 4, 4)
                        If dRect.Height - 2 > 0 Then
                            dHighlight = New RectangleGeometry(New Rect(dRect.Left + 1, dRect.Top + 1, dRect.Width - 2, dRect.Height - 2))
                        Else
                            dHighlight = New RectangleGeometry(dRect)
                        End If
                    End If

                    If iRect.Height > 0 Then
                        dc.DrawRoundedRectangle(vBrushes.stats.blue_light, vPens.stats.Blue10, iRect, 4, 4)
                        If iRect.Height - 2 > 0 Then
                            iHighlight = New RectangleGeometry(New Rect(iRect.Left + 1, iRect.Top + 1, iRect.Width - 2, iRect.Height - 2))
                        Else
                            iHighlight = New RectangleGeometry(iRect)
                        End If
                    End If

                    Dim highlightGroup As New GeometryGroup
                    highlightGroup.Children.Add(dHighlight)
                    highlightGroup.Children.Add(iHighlight)
                    dc.DrawGeometry(vBrushes.stats.highlight, Nothing, highlightGroup)
                Next
            End Using

            Return graph
        End Function

        ''' <summary>
        ''' The title is centred over the plot span from x 50 to ActualWidth - 20; the header and
        ''' name share one line at the bottom left.
        ''' </summary>
        Private Function DrawFlightsDailyTitle() As DataContainers.drawing_objects.DrawingVisualDailyGraph
            Dim graph As New DataContainers.drawing_objects.DrawingVisualDailyGraph
            Dim sourceHeader As String = curLang.stats_data_source & " "
            Dim sourceName As String = String.Empty
            Select Case dataMode
                Case DataType.country
                    sourceName = Country.Name
                Case DataType.airport
                    sourceName = Airport.icao & " - " & Airport.name
                Case DataType.airline
                    sourceName = Airline.oName
            End Select
            If sourceName Is Nothing Then sourceName = String.Empty

            Dim headerText As New FormattedText(sourceHeader, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.NormalTypeFace, dChange, vBrushes.stats.text_dark)
            Dim nameText As New FormattedText(sourceName, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.SemiBoldTypeFace, dChange, vBrushes.stats.text_dark)
            Dim headerPt As New Point(5, ActualHeight - 5 - nameText.Height)
            Dim namePt As New Point(5 + headerText.WidthIncludingTrailingWhitespace, ActualHeight - 5 - nameText.Height)
            Dim nameHeight As Double = nameText.Height
            ' The name is cut at 160 px short of the right edge, clear of the legend boxes that
            ' begin 155 px from it, and its height limit keeps it to a single line.
            nameText.MaxTextWidth = ActualWidth - 160 - namePt.X
            nameText.MaxTextHeight = nameHeight

            Using dc As DrawingContext = graph.RenderOpen()
                Dim titleText As String = curLang.stats_daily_totals
                Dim title As New FormattedText(titleText, CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, Vars.SemiBoldTypeFace, 16, vBrushes.stats.text_dark)
                Dim titleWidth As Double = title.WidthIncludingTrailingWhitespace
                Dim graphCenter As Double = 50 + (ActualWidth - 20 - 50) / 2
                dc.DrawText(title, New Point(graphCenter - titleWidth / 2, 0))
                dc.DrawText(headerText, headerPt)
                dc.DrawText(nameText, namePt)
            End Using

            Return graph
        End Function

        ''' <summary>
        ''' Draws the axes, value ticks and day labels. The y axis stands at x 50 and the x axis at
        ''' ActualHeight - 50. The five ticks are spaced (ActualHeight - 80) / 5 apart, so the top
        ''' one is at y 30, the same height DailyTops gives MaxGraph. The labels therefore match the
        ''' bars only when MinGraph + 5 * GraphInterval equals MaxGraph; with the defaults 0, 2 and
        ''' 10 they read 2, 4, 6, 8, 10.
        ''' </summary>
        Private Function DrawFlightsDailyFramework() As DataContainers.drawing_objects.DrawingVisualDailyGraph
            Dim graph As New DataContainers.drawing_objects.DrawingVisualDailyGraph
            Dim axisY As Double = ActualHeight - 50
            Dim labelY As Double = ActualHeight - 40
            Dim axisRight As Double = ActualWidth - dChange

            Using dc As DrawingContext = graph.RenderOpen()
                dc.DrawLine(vPens.stats.AxisLines, New Point(50, 20), New Point(50, labelY))
                dc.DrawLine(vPens.stats.AxisLines, New Point(40, axisY), New Point(axisRight, axisY))

                Dim intervalHeight As Double = (ActualHeight - 80) / 5
                Dim labelValue As Integer = MinGraph + GraphInterval
                For lineCount As Integer = 1 To 5
                    Dim lineY As Double = axisY - intervalHeight * lineCount
                    dc.DrawLine(vPens.stats.AxisTicks, New Point(42, lineY), New Point(50, lineY))
                    Dim labelText As String = labelValue.ToString("N0")
                    Dim label As New FormattedText(labelText, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.NormalTypeFace, dChange, vBrushes.stats.text_dark)
                    Dim labelHeight As Double = label.Height
                    Dim labelWidth As Double = label.WidthIncludingTrailingWhitespace
                    dc.DrawText(label, New Point(40 - labelWidth, lineY - labelHeight / 2))
                    labelValue += GraphInterval
                Next

                ' Repeats the bar layout from UpdateDailyValues and starts at the first bar's
                ' centre, so each day tick and label lands under its bar.
                Dim actualGraphWidth As Double = ActualWidth - 20
                Dim changeRatio As Double = ActualWidth / _originalSize.Width
                Dim intervalLineHeight As Double = dChange * changeRatio
                Dim barWidth As Double = (actualGraphWidth - 65 - intervalLineHeight * 7) / 7
                Dim drawXBase As Double = 65 + intervalLineHeight / 2
                Dim skipWidth As Double = barWidth + intervalLineHeight
                Dim drawX As Double = drawXBase + barWidth / 2

                For dayCount As Integer = 1 To 7
                    dc.DrawLine(vPens.stats.AxisTicks, New Point(drawX, axisY), New Point(drawX, labelY - 2))
                    Dim dayText As String = curLang.day_mon
                    Select Case dayCount
                        Case 1
                            dayText = curLang.day_mon
                        Case 2
                            dayText = curLang.day_tue
                        Case 3
                            dayText = curLang.day_wed
                        Case 4
                            dayText = curLang.day_thu
                        Case 5
                            dayText = curLang.day_fri
                        Case 6
                            dayText = curLang.day_sat
                        Case 7
                            dayText = curLang.day_sun
                    End Select
                    ' Day names are put in proper case whatever case the language settings supply.
                    dayText = StrConv(dayText, VbStrConv.ProperCase)
                    Dim dayLabel As New FormattedText(dayText, CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, Vars.NormalTypeFace, dChange, vBrushes.stats.text_dark)
                    Dim dayWidth As Double = dayLabel.WidthIncludingTrailingWhitespace
                    dc.DrawText(dayLabel, New Point(drawX - dayWidth / 2, labelY))
                    drawX += skipWidth
                Next
            End Using

            Return graph
        End Function

        ''' <summary>
        ''' Two 70 by 16 boxes in the bottom-right corner, 5 px apart; each label is centred on its
        ''' box, since width - 120 and width - 45 are the box centres.
        ''' </summary>
        Private Function DrawFlightsDailyLegend() As DataContainers.drawing_objects.DrawingVisualDailyGraph
            Dim graph As New DataContainers.drawing_objects.DrawingVisualDailyGraph
            Dim graphHeight As Double = ActualHeight
            Dim graphWidth As Double = ActualWidth
            Dim domRect As New Rect(graphWidth - 155, graphHeight - 21, 70, 16)
            Dim intRect As New Rect(graphWidth - 80, graphHeight - 21, 70, 16)

            Dim domLabel As New FormattedText(curLang.stats_domestic, CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, Vars.NormalTypeFace, dChange, Brushes.White)
            Dim intLabel As New FormattedText(curLang.stats_international, CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, Vars.NormalTypeFace, dChange, Brushes.White)
            Dim domPt As New Point(graphWidth - 120 - domLabel.WidthIncludingTrailingWhitespace / 2, graphHeight - 13 - domLabel.Height / 2)
            Dim intPt As New Point(graphWidth - 45 - intLabel.WidthIncludingTrailingWhitespace / 2, graphHeight - 13 - intLabel.Height / 2)

            Dim domHighlight As New RectangleGeometry
            domHighlight.Rect = New Rect(domRect.Left + 0.5, domRect.Top + 0.5, domRect.Width - 1, domRect.Height - 1)
            Dim intHighlight As New RectangleGeometry
            intHighlight.Rect = New Rect(intRect.Left + 0.5, intRect.Top + 0.5, intRect.Width - 1, intRect.Height - 1)

            Dim highlightGroup As New GeometryGroup
            highlightGroup.Children.Add(domHighlight)
            highlightGroup.Children.Add(intHighlight)

            Using dc As DrawingContext = graph.RenderOpen()
                dc.DrawRoundedRectangle(vBrushes.stats.green_light, vPens.stats.Green10, domRect, 2, 2)
                dc.DrawRoundedRectangle(vBrushes.stats.blue_light, vPens.stats.Blue10, intRect, 2, 2)
                dc.DrawGeometry(vBrushes.stats.highlight, Nothing, highlightGroup)
                dc.DrawText(domLabel, domPt)
                dc.DrawText(intLabel, intPt)
            End Using

            Return graph
        End Function

        ''' <summary>
        ''' Keeps the last daily graph found among the children, then appends a freshly drawn
        ''' indicator after it so the indicator is drawn on top. The flag is raised for OnMouseMove.
        ''' </summary>
        Private Sub AddFlightsDailyIndicator(mousePos As Point)
            Dim graph As New DrawingVisual
            For Each child As Visual In visualChildren
                Dim dailyGraph As DataContainers.drawing_objects.DrawingVisualDailyGraph = TryCast(child, DataContainers.drawing_objects.DrawingVisualDailyGraph)
                If Not dailyGraph Is Nothing Then
                    graph = dailyGraph
                End If
            Next

            If Not graph Is Nothing Then
                visualChildren.Clear()
                visualChildren.Add(graph)
                visualChildren.Add(DrawFlightsDailyIndicator(mousePos))
            End If
            DailyPopVisible = True
        End Sub

        ''' <summary>
        ''' Drops everything but the daily graph, which removes the indicator, and clears the popup
        ''' flag.
        ''' </summary>
        Private Sub RemoveFlightsDailyIndicator()
            Dim graph As New DataContainers.drawing_objects.DrawingVisualDailyGraph
            For Each child As Visual In visualChildren
                Dim dailyGraph As DataContainers.drawing_objects.DrawingVisualDailyGraph = TryCast(child, DataContainers.drawing_objects.DrawingVisualDailyGraph)
                If Not dailyGraph Is Nothing Then
                    graph = dailyGraph
                End If
            Next

            If Not graph Is Nothing Then
                visualChildren.Clear()
                visualChildren.Add(graph)
            End If
            DailyPopVisible = False
        End Sub

        ''' <summary>
        ''' Builds the hover box from PopStats, so SetDailyPopValues must have filled the popup data
        ''' first. The box is as wide as the widest header plus the widest value plus 15, and as
        ''' tall as the day line, three rows and 10 px. Any failure while building it is swallowed
        ''' and returns an empty indicator.
        ''' </summary>
        Private Function DrawFlightsDailyIndicator(mousePos As Point) As DataContainers.drawing_objects.DrawingVisualGraphIndicator
            Dim indicator As New DataContainers.drawing_objects.DrawingVisualGraphIndicator
            Try
                Dim dayText As New FormattedText(PopStats.DayName, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.SemiBoldTypeFace, 11, vBrushes.stats.text_dark)
                Dim headers As New List(Of FormattedText)
                Dim values As New List(Of FormattedText)

                headers.Add(New FormattedText(PopStats.DomesticHeader, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.NormalTypeFace, dChange, vBrushes.stats.text_dark))
                headers.Add(New FormattedText(PopStats.InternationalHeader, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.NormalTypeFace, dChange, vBrushes.stats.text_dark))
                headers.Add(New FormattedText(PopStats.TotalHeader, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.SemiBoldTypeFace, dChange, vBrushes.stats.text_dark))

                values.Add(New FormattedText(PopStats.DomesticDisplay, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.NormalTypeFace, dChange, vBrushes.stats.green_dark))
                values.Add(New FormattedText(PopStats.InternationalDisplay, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.NormalTypeFace, dChange, vBrushes.stats.blue_dark))
                values.Add(New FormattedText(PopStats.TotalDisplay, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, Vars.SemiBoldTypeFace, dChange, vBrushes.stats.text_dark))

                Dim maxHeight As Double = 0
                Dim maxHWidth As Double = 0
                Dim maxVWidth As Double = 0
                GetMaxValues(headers, values, maxHWidth, maxVWidth, maxHeight)

                Dim boxHeight As Double = dayText.Height + maxHeight * 3 + dChange
                Dim boxWidth As Double = maxHWidth + maxVWidth + 15
                Dim halfWidth As Double = boxWidth / 2
                Dim halfHeight As Double = boxHeight / 2

                Dim boxOrigin As Point
                ' The box opens to the right of and below the pointer, and flips left or up on
                ' whichever axis would cross the control's edge, so it stays inside the visible
                ' area.
                If mousePos.X + boxWidth < ActualWidth Then
                    If mousePos.Y + boxHeight < ActualHeight Then
                        boxOrigin = New Point(mousePos.X, mousePos.Y)
                    Else
                        boxOrigin = New Point(mousePos.X, mousePos.Y - boxHeight)
                    End If
                ElseIf mousePos.Y + boxHeight < ActualHeight Then
                    boxOrigin = New Point(mousePos.X - boxWidth, mousePos.Y)
                Else
                    boxOrigin = New Point(mousePos.X - boxWidth, mousePos.Y - boxHeight)
                End If

                Dim boxCenter As New Point(boxOrigin.X + halfWidth, boxOrigin.Y + halfHeight)
                ' columnX is the right edge of the header column: headers are right-aligned to it,
                ' and values start 5 px past it.
                Dim columnX As Double = boxCenter.X - halfWidth + (maxHWidth + 5)
                Dim boxRect As New Rect(boxOrigin.X, boxOrigin.Y, boxWidth, boxHeight)
                Dim dayPt As New Point(boxCenter.X - dayText.WidthIncludingTrailingWhitespace / 2, boxCenter.Y - halfHeight + 3)

                Dim headerPts As New List(Of Point)
                Dim valuePts As New List(Of Point)
                Dim rowY As Double = dayPt.Y + dayText.Height + 3
                For row As Integer = 0 To 2
                    headerPts.Add(New Point(columnX - headers(row).WidthIncludingTrailingWhitespace, rowY))
                    valuePts.Add(New Point(columnX + 5, rowY))
                    rowY += maxHeight
                Next

                Using dc As DrawingContext = indicator.RenderOpen()
                    dc.DrawRoundedRectangle(Brushes.White, New Pen(vBrushes.stats.text_dark, 1), boxRect, 5, 5)
                    dc.DrawText(dayText, dayPt)
                    For row As Integer = 0 To 2
                        dc.DrawText(headers(row), headerPts(row))
                        dc.DrawText(values(row), valuePts(row))
                    Next
                End Using

                addShadow(indicator)
            Catch ex As Exception
            End Try
            Return indicator
        End Function

        ''' <summary>
        ''' Accumulates through ByRef, so callers must pass zeros; it reads exactly three entries
        ''' from each list and returns the widest header, the widest value and the tallest line.
        ''' </summary>
        Private Sub GetMaxValues(hList As List(Of FormattedText), vList As List(Of FormattedText), ByRef maxHwidth As Double, ByRef maxVwidth As Double, ByRef maximumHeight As Double)
            For row As Integer = 0 To 2
                maxHwidth = Math.Max(maxHwidth, hList(row).WidthIncludingTrailingWhitespace)
                maxVwidth = Math.Max(maxVwidth, vList(row).WidthIncludingTrailingWhitespace)
                maximumHeight = Math.Max(maximumHeight, hList(row).Height)
                maximumHeight = Math.Max(maximumHeight, vList(row).Height)
            Next
        End Sub

        ''' <summary>
        ''' Builds the hourly chart from four layers. The shared contentOffsetTransform is applied
        ''' to the composite, so panning moves every layer together, while the indicator is added
        ''' later as a separate untransformed child. The x step is (xRight - 65) / 168; at Width
        ''' 3050 that is 2975 / 168 ≈ 17.7 px.
        ''' </summary>
        Private Sub DrawFlightsHourly()
            Dim graph As New DataContainers.drawing_objects.DrawingVisualGraph
            If DrawSizeValid() And Not isUpdating Then
                ' This clip starts at x 50, so points panned to the left vanish behind the y-axis
                ' area instead of drawing over it.
                setClip(50, 60)
                Dim intervalHeight As Double = (ActualHeight - 80) / 5
                Dim rangeHeight As Double = intervalHeight * 5
                Dim rangeValue As Double = MaxGraph - MinGraph
                Dim xRight As Double = ActualWidth - dChange
                Dim xMove As Double = (xRight - 65) / 168
                Dim yBase As Double = ActualHeight - 50

                ' One point per list value, placed left to right from x 65; see ChartPoints for
                ' the vertical mapping.
                Dim domesticPoints As List(Of Point) = ChartPoints(Stats.ListDomestic, rangeHeight, rangeValue, yBase, 65, xRight, xMove, False)
                Dim internationalPoints As List(Of Point) = ChartPoints(Stats.ListInternational, rangeHeight, rangeValue, yBase, 65, xRight, xMove, False)

                graph.Children.Add(DrawFlightsHourlyMarkers())
                graph.Children.Add(DrawFlightsHourlyLines(domesticPoints, internationalPoints))
                graph.Children.Add(DrawFlightsHourlyPoints(domesticPoints, internationalPoints))
                graph.Children.Add(DrawFlightsHourlyText())

                If Not graph Is Nothing Then
                    graph.Transform = contentOffsetTransform
                    visualChildren.Clear()
                    visualChildren.Add(graph)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Draws one tick per hourly step along the axis; every sixth step gets a longer tick drawn
        ''' with the axis pen.
        ''' </summary>
        Private Function DrawFlightsHourlyMarkers() As DataContainers.drawing_objects.DrawingVisualGraph
            Dim graph As New DataContainers.drawing_objects.DrawingVisualGraph
            Dim xRight As Double = ActualWidth - dChange
            Dim xMove As Double = (xRight - 65) / 168
            Dim yBase As Double = ActualHeight - 50

            Using dc As DrawingContext = graph.RenderOpen()
                Dim hourCount As Integer = -1
                For xPos As Double = 65 To xRight Step xMove
                    hourCount += 1
                    If hourCount Mod 6 = 0 Or hourCount = 0 Then
                        dc.DrawLine(vPens.stats.AxisLines, New Point(xPos, yBase), New Point(xPos, yBase + 8))
                    Else
                        dc.DrawLine(vPens.stats.AxisTicks, New Point(xPos, yBase), New Point(xPos, yBase + 5))
                    End If
                Next
            End Using

            Return graph
        End Function

        ''' <summary>
        ''' Time labels are drawn every six steps, and each text is drawn before the next one is
        ''' chosen. The sequence is therefore empty at x 65, then 6a, 12p, 6p, 12a and round again,
        ''' so every later day starts with 12a.
        ''' </summary>
        Private Function DrawFlightsHourlyText() As DataContainers.drawing_objects.DrawingVisualGraph
            Dim graph As New DataContainers.drawing_objects.DrawingVisualGraph
            Dim intervalHeight As Double = (ActualHeight - 80) / 5
            Dim xRight As Double = ActualWidth - dChange
            Dim xMove As Double = (xRight - 65) / 168
            Dim yBase As Double = ActualHeight - 50
            Dim dayTextY As Double = yBase - intervalHeight * 2.5

            Using dc As DrawingContext = graph.RenderOpen()
                Dim labelText As String = String.Empty

                For xPos As Double = 65 To xRight Step xMove * 6
                    Dim timeLabel As New FormattedText(labelText, CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, Vars.NormalTypeFace, dChange, New SolidColorBrush(Color.FromRgb(27, 29, 32)))
                    Dim labelWidth As Double = timeLabel.WidthIncludingTrailingWhitespace
                    Dim halfWidth As Double = labelWidth / 2
                    dc.DrawText(timeLabel, New Point(xPos - halfWidth, yBase + dChange))

                    Select Case labelText
                        Case "12a"
                            labelText = "6a"
                        Case "6a"
                            labelText = "12p"
                        Case "12p"
                            labelText = "6p"
                        Case "6p"
                            labelText = "12a"
                        Case Else
                            labelText = "6a"
                    End Select
                Next

                ' Day names are drawn large in a translucent colour, centred on each day's noon
                ' (12 steps in, then 24 steps apart) at 2.5 intervals above the axis, as a
                ' background watermark behind the lines.
                Dim dayX As Double = 65 + xMove * 12
                For dayIndex As Double = 1 To 7
                    Select Case dayIndex - 1
                        Case 0
                            labelText = curLang.day_mon_full.ToUpper()
                        Case 1
                            labelText = curLang.day_tue_full.ToUpper()
                        Case 2
                            labelText = curLang.day_wed_full.ToUpper()
                        Case 3
                            labelText = curLang.day_thu_full.ToUpper()
                        Case 4
                            labelText = curLang.day_fri_full.ToUpper()
                        Case 5
                            labelText = curLang.day_sat_full.ToUpper()
                        Case 6
                            labelText = curLang.day_sun_full.ToUpper()
                    End Select

                    Dim dayLabel As New FormattedText(labelText, CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, Vars.BoldTypeFace, 36, New SolidColorBrush(Color.FromArgb(32, 27, 29, 32)))
                    Dim labelHeight As Double = dayLabel.Height
                    Dim labelWidth As Double = dayLabel.WidthIncludingTrailingWhitespace
                    Dim halfLabelWidth As Double = labelWidth / 2
                    Dim halfLabelHeight As Double = labelHeight / 2
                    dc.DrawText(dayLabel, New Point(dayX - halfLabelWidth, dayTextY - halfLabelHeight))
                    dayX += xMove * 24
                Next
            End Using

            Return graph
        End Function

        ''' <summary>
        ''' Smooths each series into a cubic Bezier chain with tension 2 and no points dropped, then
        ''' strokes it without fill.
        ''' </summary>
        Private Function DrawFlightsHourlyLines(domesticPoints As List(Of Point), internationalPoints As List(Of Point)) As DataContainers.drawing_objects.DrawingVisualGraph
            Dim graph As New DataContainers.drawing_objects.DrawingVisualGraph
            Dim domesticBezier As PointCollection = GetBezierPoints(domesticPoints, 0, 2)
            Dim internationalBezier As PointCollection = GetBezierPoints(internationalPoints, 0, 2)
            Dim domesticLine As StreamGeometry = ChartLine(domesticBezier)
            Dim internationalLine As StreamGeometry = ChartLine(internationalBezier)

            Using dc As DrawingContext = graph.RenderOpen()
                dc.DrawGeometry(Nothing, vPens.stats.Green20, domesticLine)
                dc.DrawGeometry(Nothing, vPens.stats.Blue20, internationalLine)
            End Using

            Return graph
        End Function

        ''' <summary>
        ''' Dots of radius 2 at every data point; the white glow, with zero depth and an 8 px blur,
        ''' separates them from the lines beneath.
        ''' </summary>
        Private Function DrawFlightsHourlyPoints(dPoints As List(Of Point), iPoints As List(Of Point)) As DataContainers.drawing_objects.DrawingVisualGraph
            Dim graph As New DataContainers.drawing_objects.DrawingVisualGraph

            Using dc As DrawingContext = graph.RenderOpen()
                For pointIndex As Integer = 0 To dPoints.Count - 1
                    dc.DrawEllipse(vBrushes.stats.green_dark, vPens.stats.Green20, dPoints(pointIndex), 2, 2)
                Next
                For pointIndex As Integer = 0 To iPoints.Count - 1
                    dc.DrawEllipse(vBrushes.stats.blue_dark, vPens.stats.Blue20, iPoints(pointIndex), 2, 2)
                Next
            End Using

            Dim glow As New DropShadowEffect With {
                .Color = Color.FromRgb(255, 255, 255),
                .ShadowDepth = 0,
                .BlurRadius = 8,
                .Opacity = 1,
                .Direction = 0,
                .RenderingBias = RenderingBias.Performance
            }
            graph.Effect = glow
            Return graph
        End Function

        ''' <summary>
        ''' Recomputes the same points as DrawFlightsHourly so that the indicator lines up with the
        ''' drawn chart, then keeps the last hourly graph child and appends the indicator above it.
        ''' </summary>
        Private Sub AddFlightsHourlyIndicator(positionX As Double)
            Dim graph As New DataContainers.drawing_objects.DrawingVisualGraph
            For Each child As Visual In visualChildren
                Dim hourlyGraph As DataContainers.drawing_objects.DrawingVisualGraph = TryCast(child, DataContainers.drawing_objects.DrawingVisualGraph)
                If Not hourlyGraph Is Nothing Then
                    graph = hourlyGraph
                End If
            Next

            Dim intervalHeight As Double = (ActualHeight - 80) / 5
            Dim rangeHeight As Double = intervalHeight * 5
            Dim rangeValue As Double = MaxGraph - MinGraph
            Dim xRight As Double = ActualWidth - dChange
            Dim xMove As Double = (xRight - 65) / 168
            Dim yBase As Double = ActualHeight - 50

            Dim domesticPoints As List(Of Point) = ChartPoints(Stats.ListDomestic, rangeHeight, rangeValue, yBase, 65, xRight, xMove, False)
            Dim internationalPoints As List(Of Point) = ChartPoints(Stats.ListInternational, rangeHeight, rangeValue, yBase, 65, xRight, xMove, False)
            Dim indicator As DataContainers.drawing_objects.DrawingVisualGraphIndicator = DrawFlightsHourlyIndicator(positionX, domesticPoints, internationalPoints)

            If Not graph Is Nothing Then
                visualChildren.Clear()
                visualChildren.Add(graph)
                visualChildren.Add(indicator)
            End If
        End Sub

        ''' <summary>
        ''' Leaves only the hourly graph among the children, which removes any indicator.
        ''' </summary>
        Private Sub RemoveFlightsHourlyIndicator()
            Dim graph As New DataContainers.drawing_objects.DrawingVisualGraph
            For Each child As Visual In visualChildren
                Dim hourlyGraph As DataContainers.drawing_objects.DrawingVisualGraph = TryCast(child, DataContainers.drawing_objects.DrawingVisualGraph)
                If Not hourlyGraph Is Nothing Then
                    graph = hourlyGraph
                End If
            Next

            If Not graph Is Nothing Then
                visualChildren.Clear()
                visualChildren.Add(graph)
            End If
        End Sub

        ''' <summary>
        ''' positionX is the pointer position in control space; subtracting the pan offset moves it
        ''' into chart space. Example: offset -1000, pointer at 200 and step 17.7 give graphX 1200,
        ''' which is within half a step of point 64, and GetTimeText(64) gives Wednesday 1600. If no
        ''' point is that close, the texts stay empty and only an empty header is drawn.
        ''' </summary>
        Private Function DrawFlightsHourlyIndicator(positionX As Double, dPoints As List(Of Point), iPoints As List(Of Point)) As DataContainers.drawing_objects.DrawingVisualGraphIndicator
            Dim indicator As New DataContainers.drawing_objects.DrawingVisualGraphIndicator
            Dim xRight As Double = ActualWidth - dChange
            Dim xMove As Double = (xRight - 65) / 168
            Dim halfMove As Double = xMove / 2
            Dim graphX As Double = positionX - contentOffsetTransform.X
            Dim timeText As String = String.Empty
            Dim domesticText As String = String.Empty
            Dim internationalText As String = String.Empty

            Using dc As DrawingContext = indicator.RenderOpen()
                For pointIndex As Integer = 0 To dPoints.Count - 1
                    Dim pointX As Double = dPoints(pointIndex).X
                    If Math.Abs(pointX - graphX) < halfMove Then
                        timeText = GetTimeText(pointIndex)
                        domesticText = Stats.ListDomestic(pointIndex).ToString("N0") & " " & curLang.stats_domestic
                        internationalText = Stats.ListInternational(pointIndex).ToString("N0") & " " & curLang.stats_international

                        ' Indicator geometry is not under the pan transform, so the offset is
                        ' added back. Rounding and adding a fraction aligns the one-pixel lines to
                        ' device pixels so they render crisp.
                        Dim lineX As Double = CInt(pointX + contentOffsetTransform.X) + 0.5
                        Dim lineBottom As Double = CInt(ActualHeight - 51)
                        Dim domesticY As Double = CInt(dPoints(pointIndex).Y) + 0.75
                        Dim internationalY As Double = CInt(iPoints(pointIndex).Y) + 0.75

                        dc.DrawLine(vPens.stats.Indicator, New Point(lineX, 20), New Point(lineX, lineBottom))
                        ' Horizontal guides run from the y axis at x 50 to the crosshair at each
                        ' series' value.
                        dc.DrawLine(vPens.stats.Indicator, New Point(50, domesticY), New Point(lineX, domesticY))
                        dc.DrawLine(vPens.stats.Indicator, New Point(50, internationalY), New Point(lineX, internationalY))

                        Dim domesticPt As New Point(dPoints(pointIndex).X + contentOffsetTransform.X, dPoints(pointIndex).Y)
                        Dim internationalPt As New Point(iPoints(pointIndex).X + contentOffsetTransform.X, iPoints(pointIndex).Y)
                        dc.DrawEllipse(Brushes.White, vPens.stats.Green20, domesticPt, 4, 4)
                        dc.DrawEllipse(Brushes.White, vPens.stats.Blue20, internationalPt, 4, 4)
                        Exit For
                    End If
                Next

                Dim timeLabel As New FormattedText(timeText, CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, Vars.SemiBoldTypeFace, dChange, New SolidColorBrush(Color.FromRgb(27, 29, 32)))
                Dim timeWidth As Double = timeLabel.WidthIncludingTrailingWhitespace
                Dim domesticLabel As New FormattedText(domesticText, CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, Vars.SemiBoldTypeFace, dChange, New SolidColorBrush(Color.FromRgb(10, 128, 59)))
                Dim domesticWidth As Double = domesticLabel.WidthIncludingTrailingWhitespace
                Dim internationalLabel As New FormattedText(internationalText, CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, Vars.SemiBoldTypeFace, dChange, New SolidColorBrush(Color.FromRgb(15, 117, 188)))
                Dim internationalWidth As Double = internationalLabel.WidthIncludingTrailingWhitespace

                Dim totalWidth As Double = timeWidth + domesticWidth + internationalWidth + 30
                Dim centerX As Double = 0
                If Not pContainer Is Nothing Then
                    ' The readout is centred in the visible viewport, taken from the container
                    ' width when there is one, so it stays in view while the wide chart is panned;
                    ' its three parts are laid out left to right 15 px apart.
                    centerX = 50 + (pContainer.ActualWidth - 20 - 50) / 2
                Else
                    centerX = 50 + (ActualWidth - 20 - 50) / 2
                End If

                Dim timeX As Double = centerX - totalWidth / 2
                Dim domesticX As Double = timeX + timeWidth + 15
                Dim internationalX As Double = domesticX + domesticWidth + 15

                dc.DrawText(timeLabel, New Point(timeX, 20))
                dc.DrawText(domesticLabel, New Point(domesticX, 20))
                dc.DrawText(internationalLabel, New Point(internationalX, 20))
            End Using

            Return indicator
        End Function
#End Region

#End Region

#Region "helpers"
        ''' <summary>
        ''' Clips drawing to a strip starting at left and as tall as the control. Inside a
        ''' GraphContainer the strip width is the container width less 10; otherwise it is
        ''' ActualWidth less wid. The clip is left unchanged when the width would not be positive.
        ''' </summary>
        Private Sub setClip(left As Double, wid As Double)
            Dim clipWidth As Double = ActualWidth - wid
            If Not pContainer Is Nothing Then
                clipWidth = pContainer.ActualWidth - dChange
            End If
            If clipWidth > 0 Then
                Clip = New RectangleGeometry(New Rect(left, 0, clipWidth, ActualHeight))
            End If
        End Sub

        ''' <summary>
        ''' Both the live size and the reference size must be non-zero, because drawing divides by
        ''' the reference width and lays out from the live one.
        ''' </summary>
        Private Function DrawSizeValid() As Boolean
            If ActualHeight > 0 AndAlso ActualWidth > 0 AndAlso _originalSize.Height > 0 AndAlso _originalSize.Width > 0 Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' 0 degrees points right and, because screen y grows downward, +90 points down, so angles
        ''' advance clockwise on screen. Example: angle 0, radius 10 and centre (100, 100) give
        ''' (110, 100); -90 gives (100, 90).
        ''' </summary>
        Private Function anglePoint(angle As Double, hyp As Double, ctrPt As Point) As Point
            Dim radians As Double = AviationMath.AviationMath.DegreesToRadians(angle)
            Dim pt As New Point(ctrPt.X + Math.Cos(radians) * hyp, ctrPt.Y + Math.Sin(radians) * hyp)
            Return pt
        End Function

        ''' <summary>
        ''' Returns the first, and so largest, size from maxTry down to minTry in stepDown steps at
        ''' which the text fits inside sz less the margins on both sides; if nothing fits it returns
        ''' 6.
        ''' </summary>
        Private Function fSize(txt As String, tFace As Typeface, sz As Size, xMargin As Integer, yMargin As Integer, maxTry As Double, minTry As Double, stepDown As Double) As Double
            For trySize As Double = maxTry To minTry Step -stepDown
                Dim ft As New FormattedText(txt, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, tFace, trySize, Brushes.Black)
                Dim textWidth As Double = ft.WidthIncludingTrailingWhitespace
                Dim textHeight As Double = ft.Height
                If textWidth <= sz.Width - xMargin * 2 AndAlso textHeight <= sz.Height - yMargin * 2 Then
                    Return trySize
                End If
            Next
            Return 6
        End Function

        ''' <summary>
        ''' Output layout: the first point, then for each further point two control points followed
        ''' by the point itself, giving 1 + 3(n - 1) entries that ChartLine reads three at a time.
        ''' ptsRemove drops that many points from the end. An empty input gives an empty collection
        ''' and a single point gives just that point, so GetDerivative is only reached with two or
        ''' more points.
        ''' </summary>
        Private Function GetBezierPoints(pts As List(Of Point), ptsRemove As Integer, tension As Double) As PointCollection
            Dim result As PointCollection
            Dim usePts As New List(Of Point)
            For i As Integer = 0 To pts.Count - 1 - ptsRemove
                usePts.Add(pts(i))
            Next

            result = New PointCollection
            For i As Integer = 0 To usePts.Count - 1
                If i = 0 Then
                    result.Add(usePts(0))
                Else
                    result.Add(GetB1(usePts, i - 1, tension))
                    result.Add(GetB2(usePts, i - 1, tension))
                    result.Add(usePts(i))
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' First control point of the segment from point i: the point plus a third of its tangent,
        ''' which converts a Hermite tangent into a cubic Bezier handle.
        ''' </summary>
        Private Function GetB1(pts As List(Of Point), i As Integer, tension As Double) As Point
            Dim derivative As Point = GetDerivative(pts, i, tension)
            Return New Point(pts(i).X + derivative.X / 3, pts(i).Y + derivative.Y / 3)
        End Function

        ''' <summary>
        ''' Second control point: point i + 1 minus a third of its tangent, so the curve leaves and
        ''' enters each point along the same tangent and joins smoothly.
        ''' </summary>
        Private Function GetB2(pts As List(Of Point), i As Integer, tension As Double) As Point
            Dim derivative As Point = GetDerivative(pts, i + 1, tension)
            Return New Point(pts(i + 1).X - derivative.X / 3, pts(i + 1).Y - derivative.Y / 3)
        End Function

        ''' <summary>
        ''' The tangent is the difference of the neighbouring points divided by tension; with
        ''' tension 2 the interior case is the Catmull-Rom tangent. Example: for (0,0), (10,10),
        ''' (20,0) the tangent at the middle is (10, 0), so the preceding control point is (6.67,
        ''' 10). The end points use a one-sided difference.
        ''' </summary>
        Private Function GetDerivative(pts As List(Of Point), i As Integer, tension As Double) As Point
            If pts.Count < 2 Then
                Throw New ArgumentOutOfRangeException("pts", "MapBezier must contain at least two points.")
            End If

            If i = 0 Then
                Return New Point((pts(1).X - pts(0).X) / tension, (pts(1).Y - pts(0).Y) / tension)
            End If

            If i = pts.Count - 1 Then
                Return New Point((pts(i).X - pts(i - 1).X) / tension, (pts(i).Y - pts(i - 1).Y) / tension)
            End If

            Return New Point((pts(i + 1).X - pts(i - 1).X) / tension, (pts(i + 1).Y - pts(i - 1).Y) / tension)
        End Function

        ''' <summary>
        ''' A soft, evenly spread dark shadow (zero depth, 4 px blur, 40% opacity) that lifts the
        ''' popup box off the chart.
        ''' </summary>
        Private Sub addShadow(dv As DrawingVisual)
            Dim shadow As New DropShadowEffect With {
                .Color = Color.FromRgb(0, 0, 0),
                .ShadowDepth = 0,
                .BlurRadius = 4,
                .Opacity = 0.4,
                .Direction = 0,
                .RenderingBias = RenderingBias.Performance
            }
            dv.Effect = shadow
        End Sub

        ''' <summary>
        ''' Makes the control seven viewport-widths of plot wide plus a 75 px margin; a 500 px
        ''' container gives 7 * 425 + 75 = 3050, the same figure LimitTransformOffset clamps
        ''' against. Resetting the offset shows the start of the week.
        ''' </summary>
        Private Sub ResizeToHourly()
            If Not pContainer Is Nothing Then
                Dim graphWidth As Double = pContainer.ActualWidth - 75
                Dim fullWidth As Double = graphWidth * 7 + 75
                Width = fullWidth
                contentOffsetTransform.X = 0
                contentOffsetTransform.Y = 0
            End If
        End Sub

        ''' <summary>
        ''' Matches the container width and clears any pan left over from hourly mode.
        ''' </summary>
        Private Sub ResizeToStandard()
            If Not pContainer Is Nothing Then
                Dim fullWidth As Double = pContainer.ActualWidth
                Width = fullWidth
                contentOffsetTransform.X = 0
                contentOffsetTransform.Y = 0
            End If
        End Sub

        ''' <summary>
        ''' Splits an hourly index into a day and an hour of the day. Example: 30 gives day 1 and
        ''' hour 6, so the result is the Tuesday name followed by 0600. Indices of 168 and above
        ''' produce no day name, only the hour.
        ''' </summary>
        Private Function GetTimeText(hr As Integer) As String
            Dim dayIndex, hourOfDay As Integer
            Dim timeText As String = String.Empty
            dayIndex = CInt(Math.Floor(hr / 24))
            hourOfDay = hr Mod 24
            Select Case dayIndex
                Case 0
                    timeText = curLang.day_mon_full & " "
                Case 1
                    timeText = curLang.day_tue_full & " "
                Case 2
                    timeText = curLang.day_wed_full & " "
                Case 3
                    timeText = curLang.day_thu_full & " "
                Case 4
                    timeText = curLang.day_fri_full & " "
                Case 5
                    timeText = curLang.day_sat_full & " "
                Case 6
                    timeText = curLang.day_sun_full & " "
            End Select
            timeText = StrConv(timeText, VbStrConv.ProperCase)
            timeText &= (hourOfDay * 100).ToString("0000")
            Return timeText
        End Function

        ''' <summary>
        ''' Maps each value linearly between MinGraph at yBase and MaxGraph at rangeHeight above it.
        ''' Example: height 330, Min 0, Max 10 give rangeHeight 250 and yBase 280, so a value of 4
        ''' lands at 280 - 100 = 180. With forArea set, the two baseline corners are appended to
        ''' close a fillable shape.
        ''' </summary>
        Private Function ChartPoints(geoCollection As List(Of Integer), rangeHeight As Double, rangeValue As Double, yBase As Double, xLeft As Double, xRight As Double, xMove As Double, forArea As Boolean) As List(Of Point)
            Dim xPos As Double = xLeft
            Dim points As New List(Of Point)
            For Each geoValue As Integer In geoCollection
                Dim valueHeight As Double = (geoValue - MinGraph) * rangeHeight / rangeValue
                Dim yPos As Double = yBase - valueHeight
                points.Add(New Point(xPos, yPos))
                xPos += xMove
            Next

            If forArea Then
                points.Add(New Point(xRight, yBase))
                points.Add(New Point(xLeft, yBase))
            End If
            Return points
        End Function

        ''' <summary>
        ''' Expects the layout from GetBezierPoints: a start point and then groups of three. It
        ''' draws an open figure, and freezing the finished geometry makes it read-only.
        ''' </summary>
        Private Function ChartLine(ByRef pointList As PointCollection) As StreamGeometry
            Dim geometry As New StreamGeometry
            If pointList.Count > 0 Then
                Using ctx As StreamGeometryContext = geometry.Open()
                    ctx.BeginFigure(pointList(0), True, False)
                    For i As Integer = 1 To pointList.Count - 1 Step 3
                        ctx.BezierTo(pointList(i), pointList(i + 1), pointList(i + 2), True, True)
                    Next
                End Using
                geometry.Freeze()
            End If
            Return geometry
        End Function

        ''' <summary>
        ''' International bars sit on the axis and domestic bars stack on top, so the domestic top
        ''' is measured from the sum of both values. Example: yBase 280 and a scale of 25 px per
        ''' unit, with domestic 3 and international 4, give an international top of 180 and a
        ''' domestic top of 280 - 175 = 105. A zero size returns an empty list.
        ''' </summary>
        Private Function DailyTops(doDomestic As Boolean, listDomestic As List(Of Integer), listInternational As List(Of Integer)) As List(Of Double)
            Dim tops As New List(Of Double)
            If ActualHeight > 0 AndAlso ActualWidth > 0 Then
                Dim intervalHeight As Double = (ActualHeight - 80) / 5
                Dim rangeHeight As Double = intervalHeight * 5
                Dim rangeValue As Double = MaxGraph - MinGraph
                Dim yBase As Double = ActualHeight - 50
                Dim valueScale As Double = rangeHeight / rangeValue

                For dayIndex As Integer = 0 To 6
                    Dim domesticValue As Double = listDomestic(dayIndex)
                    Dim internationalValue As Double = listInternational(dayIndex)
                    Dim internationalTop As Double = yBase - (internationalValue - MinGraph) * valueScale
                    Dim domesticTop As Double = yBase - (domesticValue + internationalValue - MinGraph) * valueScale
                    tops.Add(CDbl(IIf(doDomestic, domesticTop, internationalTop)))
                Next
            End If
            Return tops
        End Function

        ''' <summary>
        ''' Both branches load the same targets. On the first call only, the current tops are seeded
        ''' at the axis line, with domestic 4 px above it, so the first animation grows the bars up
        ''' from the axis; later calls keep the current tops so bars move from where they were.
        ''' </summary>
        Private Sub CalculateDailyTargets(sz As Size)
            If sz.Height > 0 AndAlso sz.Width > 0 Then
                Dim graphBase As Double = sz.Height - 50
                If mapMode = MapType.stats Then
                    dTargetTop = DailyTops(True, Stats.ListDomestic, Stats.ListInternational)
                    iTargetTop = DailyTops(False, Stats.ListDomestic, Stats.ListInternational)
                Else
                    dTargetTop = DailyTops(True, Stats.ListDomestic, Stats.ListInternational)
                    iTargetTop = DailyTops(False, Stats.ListDomestic, Stats.ListInternational)
                End If

                If dCurrentTop.Count < 1 Then
                    For dayIndex As Integer = 0 To 6
                        dCurrentTop.Add(graphBase - 4)
                        iCurrentTop.Add(graphBase)
                        dCurrentList.Add(New Rect())
                        iCurrentList.Add(New Rect())
                        dTargetList.Add(New Rect())
                        iTargetList.Add(New Rect())
                    Next
                End If
            End If
        End Sub
#End Region

#Region "GraphControl data"
        ''' <summary>
        ''' Ties each dependency property to a path on the view model. The popup data, brushes and
        ''' pens are bound two-way, so this control's writes flow back to the view model.
        ''' </summary>
        Private Sub SetupBindings()
            SetSingleBinding(vm, "stats.graphMode", GraphControl.graphModeProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.dataMode", GraphControl.dataModeProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.mapMode", GraphControl.mapModeProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.graphMax", GraphControl.MaxGraphProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.graphMin", GraphControl.MinGraphProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.graphInterval", GraphControl.GraphIntervalProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.stats", GraphControl.StatsProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.selectedCountry", GraphControl.CountryProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.selectedAirport", GraphControl.AirportProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.selectedAirline", GraphControl.AirlineProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.DailyPop", GraphControl.PopStatsProperty, BindingMode.TwoWay)
            ' Bound to the view model's update counter; every change of its value runs
            ' updateTriggerProperty_Changed, which redraws for the current mode.
            SetSingleBinding(vm, "stats.statsUpdated", GraphControl.updateTriggerProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "stats.isUpdating", GraphControl.isUpdatingProperty, BindingMode.OneWay)
            SetSingleBinding(vm, "var.utlBrushes", GraphControl.vBrushesProperty, BindingMode.TwoWay)
            SetSingleBinding(vm, "var.utlPens", GraphControl.vPensProperty, BindingMode.TwoWay)
            SetSingleBinding(vm, "var", GraphControl.VarsProperty, BindingMode.Default)
            SetSingleBinding(vm, "ui.curLang", GraphControl.curLangProperty, BindingMode.OneWay)
        End Sub

        ''' <summary>
        ''' Binds one property of this control to a path under the view model; PropertyChanged as
        ''' the update trigger makes two-way bindings write back on every change.
        ''' </summary>
        Private Sub SetSingleBinding(ViewModel As utlive_ViewModel, bindingPath As String, dp As DependencyProperty, mode As BindingMode)
            Dim myBinding As New Binding
            myBinding.Source = ViewModel
            myBinding.Path = New PropertyPath(bindingPath)
            myBinding.Mode = mode
            myBinding.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
            BindingOperations.SetBinding(Me, dp, myBinding)
        End Sub

        Public Property curLang() As language_settings
            Get
                Return Me.GetValue(curLangProperty)
            End Get
            Set(ByVal settings As language_settings)
                SetValue(curLangProperty, settings)
            End Set
        End Property
        ''' <summary>
        ''' AffectsRender re-runs OnRender, which only repaints the background; text in the child
        ''' visuals picks up a new language on the next drawing pass.
        ''' </summary>
        Public Shared ReadOnly curLangProperty As DependencyProperty = DependencyProperty.Register("curLang", GetType(language_settings), GetType(GraphControl), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsRender))

        Public Property vBrushes() As DataContainers.drawing_objects.DrawingBrushes
            Get
                Return Me.GetValue(vBrushesProperty)
            End Get
            Set(ByVal dbrushes As DataContainers.drawing_objects.DrawingBrushes)
                SetValue(vBrushesProperty, dbrushes)
            End Set
        End Property
        Public Shared ReadOnly vBrushesProperty As DependencyProperty = DependencyProperty.Register("vBrushes", GetType(DataContainers.drawing_objects.DrawingBrushes), GetType(GraphControl))

        Public Property vPens() As DataContainers.drawing_objects.DrawingPens
            Get
                Return Me.GetValue(vPensProperty)
            End Get
            Set(ByVal dpens As DataContainers.drawing_objects.DrawingPens)
                SetValue(vPensProperty, dpens)
            End Set
        End Property
        Public Shared ReadOnly vPensProperty As DependencyProperty = DependencyProperty.Register("vPens", GetType(DataContainers.drawing_objects.DrawingPens), GetType(GraphControl))

        Public Property Background() As Brush
            Get
                Return CType(GetValue(BackgroundProperty), Brush)
            End Get
            Set(ByVal value As Brush)
                SetValue(BackgroundProperty, value)
            End Set
        End Property
        ''' <summary>
        ''' Reuses Panel's Background property, with a Transparent default, so the control is
        ''' hit-testable even when no brush is set.
        ''' </summary>
        Public Shared ReadOnly BackgroundProperty As DependencyProperty = Panel.BackgroundProperty.AddOwner(GetType(GraphControl), New PropertyMetadata(Brushes.Transparent))

        Public Property dataMode() As DataContainers.dataType
            Get
                Return Me.GetValue(dataModeProperty)
            End Get
            Set(value As DataContainers.dataType)
                SetValue(dataModeProperty, value)
            End Set
        End Property
        Public Shared ReadOnly dataModeProperty As DependencyProperty = DependencyProperty.Register("dataMode", GetType(DataContainers.dataType), GetType(GraphControl), New FrameworkPropertyMetadata(DataContainers.dataType.country))

        Public Property mapMode() As DataContainers.mapType
            Get
                Return Me.GetValue(mapModeProperty)
            End Get
            Set(value As DataContainers.mapType)
                SetValue(mapModeProperty, value)
            End Set
        End Property
        Public Shared ReadOnly mapModeProperty As DependencyProperty = DependencyProperty.Register("mapMode", GetType(DataContainers.mapType), GetType(GraphControl), New FrameworkPropertyMetadata(mapType.stats))

        Public Property graphMode() As DataContainers.graphType
            Get
                Return Me.GetValue(graphModeProperty)
            End Get
            Set(ByVal gtype As DataContainers.graphType)
                SetValue(graphModeProperty, gtype)
            End Set
        End Property
        Public Shared ReadOnly graphModeProperty As DependencyProperty = DependencyProperty.Register("graphMode", GetType(DataContainers.graphType), GetType(GraphControl), New FrameworkPropertyMetadata(DataContainers.graphType.weekly))
#End Region

#Region "object data"
        Public Property Stats() As DataContainers.visualization.statistics.complete_statistics
            Get
                Return Me.GetValue(StatsProperty)
            End Get
            Set(ByVal sData As DataContainers.visualization.statistics.complete_statistics)
                SetValue(StatsProperty, sData)
            End Set
        End Property
        Public Shared ReadOnly StatsProperty As DependencyProperty = DependencyProperty.Register("Stats", GetType(DataContainers.visualization.statistics.complete_statistics), GetType(GraphControl))


        Public Property Country() As DataContainers.visualization.statistics.SelectedCountryData
            Get
                Return Me.GetValue(CountryProperty)
            End Get
            Set(ByVal cData As DataContainers.visualization.statistics.SelectedCountryData)
                SetValue(CountryProperty, cData)
            End Set
        End Property
        Public Shared ReadOnly CountryProperty As DependencyProperty = DependencyProperty.Register("Country", GetType(DataContainers.visualization.statistics.SelectedCountryData), GetType(GraphControl))

        Public Property Airport() As DataContainers.visualization.statistics.StatisticsAirport
            Get
                Return Me.GetValue(AirportProperty)
            End Get
            Set(ByVal aData As DataContainers.visualization.statistics.StatisticsAirport)
                SetValue(AirportProperty, aData)
            End Set
        End Property
        Public Shared ReadOnly AirportProperty As DependencyProperty = DependencyProperty.Register("Airport", GetType(DataContainers.visualization.statistics.StatisticsAirport), GetType(GraphControl))

        Public Property Airline() As DataContainers.fltinfo.stats_airline
            Get
                Return Me.GetValue(AirlineProperty)
            End Get
            Set(ByVal alData As DataContainers.fltinfo.stats_airline)
                SetValue(AirlineProperty, alData)
            End Set
        End Property

        Public Shared ReadOnly AirlineProperty As DependencyProperty = DependencyProperty.Register("Airline", GetType(DataContainers.fltinfo.stats_airline), GetType(GraphControl))

        Public Property Vars() As DataContainers.UI.variables
            Get
                Return Me.GetValue(VarsProperty)
            End Get
            Set(ByVal alData As DataContainers.UI.variables)
                SetValue(VarsProperty, alData)
            End Set
        End Property
        Public Shared ReadOnly VarsProperty As DependencyProperty = DependencyProperty.Register("Vars", GetType(DataContainers.UI.variables), GetType(GraphControl))

        Public Property updateTrigger() As Integer
            Get
                Return Me.GetValue(updateTriggerProperty)
            End Get
            Set(tVal As Integer)
                SetValue(updateTriggerProperty, tVal)
            End Set
        End Property
        Public Shared ReadOnly updateTriggerProperty As DependencyProperty = DependencyProperty.Register("updateTrigger", GetType(Integer), GetType(GraphControl),
                             New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf updateTriggerProperty_Changed)))

        ''' <summary>
        ''' Runs when the bound update counter changes value. Weekly mode starts the animation from
        ''' the previous target angle, so an interrupted animation restarts from the last target
        ''' rather than from its interrupted position. Daily mode recomputes targets and animates
        ''' from the current tops. Hourly mode resizes and draws at once.
        ''' </summary>
        Private Shared Sub updateTriggerProperty_Changed(ByVal obj As DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
            Dim gc As GraphControl = TryCast(obj, GraphControl)
            If Not gc Is Nothing Then
                Select Case gc.graphMode
                    Case GraphType.weekly
                        gc.ResizeToStandard()
                        ' Copying the old target here gives the next animation its starting angle;
                        ' UpdateWeeklyValues then recomputes the new target itself.
                        gc.dCurrent = gc._DomesticAngle

                        Dim total As Double = gc.Stats.Domestic + gc.Stats.International
                        Dim domDec As Double = gc.Stats.Domestic / total
                        Dim ang = (domDec * 360) - 90
                        If (NumberValid(ang) = False) Then ang = -90    'something odd happened, just reset
                        gc.resetWeeklyAnimationTimer(50)
                    Case GraphType.daily
                        gc.ResizeToStandard()
                        gc.CalculateDailyTargets(New Size(gc.ActualWidth, gc.ActualHeight))
                        gc.resetDailyAnimationTimer(50)
                    Case GraphType.hourly
                        gc.ResizeToHourly()
                        gc.DrawGraph(New Size(gc.ActualWidth, gc.ActualHeight))
                End Select
            End If
        End Sub

        Public Property isUpdating() As Boolean
            Get
                Return Me.GetValue(isUpdatingProperty)
            End Get
            Set(tVal As Boolean)
                SetValue(isUpdatingProperty, tVal)
            End Set
        End Property
        ''' <summary>
        ''' While true, every drawing routine returns early, leaving the last drawn visuals on
        ''' screen.
        ''' </summary>
        Public Shared ReadOnly isUpdatingProperty As DependencyProperty = DependencyProperty.Register("isUpdating", GetType(Boolean), GetType(GraphControl))

        Public Property MinGraph() As Integer
            Get
                Return Me.GetValue(MinGraphProperty)
            End Get
            Set(ByVal graphMin As Integer)
                SetValue(MinGraphProperty, graphMin)
            End Set
        End Property
        ''' <summary>
        ''' MinGraph, MaxGraph and GraphInterval default to 0, 10 and 2, which gives the five axis
        ''' labels 2 to 10 up to the top gridline.
        ''' </summary>
        Public Shared ReadOnly MinGraphProperty As DependencyProperty = DependencyProperty.Register("MinGraph", GetType(Integer), GetType(GraphControl), New PropertyMetadata(0))

        Public Property MaxGraph() As Integer
            Get
                Return Me.GetValue(MaxGraphProperty)
            End Get
            Set(ByVal graphMax As Integer)
                SetValue(MaxGraphProperty, graphMax)
            End Set
        End Property
        Public Shared ReadOnly MaxGraphProperty As DependencyProperty = DependencyProperty.Register("MaxGraph", GetType(Integer), GetType(GraphControl), New PropertyMetadata(10))

        Public Property GraphInterval() As Integer
            Get
                Return Me.GetValue(GraphIntervalProperty)
            End Get
            Set(ByVal graphMax As Integer)
                SetValue(GraphIntervalProperty, graphMax)
            End Set
        End Property
        Public Shared ReadOnly GraphIntervalProperty As DependencyProperty = DependencyProperty.Register("GraphInterval", GetType(Integer), GetType(GraphControl), New PropertyMetadata(2))

        Public Property PopStats() As DataContainers.visualization.statistics.DailyPopup
            Get
                Return Me.GetValue(PopStatsProperty)
            End Get
            Set(ByVal pData As DataContainers.visualization.statistics.DailyPopup)
                SetValue(PopStatsProperty, pData)
            End Set
        End Property
        Public Shared ReadOnly PopStatsProperty As DependencyProperty = DependencyProperty.Register("PopStats", GetType(DataContainers.visualization.statistics.DailyPopup), GetType(GraphControl))

#End Region

#Region "Global Bindings"

        ''' <summary>
        ''' Returns False for NaN and for either infinity; the Object parameter is converted to
        ''' Double by late binding.
        ''' </summary>
        Private Shared Function NumberValid(val As Object) As Boolean
            If Double.IsNaN(val) = False AndAlso Double.IsInfinity(val) = False Then
                Return True
            End If
            Return False
        End Function

#End Region

    End Class
End Namespace
