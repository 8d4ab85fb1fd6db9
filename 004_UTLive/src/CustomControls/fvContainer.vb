' A WPF canvas that stacks a map layer and an aircraft layer at full size and turns mouse input
' into tooltips, re-centering and zoom changes. On each mouse move it hit-tests every visual under
' the pointer and shows a tooltip for the first aircraft, airport or waypoint drawing it finds. A
' one-shot timer then hides the tooltip through the UI dispatcher. Right clicks and wheel turns
' convert pixel positions to latitude and longitude through limitNewCoordinate. That conversion
' reads the bound fv view model's zoom, scale table and center, and the width and height of the
' map child.
Imports System.Text
Imports System.Timers
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports AviationMath
Imports DataContainers.drawing_objects
Imports DataContainers.fltinfo

Namespace CustomControls
	Public Class fvContainer
		Inherits Canvas

		''' <summary>
		''' System.Timers.Timer raises Elapsed on a thread-pool thread, so TimerElapsed has to
		''' marshal the tooltip change onto the UI dispatcher.
		''' </summary>
		Private m_ToolTipClosingTimer As Timer
		Private m_toolTip As ToolTip = New ToolTip

		Public Sub New()
			MyBase.New()

			' Clipping keeps full-size layers from painting outside the canvas.
			Me.SetValue(ClipToBoundsProperty, True)

			' vm must be assigned before SetupBindings, which uses it as the binding source for
			' fv.
			vm = Me.FindResource("utlvm")
			SetupBindings()

			m_toolTip.Background = Me.FindResource("theme.SolidBrush.blue.light.transparent")
			m_toolTip.BorderBrush = Me.FindResource("theme.SolidBrush.control.edge")
			m_toolTip.BorderThickness = New Thickness(2)
			m_toolTip.Foreground = Me.FindResource("theme.SolidBrush.white.normal")

			Me.ToolTip = m_toolTip

			' One-shot 2500 ms timer that stays idle until openToolTip starts it.
			m_ToolTipClosingTimer = New Timer(2500)
			m_ToolTipClosingTimer.Enabled = False
			m_ToolTipClosingTimer.AutoReset = False
			AddHandler m_ToolTipClosingTimer.Elapsed, AddressOf TimerElapsed
		End Sub
		Private Sub closeToolTip()
			m_toolTip.IsOpen = False
		End Sub
		Private Sub openToolTip(ByVal theContent As String)
			' When the text differs, the tooltip is closed before the content is replaced.
			' Reopening it with Mouse placement then positions it at the current pointer.
			If Not (theContent = m_toolTip.Content) Then
				m_toolTip.IsOpen = False
			End If

			m_toolTip.Content = theContent
			m_toolTip.Placement = PlacementMode.Mouse
			m_toolTip.IsOpen = True

			m_ToolTipClosingTimer.Start()
		End Sub
		''' <summary>
		''' Enables the closing timer with the same 2500 ms one-shot settings as the constructor.
		''' </summary>
		Public Sub TimerStart()
			m_ToolTipClosingTimer.Interval = 2500
			m_ToolTipClosingTimer.AutoReset = False
			m_ToolTipClosingTimer.Enabled = True
		End Sub
		Private Sub TimerElapsed(sender As Object, args As EventArgs)
			Try
				m_ToolTipClosingTimer.Stop()
				System.Windows.Application.Current.Dispatcher.BeginInvoke(
				   Sub()
					   m_toolTip.IsOpen = False
				   End Sub)
			Catch ex As Exception

			End Try
		End Sub

		''' <summary>
		''' Filled by MyHitTestResult during a mouse move and cleared before each hit test.
		''' </summary>
		Private ReadOnly hitResultsList As New List(Of Object)
