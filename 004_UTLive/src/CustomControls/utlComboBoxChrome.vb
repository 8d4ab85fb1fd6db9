' Decorator that draws a rounded, bordered background behind its single child, plus a highlight
' layer that fades in when RenderMouseOver or RenderDefaulted is set. MeasureOverride shrinks the
' space offered to the child by the border on each side and adds it back to the desired size.
' OnRender asks the Get...Brush helpers for brushes chosen from IsEnabled and the two flags. It
' draws the background, highlight and border under pixel-snapping guidelines, then animates the
' highlight's opacity when system animation settings allow. A change to either flag re-renders
' only while the control is enabled.
Imports System
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Controls

Namespace CustomControls

Public Class utlComboBoxChrome

    Inherits Decorator

#Region "Constructor"

    ''' <summary>
    ''' Fixed greys for the non-themed states; they are not dependency properties, so styles cannot
    ''' change them.
    ''' </summary>
    Public Sub New()
        _normalBorder = Color.FromArgb(255, 81, 81, 81)
        _highlightBorder = Color.FromArgb(255, 135, 135, 135)
        _disabledBorder = Color.FromArgb(255, 181, 181, 181)
        _disabledBackground = Color.FromArgb(255, 244, 244, 244)
    End Sub

    ' Fields
    ' Border, background, highlight pen and brushes colors
    Private ReadOnly _normalBorder As Color

    Private ReadOnly _highlightBorder As Color
    Private ReadOnly _disabledBorder As Color
    Private ReadOnly _disabledBackground As Color

#End Region

#Region "Dependency Properties"

#Region "BackgroundBrush"

    ''' <summary>
    ''' Defaults to Nothing; a Nothing background draws no fill while enabled.
    ''' </summary>
    Public Shared ReadOnly BackgroundBrushProperty As DependencyProperty = DependencyProperty.Register(
        "BackgroundBrush", GetType(Brush), GetType(utlComboBoxChrome),
        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsRender))

    ''' <summary>
    ''' Gets or sets the fill of BackgroundBrush.
    ''' </summary>
    Public Property BackgroundBrush() As Brush
        Get
            Return CType(GetValue(BackgroundBrushProperty), Brush)
        End Get
        Set(ByVal value As Brush)
            SetValue(BackgroundBrushProperty, value)
        End Set
    End Property

#End Region

#Region "HighlightBrush"

    ''' <summary>
    ''' Must be set whenever RenderMouseOver or RenderDefaulted can be true, because
    ''' GetDecoratorBackgroundBrush calls Clone on it.
    ''' </summary>
    Public Shared ReadOnly HighlightBrushProperty As DependencyProperty = DependencyProperty.Register(
        "HighlightBrush", GetType(Brush), GetType(utlComboBoxChrome),
        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsRender))

    ''' <summary>
    ''' Gets or sets the fill of the highlight.
    ''' </summary>
    Public Property HighlightBrush() As Brush
        Get
            Return CType(GetValue(HighlightBrushProperty), Brush)
        End Get
        Set(ByVal value As Brush)
            SetValue(HighlightBrushProperty, value)
        End Set
    End Property

#End Region

#Region "PressedBrush"

    Public Shared ReadOnly PressedBrushProperty As DependencyProperty = DependencyProperty.Register(
        "PressedBrush", GetType(Brush), GetType(utlComboBoxChrome),
        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsRender))

    ''' <summary>
    ''' Gets or sets the fill used when pressed.
    ''' </summary>
    Public Property PressedBrush() As Brush
        Get
            Return CType(GetValue(PressedBrushProperty), Brush)
        End Get
        Set(ByVal value As Brush)
            SetValue(PressedBrushProperty, value)
        End Set
    End Property

#End Region

