' Adds tick-spacing and unit-label settings to the standard slider as dependency properties, so
' they can be set from XAML or bound; the class draws nothing itself and reads none of them.
Imports System.Windows

Namespace CustomControls

''' <summary>
''' Slider with Major and Minor Ticks and Text in Middle as Abbreviated Units
''' </summary>
Public Class CustomSlider
    Inherits Controls.Slider

    ''' <summary>
    ''' MajorTicks defaults to 10, and AffectsRender makes any change re-render the slider.
    ''' </summary>
    Public Shared MajorTicksProperty As DependencyProperty = DependencyProperty.Register(
        "MajorTicks", GetType(Integer), GetType(CustomSlider),
        New FrameworkPropertyMetadata(10, FrameworkPropertyMetadataOptions.AffectsRender))


    ''' <summary>
    ''' Minor Tick Frequency
    ''' </summary>
    Public Shared MinorTicksProperty As DependencyProperty = DependencyProperty.Register(
        "MinorTicks", GetType(Integer), GetType(CustomSlider),
        New FrameworkPropertyMetadata(5, FrameworkPropertyMetadataOptions.AffectsRender))

    ''' <summary>
    ''' Defaults to an empty string and, like the tick counts, re-renders the slider when it
    ''' changes.
    ''' </summary>
    Public Shared ValueAbbreviationProperty As DependencyProperty = DependencyProperty.Register(
        "ValueAbbreviation", GetType(String), GetType(CustomSlider),
        New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.AffectsRender))


    ' ---------------------
    ' Getters/Setters
    ' ---------------------

    ''' <summary>
    ''' Major Tick Frequency
    ''' </summary>
    Public Property MajorTicks() As Integer
        Get
            ' The getters cast the stored boxed value back with CInt; the property is registered
            ' as Integer, so SetValue accepts only Integer values.
            Return CInt(GetValue(MajorTicksProperty))
        End Get
        Set(ByVal value As Integer)
            SetValue(MajorTicksProperty, value)
        End Set
    End Property
    Public Property MinorTicks() As Integer
        Get
            Return CInt(GetValue(MinorTicksProperty))
        End Get
        Set(ByVal value As Integer)
            SetValue(MinorTicksProperty, value)
        End Set
    End Property
    Public Property ValueAbbreviation() As String
        Get
            Return CStr(GetValue(ValueAbbreviationProperty))
        End Get
        Set(ByVal value As String)
            SetValue(ValueAbbreviationProperty, value)
        End Set
    End Property

End Class
End Namespace