#Region "CanvasLayeredObject"
		Private _mapObject As fvMap
		Private _acftObject As fvAircraft
		''' <summary>
		''' Keeps the most recently added map and aircraft children so resizing and coordinate math
		''' can reach them.
		''' </summary>
		Protected Overrides Sub OnVisualChildrenChanged(visualAdded As DependencyObject, visualRemoved As DependencyObject)
			If TypeOf (visualAdded) Is fvMap Then
				_mapObject = visualAdded
			ElseIf TypeOf (visualAdded) Is fvAircraft Then
				_acftObject = visualAdded
			End If

			MyBase.OnVisualChildrenChanged(visualAdded, visualRemoved)
		End Sub
		Protected Overrides Function MeasureOverride(availableSize As Size) As Size
			Dim theElement As UIElement
			For Each theElement In Me.InternalChildren
				theElement.Measure(availableSize)
			Next
			Return MyBase.MeasureOverride(availableSize)
		End Function
		Protected Overrides Function ArrangeOverride(finalSize As Size) As Size
			Dim theElement As UIElement
			For Each theElement In Me.InternalChildren
				' Every child gets the whole canvas rectangle from the origin, so the layers
				' overlap exactly.
				theElement.Arrange(New Rect(finalSize))
			Next
			Return finalSize
		End Function

		''' <summary>
		''' Returning Continue collects every visual under the point, not just the topmost one.
		''' </summary>
		Public Function MyHitTestResult(ByVal result As HitTestResult) As HitTestResultBehavior
			' Add the hit test result to the list of results.
			hitResultsList.Add(result.VisualHit)

			' Set the behavior to return visuals at all z-order levels.    
			Return HitTestResultBehavior.Continue
		End Function
		Private Sub fvContainer_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
			hitResultsList.Clear()
			' A null filter excludes nothing from the hit test.
			VisualTreeHelper.HitTest(Me, Nothing, AddressOf MyHitTestResult, New PointHitTestParameters(Mouse.GetPosition(Me)))

			Dim toolTipDisplayed As Boolean = False

			If hitResultsList.Count > 0 Then
				' Results come topmost first, so the first recognized drawing type wins.
				For Each v As Object In hitResultsList
					If TypeOf (v) Is DrawingFlightViewAircraft Then
						Dim test As aircraft_drawing_information = TryCast(v, DrawingFlightViewAircraft).info
						' A recognized drawing without data ends the search with toolTipDisplayed
						' still False, so the tooltip is closed.
						If test Is Nothing Then Exit For

						toolTipDisplayed = True
						Dim sb As StringBuilder = New StringBuilder
						sb.Append(test.callsign).AppendLine.Append(test.plan).AppendLine.Append(test.equipName)

						openToolTip(sb.ToString)
						Exit For
					ElseIf TypeOf (v) Is DrawingFlightViewIndividualAirport Then
						Dim test As airport_information = TryCast(v, DrawingFlightViewIndividualAirport).apt
						If test Is Nothing Then Exit For

						toolTipDisplayed = True
						Dim sb As StringBuilder = New StringBuilder
						sb.Append(test.icao).Append(" (").Append(test.iata).Append(")").AppendLine
						sb.Append(test.location_name)

						openToolTip(sb.ToString)
						Exit For
					ElseIf TypeOf (v) Is DrawingFlightViewWaypoint Then
						Dim test As String = TryCast(v, DrawingFlightViewWaypoint).ident
						If test Is Nothing Then Exit For

						toolTipDisplayed = True
						openToolTip(test)
						Exit For
					End If
				Next v

				' If nothing at all was hit, the tooltip is left open until the timer closes it.
				If Not toolTipDisplayed Then closeToolTip()
			End If
		End Sub
		Private Sub fvContainer_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseRightButtonUp
			' The clicked pixel, converted at the current zoom, becomes the new map center.
			Dim newCoords As Location = limitNewCoordinate(e.GetPosition(Me), fv.map.zoom)
			vm.fv.setNewCenter.Execute(newCoords)
		End Sub
		Private Sub fvContainer_MouseWheel(sender As Object, e As MouseWheelEventArgs) Handles Me.MouseWheel
			'determine location of mouse relative to canvas and set that as the point to scale around
			Dim halfWidth As Integer = CInt(_mapObject.ActualWidth / 2)
			Dim halfHeight As Integer = CInt(_mapObject.ActualHeight / 2)

			Dim newCenter As Location
			Dim newZoom As Integer = fv.map.zoom
			' Zoom stays within 0 to 3. For example, wheeling up at zoom 3 leaves newZoom at 3.
			If e.Delta > 0 Then
				If fv.map.zoom < 3 Then
					newZoom = fv.map.zoom + 1
				End If
			Else
				If fv.map.zoom > 0 Then
					newZoom = fv.map.zoom - 1
				End If
			End If

			' The screen center has zero offset, so this yields the current center with its
			' latitude clamped to the new zoom's limits.
			newCenter = Me.limitNewCoordinate(New Point(halfWidth, halfHeight), newZoom)

			' Only latitude can change here, because a zero offset leaves longitude untouched.
			If Not newCenter.Lat = fv.map.mapCenter.Lat Then
				'center and zoom both haven't moved off the border, so set new center point to where the new point is
				fv.map.mapCenter = newCenter.Clone
			End If

			' The zoom level itself changes only through the view model commands, after the center
			' has been adjusted.
			Select Case e.Delta
				Case Is > 0
					If vm.fv.zoomInFlightViewMap.CanExecute(Nothing) Then
						vm.fv.zoomInFlightViewMap.Execute(Nothing)
					End If
				Case Else
					If vm.fv.zoomOutFlightViewMap.CanExecute(Nothing) Then
						vm.fv.zoomOutFlightViewMap.Execute(Nothing)
					End If
			End Select
		End Sub
		Private Sub Control_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
			' Both layers track the canvas size so they always fill it.
			resizeChildObject(_mapObject, e.NewSize)
			resizeChildObject(_acftObject, e.NewSize)
		End Sub
		Private Shared Sub resizeChildObject(ByVal theObject As DependencyObject, ByVal newSize As Size)
			If theObject IsNot Nothing Then
				theObject.SetValue(WidthProperty, newSize.Width)
				theObject.SetValue(HeightProperty, newSize.Height)
			End If
		End Sub

		Private Sub SetupBindings()
			' TwoWay mode writes changes to fv back to the view model as well as reading them.
			SetSingleBinding(vm, "fv", fvProperty, BindingMode.TwoWay)
		End Sub
		Private Sub SetSingleBinding(ByVal ViewModel As utlive_ViewModel,
									ByVal bindingPath As String,
									ByVal dp As DependencyProperty,
									ByVal mode As BindingMode)
			Dim theBinding As New Binding
			theBinding.Source = ViewModel
			theBinding.Path = New PropertyPath(bindingPath)
			theBinding.Mode = mode
			theBinding.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged

			BindingOperations.SetBinding(Me, dp, theBinding)
		End Sub
#End Region
#Region "Property managers"
		Public Shared ReadOnly fvProperty As DependencyProperty =
			DependencyProperty.Register("fv", GetType(FV_ViewModel), GetType(fvContainer))
		Public Property fv As FV_ViewModel
			Get
				Return GetValue(fvProperty)
			End Get
			Set(ByVal value As FV_ViewModel)
				SetValue(fvProperty, value)
			End Set
		End Property
		Private ReadOnly vm As utlive_ViewModel
#End Region

		''' <summary>
		''' Converts a canvas pixel to a map location around the current center at the given zoom,
		''' keeping latitude inside limits so the view does not extend past the poles.
		''' </summary>
		Private Function limitNewCoordinate(newPoint As Point, newZoom As Integer) As Location
			Dim xOffset As Integer, yOffset As Integer
			Dim latOffset As Double, lonOffset As Double
			Dim yAdjust As Double
			Dim minLat As Double, maxLat As Double

			Dim halfWidth As Integer = CInt(_mapObject.ActualWidth / 2)
			Dim halfHeight As Integer = CInt(_mapObject.ActualHeight / 2)

			xOffset = CInt(newPoint.X - halfWidth)
			yOffset = CInt(newPoint.Y - halfHeight)

			yAdjust = 0
			If newZoom = 0 Then
				' Zoom 0 uses a fixed ratio with integer division. With halfHeight 300, 54000 \
				' 1350 gives 40, so latitude is limited to -50..50.
				yAdjust = (180 * halfHeight) \ 1350
			Else
				' fv.map(newZoom) / imgPixels acts as degrees per pixel, and yAdjust is the
				' latitude spanned by half the screen height.
				yAdjust = (fv.map(newZoom) * halfHeight) / fv.map.imgPixels
			End If

			minLat = -90 + yAdjust
			maxLat = 90 - yAdjust

			latOffset = (fv.map(newZoom) * yOffset) / fv.map.imgPixels
			lonOffset = (fv.map(newZoom) * xOffset) / fv.map.imgPixels

			' Screen y grows downward, so a positive y offset lowers latitude.
			Dim newLat As Double = fv.map.mapCenter.Lat - latOffset
			Dim newLon As Double = fv.map.mapCenter.Lon + lonOffset

			' Longitude wraps once into -180..180. For example, 190 becomes -170.
			If newLon > 180 Then newLon -= 360
			If newLon < -180 Then newLon += 360

			' Only latitude is clamped; the wrapped longitude is used as is.
			Dim newCoord As New Location(Math.Min(maxLat, Math.Max(minLat, newLat)), newLon)
			Return newCoord
		End Function
	End Class
End Namespace