#Region "BorderWidth"

    Public Shared BorderWidthProperty As DependencyProperty = DependencyProperty.Register(
        "BorderWidth", GetType(Double), GetType(utlComboBoxChrome),
        New FrameworkPropertyMetadata(1.0, FrameworkPropertyMetadataOptions.AffectsRender))

    ''' <summary>
    ''' Gets or sets the width of the border.
    ''' </summary>
    Public Property BorderWidth() As Double
        Get
            Return CDbl(GetValue(BorderWidthProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(BorderWidthProperty, value)
        End Set
    End Property

#End Region

#Region "CornerRadius"

    Public Shared CornerRadiusProperty As DependencyProperty = DependencyProperty.Register(
        "CornerRadius", GetType(Double), GetType(utlComboBoxChrome),
        New FrameworkPropertyMetadata(12.0, FrameworkPropertyMetadataOptions.AffectsRender))

    ''' <summary>
    ''' Gets or sets the corner radius for this background.
    ''' </summary>
    Public Property CornerRadius() As Double
        Get
            Return CDbl(GetValue(CornerRadiusProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(CornerRadiusProperty, value)
        End Set
    End Property

#End Region

#Region "RenderDefaulted"

    ''' <summary>
    ''' Uses PropertyMetadata with a callback instead of AffectsRender, so OnRenderDefaultedChanged
    ''' decides whether a change re-renders.
    ''' </summary>
    Public Shared RenderDefaultedProperty As DependencyProperty = DependencyProperty.Register(
        "RenderDefaulted", GetType(Boolean), GetType(utlComboBoxChrome),
        New PropertyMetadata(False, AddressOf OnRenderDefaultedChanged))

    ''' <summary>
    ''' Gets or sets if the decorator should render as defaulted.
    ''' </summary>
    Public Property RenderDefaulted() As Boolean
        Get
            Return CBool(GetValue(RenderDefaultedProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(RenderDefaultedProperty, value)
        End Set
    End Property

#End Region

#Region "RenderMouseOver"

    Public Shared RenderMouseOverProperty As DependencyProperty = DependencyProperty.Register("RenderMouseOver",
        GetType(Boolean), GetType(utlComboBoxChrome),
        New PropertyMetadata(False, AddressOf OnRenderMouseOverChanged))

    ''' <summary>
    ''' Gets or sets if the decorator should render as mouse over.
    ''' </summary>
    Public Property RenderMouseOver() As Boolean
        Get
            Return CBool(GetValue(RenderMouseOverProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(RenderMouseOverProperty, value)
        End Set
    End Property

#End Region

#End Region

#Region "Overrides"

    ''' <summary>
    ''' Determines if we're supporting animation.
    ''' </summary>
    ''' <value>True if we have windows animations set to true, our renderCapability is at least tier 1, and IsEnabled is set to true.</value>
    Private ReadOnly Property SupportsAnimation() As Boolean
        Get
            Return IsEnabled AndAlso SystemParameters.ClientAreaAnimation AndAlso (RenderCapability.Tier > 0)
        End Get
    End Property

    ''' <summary>
    ''' Updates our defaulted status.
    ''' </summary>
    Private Shared Sub OnRenderDefaultedChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim instance = TryCast(d, utlComboBoxChrome)

        ' While disabled, a change is ignored; the disabled rendering does not depend on this flag
        ' anyway, since every helper returns the disabled colours then.
        If instance IsNot Nothing AndAlso instance.IsEnabled Then
            Dim newValue = CBool(e.NewValue)
            Dim oldValue = CBool(e.OldValue)

            If newValue <> oldValue Then
                instance.InvalidateVisual()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the status of our mouse over rendering.
    ''' </summary>
    Private Shared Sub OnRenderMouseOverChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim instance = TryCast(d, utlComboBoxChrome)

        ' Same rule as the defaulted callback: only an enabled chrome is invalidated.
        If instance IsNot Nothing AndAlso instance.IsEnabled Then
            Dim newValue = CBool(e.NewValue)
            Dim oldValue = CBool(e.OldValue)

            If newValue <> oldValue Then
                instance.InvalidateVisual()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Helper to get the backgrounod brush for this chrome.
    ''' </summary>
    Public Function GetBackgroundBrush() As Brush
        If IsEnabled Then
            ' May return Nothing if BackgroundBrush is unset.
            Return BackgroundBrush
        Else
            ' A new brush on each call, built from the fixed disabled background colour.
            Return New SolidColorBrush(_disabledBackground)
        End If
    End Function

    ''' <summary>
    ''' Helper to get the background brush for our decorating highlight.
    ''' </summary>
    Public Function GetDecoratorBackgroundBrush() As Brush
        If IsEnabled Then
            If RenderMouseOver Then
                ' Cloned so OnRender can change the opacity and start an animation without
                ' touching the shared brush; a frozen brush, as resource brushes often are, yields
                ' an unfrozen clone.
                Return HighlightBrush.Clone()
            End If

            If RenderDefaulted Then
                Return HighlightBrush.Clone()
            End If

            ' With neither flag set, the highlight falls back to the disabled background colour;
            ' OnRender still draws it, but GetHighlightOpacity returns 0 for this case, so it
            ' stays invisible.
            Return New SolidColorBrush(_disabledBackground)
        Else
            Return New SolidColorBrush(_disabledBackground)
        End If
    End Function

    ''' <summary>
    ''' Helper to get the border brush for this chrome.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetBorderBrush() As Brush
        ' Mouse-over and defaulted share the lighter highlight border; otherwise the normal border
        ' is used, or the disabled one when disabled.
        If IsEnabled Then
            If RenderMouseOver Then
                Return New SolidColorBrush(_highlightBorder)
            End If

            If RenderDefaulted Then
                Return New SolidColorBrush(_highlightBorder)
            End If

            Return New SolidColorBrush(_normalBorder)
        Else
            Return New SolidColorBrush(_disabledBorder)
        End If
    End Function

    ''' <summary>
    ''' Helper to get the opacity of the highlight.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetHighlightOpacity() As Double
        ' These cases mirror GetDecoratorBackgroundBrush: opacity is 1 exactly when that method
        ' returns the highlight brush.
        If IsEnabled Then
            If RenderMouseOver Then
                Return 1
            End If

            If RenderDefaulted Then
                Return 1
            End If

            Return 0
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Helper to create the outer and inner rectangles for our border.
    ''' </summary>
    Private Function CreateGuidelines(oRect As Rect, iRect As Rect, adjustAmount As Double) As GuidelineSet
        Dim guidelines As New GuidelineSet()

        With guidelines
            With .GuidelinesX
                ' Example: with a 1-pixel border, adjustAmount is 0.5, so a 100-wide outer rect
                ' gets X guidelines at 0.5 and 100.5 and the inner rect gets them at 1.5 and 99.5.
                .Add(oRect.Left + adjustAmount)
                .Add(oRect.Right + adjustAmount)

                .Add(iRect.Left + adjustAmount)
                .Add(iRect.Right + adjustAmount)
            End With

            With .GuidelinesY
                .Add(oRect.Top + adjustAmount)
                .Add(oRect.Bottom + adjustAmount)

                .Add(iRect.Top + adjustAmount)
                .Add(iRect.Bottom + adjustAmount)
            End With
        End With

        Return guidelines
    End Function

    ''' <summary>
    ''' Get's the size of the child and adds the border inset amount to it.
    ''' </summary>
    Protected Overrides Function MeasureOverride(constraint As Size) As Size
        Dim childElement As UIElement = CType(Child, UIElement)

        ' The border takes BorderWidth on each side, so twice that per axis.
        Dim inset As Double = BorderWidth*2

        If (childElement IsNot Nothing) Then
            Dim modifiedSize As New Size()
            ' When the constraint is smaller than the border, that axis of the child's size stays
            ' at its default of 0 and the inset is not added back.
            Dim isWidthConstrained As Boolean = (constraint.Width < inset)
            Dim isHeightConstrained As Boolean = (constraint.Height < inset)
            If (Not isWidthConstrained) Then
                modifiedSize.Width = constraint.Width - inset
            End If
            If (Not isHeightConstrained) Then
                modifiedSize.Height = constraint.Height - inset
            End If
            childElement.Measure(modifiedSize)
            Dim desiredSize As Size = childElement.DesiredSize
            If (Not isWidthConstrained) Then
                ' Example: BorderWidth 1 and a constraint of 100 by 30 measure the child at 98 by
                ' 28; a child wanting 60 by 20 yields 62 by 22.
                desiredSize.Width += inset
            End If
            If (Not isHeightConstrained) Then
                desiredSize.Height += inset
            End If
            Return desiredSize
        Else
            ' Without a child, the chrome asks only for its border, capped by the constraint.
            Return New Size(Math.Min(inset, constraint.Width), Math.Min(inset, constraint.Height))
        End If
    End Function

    ''' <summary>
    ''' Renders the borders, backgrounds negative space and highlight.
    ''' </summary>
    Protected Overrides Sub OnRender(dc As DrawingContext)
        Dim halfPenWidth As Double = BorderWidth/2
        Dim outerRect = New Rect(0, 0, ActualWidth, ActualHeight)
        ' Rect throws on a negative size, so the inner sizes are held at zero or more.
        Dim innerRect = New Rect(BorderWidth, BorderWidth, Math.Max(0, ActualWidth - (BorderWidth*2)), Math.Max(0, ActualHeight - (BorderWidth*2)))
        ' Same rectangle as innerRect; it bounds the highlight layer.
        Dim backgroundInnerRect = New Rect(BorderWidth, BorderWidth, Math.Max(0, ActualWidth - (BorderWidth*2)), Math.Max(0, ActualHeight - (BorderWidth*2)))
        ' Example: CornerRadius 12 and BorderWidth 1 give an inner radius of 11, keeping the
        ' highlight's curve parallel to the outer one.
        Dim backgroundInnerRectRadius = CornerRadius - BorderWidth
        Dim bgBrush = GetBackgroundBrush()
        Dim borderBrush = GetBorderBrush()
        Dim borderPen = New Pen(borderBrush, BorderWidth)
        ' Cloned again so the opacity and animation set during this render stay on a brush used
        ' only by this drawing.
        Dim backgroundDecorator = GetDecoratorBackgroundBrush().Clone()

        ' Starting at 0 means the animation below fades in from transparent; since a fresh brush
        ' is built on every render, each re-render restarts that fade.
        backgroundDecorator.Opacity = 0

        Dim guidelines As GuidelineSet = CreateGuidelines(outerRect, innerRect, halfPenWidth)
        dc.PushGuidelineSet(guidelines)

        ' Order matters: the fill first, then the highlight inside the border, then the border
        ' stroke on top so neither fill covers it.
        If IsEnabled Then
            dc.DrawRoundedRectangle(bgBrush, Nothing, outerRect, CornerRadius, CornerRadius)
            dc.DrawRoundedRectangle(backgroundDecorator, Nothing, backgroundInnerRect, backgroundInnerRectRadius,
                                    backgroundInnerRectRadius)
            dc.DrawRoundedRectangle(Nothing, borderPen, outerRect, CornerRadius, CornerRadius)

        Else
            ' Disabled: no highlight layer, only the disabled fill and border.
            dc.DrawRoundedRectangle(bgBrush, Nothing, outerRect, CornerRadius, CornerRadius)
            dc.DrawRoundedRectangle(Nothing, borderPen, outerRect, CornerRadius, CornerRadius)
        End If

        ' Pops the guideline set before animating; the animation changes the brush already
        ' referenced by the drawing, so it updates the visual without another OnRender.
        dc.Pop()
        If IsEnabled Then
            Dim highlightOpacity = GetHighlightOpacity()

            If SupportsAnimation Then
                ' A DoubleAnimation with only a target animates from the brush's current opacity
                ' of 0 to 1 or 0 over a quarter second.
                Dim animation = New DoubleAnimation(highlightOpacity, New Duration(TimeSpan.FromSeconds(0.25)))

                ' Defaulted without mouse-over pulses: 1 second to full opacity and back,
                ' repeating forever; mouse-over overrides this with the single quarter-second
                ' fade.
                If RenderDefaulted And (Not RenderMouseOver) Then
                    animation.Duration = New Duration(TimeSpan.FromSeconds(1))
                    animation.AutoReverse = True
                    animation.RepeatBehavior = RepeatBehavior.Forever
                End If

                backgroundDecorator.BeginAnimation(Brush.OpacityProperty, animation)
            Else
                ' Without animation support, the highlight jumps straight to its final opacity.
                backgroundDecorator.Opacity = highlightOpacity
            End If
        End If
    End Sub

#End Region

End Class

End Namespace
