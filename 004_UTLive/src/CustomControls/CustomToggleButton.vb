' Toggle button that only carries appearance settings as dependency properties: brushes, a border
' width and a corner radius, with the same names and defaults as the combo box chrome's
' properties. This class reads none of them and draws nothing itself. Each one is registered with
' AffectsRender, so setting any of them schedules a re-render.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace CustomControls
Public Class CustomToggleButton
    Inherits Primitives.ToggleButton

#Region "BackgroundBrush"

    ''' <summary>
    ''' Defaults to Nothing, so the getter returns Nothing until a brush is assigned or supplied by
    ''' a style.
    ''' </summary>
    Public Shared ReadOnly BackgroundBrushProperty As DependencyProperty = DependencyProperty.Register(
        "BackgroundBrush", GetType(Brush), GetType(CustomToggleButton),
        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsRender))

    ''' <summary>
    ''' Gets or sets the fill of BackgroundBrush.
    ''' </summary>
    Public Property BackgroundBrush() As Brush
        Get
            ' CType returns Nothing for an unset brush; no conversion or validation happens here.
            Return CType(GetValue(BackgroundBrushProperty), Brush)
        End Get
        Set(ByVal value As Brush)
            SetValue(BackgroundBrushProperty, value)
        End Set
    End Property

#End Region

#Region "HighlightBrush"

    ''' <summary>
    ''' Same Nothing default and AffectsRender option as BackgroundBrush.
    ''' </summary>
    Public Shared ReadOnly HighlightBrushProperty As DependencyProperty = DependencyProperty.Register(
        "HighlightBrush", GetType(Brush), GetType(CustomToggleButton),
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

    ''' <summary>
    ''' Only stored here; no press handling in this class reads it.
    ''' </summary>
    Public Shared ReadOnly PressedBrushProperty As DependencyProperty = DependencyProperty.Register(
        "PressedBrush", GetType(Brush), GetType(CustomToggleButton),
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

    ''' <summary>
    ''' Defaults to 1.0 device-independent unit; stored as Double and read back with CDbl.
    ''' </summary>
    Public Shared BorderWidthProperty As DependencyProperty = DependencyProperty.Register(
        "BorderWidth", GetType(Double), GetType(CustomToggleButton),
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

    ''' <summary>
    ''' Defaults to 12.0, a single radius for both axes rather than a CornerRadius structure.
    ''' </summary>
    Public Shared CornerRadiusProperty As DependencyProperty = DependencyProperty.Register(
        "CornerRadius", GetType(Double), GetType(CustomToggleButton),
        New FrameworkPropertyMetadata(12.0, FrameworkPropertyMetadataOptions.AffectsRender))

    ''' <summary>
    ''' Gets or sets the corner radius for this button background.
    ''' </summary>
    Public Property CornerRadius() As Double
        Get
            ' Returns the raw stored Double; nothing clamps negative values.
            Return CDbl(GetValue(CornerRadiusProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(CornerRadiusProperty, value)
        End Set
    End Property

#End Region

End Class
End Namespace
