' Grid view column with one extra Double dependency property that defaults to 100.0; this class
' only stores it and never applies it to Width.
Imports System.Windows

Namespace CustomControls
Public Class CustomViewColumn
    Inherits Controls.GridViewColumn

    ''' <summary>
    ''' AffectsRender requests a re-render when the value changes; it does not trigger remeasuring.
    ''' </summary>
    Public Shared PercentageWidthProperty As DependencyProperty = DependencyProperty.Register(
        "PercentageWidth", GetType(Double), GetType(CustomViewColumn),
        New FrameworkPropertyMetadata(100.0, FrameworkPropertyMetadataOptions.AffectsRender))

    Public Property PercentageWidth() As Double
        Get
            Return CDbl(GetValue(PercentageWidthProperty))
        End Get
        Set(ByVal value As Double)
            SetValue(PercentageWidthProperty, value)
        End Set
    End Property
End Class
End Namespace
