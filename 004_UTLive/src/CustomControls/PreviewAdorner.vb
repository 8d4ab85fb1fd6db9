' Draws a preview marker over an adorned element. When Code is "FFF" it draws a blue card holding
' Title. For any other Code it draws a flag image named after Code with Title beside it, plus a
' red crosshair at the element's centre. Vars is bound in the constructor to the "var" path of the
' "utlvm" resource and supplies the typeface and image folder. Changes to Code and Title trigger a
' redraw through Info_PropertyChanged.
Imports dc = DataContainers
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Namespace CustomControls
	Public Class PreviewAdorner
		Inherits Adorner

		''' <summary>
		''' View model found as the "utlvm" resource; it is used only as the binding source for
		''' Vars.
		''' </summary>
		Private ReadOnly vm As utlive_ViewModel

		''' <summary>
		''' Chooses the drawing branch in OnRender: "FFF" gives the text card, and any other value
		''' is used as the flag file name.
		''' </summary>
		Public Shared ReadOnly CodeProperty As DependencyProperty =
			DependencyProperty.Register("Code", GetType(String), GetType(PreviewAdorner),
			                            New FrameworkPropertyMetadata("XXX", AddressOf Info_PropertyChanged))
		Public Shared ReadOnly TitleProperty As DependencyProperty =
			DependencyProperty.Register("Title", GetType(String), GetType(PreviewAdorner),
			                            New FrameworkPropertyMetadata("World", AddressOf Info_PropertyChanged))
		''' <summary>
		''' Has no change callback, so assigning Vars alone does not force a redraw. OnRender reads
		''' Vars.NormalTypeFace in both branches, so Vars must be set before the first render.
		''' </summary>
		Public Shared ReadOnly VarsProperty As DependencyProperty =
			DependencyProperty.Register("Vars", GetType(dc.UI.variables), GetType(PreviewAdorner))

		Public Property Code As String
			Get
				Return GetValue(CodeProperty)
			End Get
			Set
				SetValue(CodeProperty, Value)
			End Set
		End Property

		Public Property Title As String
			Get
				Return GetValue(TitleProperty)
			End Get
			Set
				SetValue(TitleProperty, Value)
			End Set
		End Property

		Public Property Vars As dc.UI.variables
			Get
				Return GetValue(VarsProperty)
			End Get
			Set
				SetValue(VarsProperty, Value)
			End Set
		End Property

		''' <summary>
		''' Shared callback for Code and Title that invalidates the visual, so OnRender runs again
		''' with the new values.
		''' </summary>
		Private Shared Sub Info_PropertyChanged(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
			TryCast(obj, PreviewAdorner).InvalidateVisual()
		End Sub

		Public Sub New(adornedElement As UIElement)
			MyBase.New(adornedElement)
			' FindResource searches this element's resource tree and then the application
			' resources, and throws if "utlvm" is not found.
			vm = FindResource("utlvm")

			' The source is the view model's "var" property, so Vars follows it while the binding
			' stays active.
			SetSingleBinding(vm, "var", Me, VarsProperty, BindingMode.Default)
		End Sub

		Protected Overrides Sub OnRender(drawingContext As DrawingContext)
			Dim adornedElementRect = New Rect(AdornedElement.RenderSize)

			Dim cpt As Point = New Point(adornedElementRect.Left + 10, adornedElementRect.Top + 10)

			' Some arbitrary drawing implements.
			Dim pen As Pen

			' The card branch uses only Title and Vars. The other branch also builds a file path
			' from Code.
			If Me.Code = "FFF" Then
				Dim FormattedText As FormattedText = New FormattedText(Title, CultureInfo.CurrentCulture,
				                                                       FlowDirection.LeftToRight, Vars.NormalTypeFace, 12,
				                                                       Brushes.Black)

				' The card is 10 wider and 6 taller than the text. For example, text 40 wide with
				' baseline 10 gives a 50x16 card at (12,12), and the text is drawn at (17,13).
				Dim cardRect As Rect = New Rect(New Point(adornedElementRect.Left + 12, adornedElementRect.Top + 12),
				                                New Size(FormattedText.WidthIncludingTrailingWhitespace + 10,
				                                         FormattedText.Baseline + 6))
				Dim textRect As Rect = New Rect(New Point(adornedElementRect.Left + 12, adornedElementRect.Top + 12),
				                                New Size(FormattedText.WidthIncludingTrailingWhitespace,
				                                         FormattedText.Baseline))

				Dim f01 = New SolidColorBrush(Color.FromRgb(0, 191, 255))
				If (FormattedText IsNot Nothing) Then
					drawingContext.DrawRectangle(f01, Nothing, cardRect)
					drawingContext.DrawText(FormattedText, New Point(textRect.Left + 5, textRect.Top + 1))
				End If
				Opacity = 1
			Else
				' The "{0}" placeholder is filled with Code on the next line, e.g. Code "ABC"
				' gives ImageDirectory + "\Flags\ABC.png". The Uri is absolute, so ImageDirectory
				' must be a full path.
				Dim imgFile As String = Vars.ImageDirectory + "\Flags\{0}.png"
				imgFile = String.Format(imgFile, Code)
				Dim img As BitmapImage = New BitmapImage(New Uri(imgFile, UriKind.Absolute))
				' The black backing rectangle starts one unit above and left of the 56x32 image
				' area and is two units larger. This leaves a one-unit black border around the
				' flag.
				Dim imgRct As Rect = New Rect(New Point(adornedElementRect.Left + 9, adornedElementRect.Top + 9),
				                              New Size(58, 34))
				Dim imgcont As Rect = New Rect(cpt, New Size(56, 32))

				Dim FormattedText As FormattedText = New FormattedText(Title, CultureInfo.CurrentCulture,
				                                                       FlowDirection.LeftToRight, Vars.NormalTypeFace, 16,
				                                                       New SolidColorBrush(Color.FromRgb(&HFE, &HFB, &HFF)))

				Dim txtHt = FormattedText.Height

				If (img IsNot Nothing) Then
					drawingContext.DrawRectangle(Brushes.Black, Nothing, imgRct)
					drawingContext.DrawImage(img, imgcont)
					' The text sits 5 right of the image, and 16 is half the image height, so the
					' text is centred on it. A text height of 20 puts its top at imgcont.Top + 6.
					drawingContext.DrawText(FormattedText,
					                        New Point(imgcont.Right + 5, imgcont.Top + (16 - (txtHt/2))))
				End If
				Opacity = 1

				' Crosshair at the centre: a circle of radius 3 plus four ticks that each run from
				' 6 to 12 units out.
				pen = New Pen(Brushes.Red, 1)
				Dim centerPoint As Point = New Point(adornedElementRect.Width/2, adornedElementRect.Height/2)
				drawingContext.DrawEllipse(Nothing, pen, centerPoint, 3, 3)
				drawingContext.DrawLine(pen, New Point(centerPoint.X, centerPoint.Y - 12), New Point(centerPoint.X, centerPoint.Y - 6))
				drawingContext.DrawLine(pen, New Point(centerPoint.X, centerPoint.Y + 12), New Point(centerPoint.X, centerPoint.Y + 6))
				drawingContext.DrawLine(pen, New Point(centerPoint.X - 12, centerPoint.Y), New Point(centerPoint.X - 6, centerPoint.Y))
				drawingContext.DrawLine(pen, New Point(centerPoint.X + 12, centerPoint.Y), New Point(centerPoint.X + 6, centerPoint.Y))
			End If

			MyBase.OnRender(drawingContext)
		End Sub

		''' <summary>
		''' Creates a binding from the view model's bindingPath to dp on depObj. PropertyChanged is
		''' the update trigger, so changes pushed back to the source are written immediately.
		''' </summary>
		Private Sub SetSingleBinding(ViewModel As utlive_ViewModel, bindingPath As String, ByRef depObj As DependencyObject,
		                             dp As DependencyProperty, mode As BindingMode)

			Dim b As Binding = New Binding()
			b.Source = ViewModel
			b.Path = New PropertyPath(bindingPath)
			b.Mode = mode
			b.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
			BindingOperations.SetBinding((depObj), dp, b)
		End Sub
	End Class
End Namespace
