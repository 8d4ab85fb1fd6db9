' Draws an animated "Updating..." spinner over an adorned element. Twelve spokes are drawn around
' the element's centre, each one fainter than the one before. Each OnRender moves the fade pattern
' one spoke onward and then arms a 50 ms DispatcherTimer. The timer's tick stops that timer and
' invalidates the visual, so render and tick keep calling each other for as long as the adorner is
' rendered. Vars, bound to the "var" path of the "utlvm" resource, supplies the typeface.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Threading
Imports dc = DataContainers


Namespace CustomControls
	Public Class UpdatingAdorner
		Inherits Adorner

		Public Shared ReadOnly VarsProperty As DependencyProperty =
			DependencyProperty.Register("Vars", GetType(dc.UI.variables), GetType(UpdatingAdorner))

		Public Property Vars As dc.UI.variables
			Get
				Return GetValue(VarsProperty)
			End Get
			Set(value As dc.UI.variables)
				SetValue(VarsProperty, value)
			End Set
		End Property

		Private ReadOnly vm As utlive_ViewModel

		Public Sub New(adornedElement As UIElement)
			MyBase.New(adornedElement)

			vm = FindResource("utlvm")
			SetupBindings()
		End Sub

		''' <summary>
		''' Alpha of the next spoke, kept between frames. It cycles through 255, 237, …, 57 in steps
		''' of 18.
		''' </summary>
		Private _curOpacity As Integer = 57

		Private _updateTimer As New DispatcherTimer

		''' <summary>
		''' Replaces the timer with a new one-handler timer, so earlier timers and their handlers no
		''' longer fire. newInterval is in milliseconds.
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
		''' Stops the timer so it fires once per frame. The next OnRender arms a new one.
		''' </summary>
		Private Sub RedrawAdorner()
			_updateTimer.Stop()
			InvalidateVisual()
		End Sub

		Protected Overrides Sub OnRender(drawingContext As DrawingContext)
			Dim adornedElementRect = New Rect(AdornedElement.RenderSize)

			Dim ctr As Point = New Point(adornedElementRect.Width/2, adornedElementRect.Height/2)

			' Angles 330, 300, …, 0 give 12 spokes, which matches the 12 alpha values. Starting
			' from 57, the first frame gives 255 at 330° down to 57 at 0°.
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

			Dim FormattedText As FormattedText = New FormattedText("Updating...", CultureInfo.CurrentCulture, _
				FlowDirection.LeftToRight, Vars.NormalTypeFace, 12, _
				New SolidColorBrush(Color.FromRgb(&HFE, &HFB, &HFF)))

			Dim w As Double = FormattedText.WidthIncludingTrailingWhitespace
			Dim o As New Point(ctr.X - (w/2), ctr.Y + 24)
			drawingContext.DrawText(FormattedText, o)

			' This extra step makes 13 decrements per frame against a 12-value cycle. The
			' brightest spoke therefore moves 30° each frame: 330°, then 0°, then 30°.
			_curOpacity -= 18
			If _curOpacity < 57 Then _curOpacity = 255

			MyBase.OnRender(drawingContext)
			resetTimer(50)
		End Sub

		''' <summary>
		''' Returns the point hyp units from ctrPt at the given angle in degrees. Screen y points
		''' down, so larger angles turn clockwise.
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
