' Draws a standalone waiting spinner (a FrameworkElement, not an Adorner) in the centre of its own
' area, but only while IsDisplaying is true. Setting IsDisplaying triggers a redraw. Each
' displayed OnRender draws twelve spokes whose alpha fades in steps of 18, with "Updating..." 30
' units below the centre. It then arms a 50 ms DispatcherTimer whose tick invalidates the visual
' again. The extra alpha step after the spokes moves the brightest spoke 30° per frame. Vars,
' bound from the "utlvm" resource's "var" path, supplies the typeface.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Threading
Imports dc = DataContainers


Namespace CustomControls
	Public Class WaitAdorner
		Inherits FrameworkElement

		Public Shared ReadOnly VarsProperty As DependencyProperty =
			DependencyProperty.Register("Vars", GetType(dc.UI.variables), GetType(WaitAdorner))

		''' <summary>
		''' Defaults to False, so nothing is drawn until it is set. Its callback forces a redraw so
		''' a change takes effect at once.
		''' </summary>
		Public Shared ReadOnly IsDisplayingProperty As DependencyProperty = DependencyProperty _
			.Register("IsDisplaying", GetType(Boolean), GetType(WaitAdorner), _
			           New FrameworkPropertyMetadata(False, AddressOf IsDisplaying_PropertyChanged))

		Public Property Vars As dc.UI.variables
			Get
				Return GetValue(VarsProperty)
			End Get
			Set(value As dc.UI.variables)
				SetValue(VarsProperty, value)
			End Set
		End Property

		Public Property IsDisplaying() As Boolean
			Get
				Return GetValue(IsDisplayingProperty)
			End Get
			Set(value As Boolean)
				SetValue(IsDisplayingProperty, value)
			End Set
		End Property

		''' <summary>
		''' Redraws on any change, which starts the animation when set True and draws an empty
		''' element when set False.
		''' </summary>
		Private Shared Sub IsDisplaying_PropertyChanged(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
			Dim w As WaitAdorner = TryCast(obj, WaitAdorner)

			If _
				w _
					IsNot _
					Nothing Then
				w.InvalidateVisual()
			End If
		End Sub

		Private ReadOnly vm As utlive_ViewModel

		''' <summary>
		''' The "utlvm" resource must be reachable at construction time; FindResource throws if the
		''' key is not found.
		''' </summary>
		Public Sub New()
			vm = FindResource("utlvm")

			SetupBindings()
		End Sub

		''' <summary>
		''' Alpha carried between frames. Starting at 57, the first decrement wraps it to 255, and
		''' the next ones give 237, 219 and so on.
		''' </summary>
		Private _curOpacity As Integer = 57

		Private _updateTimer As New DispatcherTimer

		''' <summary>
		''' Stops and discards the current timer and starts a fresh one with a single Tick handler.
		''' The interval is given in milliseconds.
		''' </summary>
		Private Sub resetTimer(newInterval As Int64)
			If _updateTimer IsNot Nothing Then
				_updateTimer.Stop()
				_updateTimer = Nothing
				_updateTimer = New DispatcherTimer
				AddHandler _updateTimer.Tick, AddressOf RedrawAdorner
				_updateTimer.Interval = New TimeSpan(0, 0, 0, 0, newInterval)
				_updateTimer.Start()
			End If
		End Sub

		''' <summary>
		''' Only invalidates. The running timer is stopped and replaced when the resulting OnRender
		''' calls resetTimer.
		''' </summary>
		Private Sub RedrawAdorner()
			InvalidateVisual()
		End Sub

		Protected Overrides Sub OnRender(drawingContext As DrawingContext)
			' The centre comes from ActualWidth and ActualHeight, because this element draws
			' within its own laid-out size.
			If IsDisplaying Then
				Dim ctr As Point = New Point(ActualWidth/2, ActualHeight/2)

				' Angles 330 down to 0 in 30° steps give 12 spokes, each running from radius 15 to
				' 22. This matches the 12 alpha values in the cycle.
				Dim a As Integer = 330
				Do

					_curOpacity -= 18
					If _curOpacity < 57 Then _curOpacity = 255

					Dim pp = New Pen(New SolidColorBrush(Color.FromArgb(_curOpacity, &H0, &H48, &HA0)), 4)
					pp.StartLineCap = PenLineCap.Round
					pp.EndLineCap = PenLineCap.Round
					Dim l As Point = anglePoint(a, 15, ctr)
					Dim r As Point = anglePoint(a, 22, ctr)
					drawingContext.DrawLine(pp, l, r)

					a -= 30
				Loop Until a < 0

				' Unlike UpdatingAdorner, the text uses the same blue as the spokes and is placed
				' lower (30 below centre).
				Dim FormattedText As FormattedText = New FormattedText("Updating...", CultureInfo.CurrentCulture, _
					FlowDirection.LeftToRight, Vars.NormalTypeFace, 12, _
					New SolidColorBrush(Color.FromRgb(&H0, &H48, &HA0)))

				Dim w As Double = FormattedText.WidthIncludingTrailingWhitespace
				Dim o As New Point(ctr.X - (w/2), ctr.Y + 30)
				drawingContext.DrawText(FormattedText, o)

				' With 13 decrements per frame against a 12-value cycle, the brightest spoke goes
				' from 330° in the first frame to 0° in the second and 30° in the third.
				_curOpacity -= 18
				If _curOpacity < 57 Then _curOpacity = 255

				MyBase.OnRender(drawingContext)
				' Arms the next frame only while displaying.
				resetTimer(50)
			Else
				' In this branch no timer is armed and nothing is drawn.
				MyBase.OnRender(drawingContext)
			End If
		End Sub

		''' <summary>
		''' Point at distance hyp from ctrPt along the angle; the angle is converted from degrees to
		''' radians, as Math.Cos and Math.Sin expect.
		''' </summary>
		Private Function anglePoint(ByVal angle As Double, ByVal hyp As Double, ByVal ctrPt As Point) As Point
			Dim a As Double = AviationMath.AviationMath.DegreesToRadians(angle)
			Dim PtrPt As New Point(ctrPt.X + Math.Cos(a) * hyp, ctrPt.Y + Math.Sin(a) * hyp)
			Return PtrPt

		End Function

		Private Sub SetupBindings()
			SetSingleBinding(vm, "var", VarsProperty, BindingMode.Default)
		End Sub

		Private Sub SetSingleBinding(ViewModel As utlive_ViewModel, bindingPath As String, dp As DependencyProperty, _
									 mode As BindingMode)
			Dim b As Binding = New Binding()
			b.Source = ViewModel
			b.Path = New PropertyPath(bindingPath)
			b.Mode = mode
			b.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
			BindingOperations.SetBinding(Me, dp, b)
		End Sub

	End Class
End Namespace
