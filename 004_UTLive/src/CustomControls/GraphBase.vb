' Draws an hourly-flight statistics chart as one retained DrawingVisual hosted by a
' FrameworkElement. The constructor finds the shared view model resource and binds the control's
' dependency properties to its stats and var members, so chart settings, brushes, pens and
' typefaces all arrive through data binding. A change to the bound update counter, or any change
' of rendered size, calls DrawGraphBase. DrawGraphBase rebuilds the axes and legend from the
' current ActualWidth and ActualHeight unless the isUpdating flag is set. It then swaps the result
' into the visual collection that the two visual-tree overrides expose to WPF.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media

Namespace CustomControls
''' <summary>
''' Graph
'''     a base class for statistical visualization
'''     handles collection and drawing of visual elements
''' </summary>
Public Class GraphBase
    Inherits FrameworkElement

#Region "Fields"
    ''' <summary>
    ''' View model found through the "utlvm" resource key; it is the source object of every binding
    ''' set in SetupBindings.
    ''' </summary>
    Private ReadOnly vm As utlive_ViewModel

    ''' <summary>
    ''' Owns the visuals produced by DrawGraphBase; after a redraw it holds exactly one
    ''' DrawingVisual, and VisualChildrenCount and GetVisualChild read from it so WPF can render it.
    ''' </summary>
    Private ReadOnly visualChildren As VisualCollection

#End Region

    Public Sub New()
        visualChildren = New VisualCollection(Me)

        ' FindResource searches the element and application resources and throws if the key is
        ' absent, so the resource must exist before this control is constructed; vm is assigned
        ' before SetupBindings because every binding uses it as its source.
        vm = DirectCast(FindResource("utlvm"), utlive_ViewModel)
        SetupBindings()
    End Sub

#Region "External Properties and Commands"

    Public Shared ReadOnly vBrushesProperty As DependencyProperty = DependencyProperty.Register("vBrushes", GetType(DataContainers.drawing_objects.DrawingBrushes), GetType(GraphBase))
    Public Shared ReadOnly vPensProperty As DependencyProperty = DependencyProperty.Register("vPens", GetType(DataContainers.drawing_objects.DrawingPens), GetType(GraphBase))
    Public Shared ReadOnly graphModeProperty As DependencyProperty = DependencyProperty.Register("graphMode", GetType(DataContainers.GraphType), GetType(GraphBase))
    Public Shared ReadOnly dataModeProperty As DependencyProperty = DependencyProperty.Register("dataMode", GetType(DataContainers.DataType), GetType(GraphBase))
    Public Shared ReadOnly StatsProperty As DependencyProperty = DependencyProperty.Register("Stats", GetType(DataContainers.visualization.statistics.complete_statistics), GetType(GraphBase))
    Public Shared ReadOnly VarsProperty As DependencyProperty = DependencyProperty.Register("Vars", GetType(DataContainers.UI.variables), GetType(GraphBase))
    ''' <summary>
    ''' Only this property has a change callback, and WPF calls it only when the effective value
    ''' differs, so the source must change the integer (e.g. 4 to 5) to force a redraw; writing the
    ''' same value again does nothing.
    ''' </summary>
    Public Shared ReadOnly updateTriggerProperty As DependencyProperty = DependencyProperty.Register("updateTrigger", GetType(Integer), GetType(GraphBase), New FrameworkPropertyMetadata(AddressOf updateTriggerProperty_Changed))
    Public Shared ReadOnly isUpdatingProperty As DependencyProperty = DependencyProperty.Register("isUpdating", GetType(Boolean), GetType(GraphBase))
    Public Shared ReadOnly MinGraphProperty As DependencyProperty = DependencyProperty.Register("MinGraph", GetType(Integer), GetType(GraphBase), New PropertyMetadata(0))
    Public Shared ReadOnly MaxGraphProperty As DependencyProperty = DependencyProperty.Register("MaxGraph", GetType(Integer), GetType(GraphBase), New PropertyMetadata(10))
    Public Shared ReadOnly GraphIntervalProperty As DependencyProperty = DependencyProperty.Register("GraphInterval", GetType(Integer), GetType(GraphBase), New PropertyMetadata(2))

    Public Property vBrushes() As DataContainers.drawing_objects.DrawingBrushes
        Get
            Return DirectCast(GetValue(vBrushesProperty), DataContainers.drawing_objects.DrawingBrushes)
        End Get
        Set
            SetValue(vBrushesProperty, Value)
        End Set
    End Property
    Public Property vPens() As DataContainers.drawing_objects.DrawingPens
        Get
            Return DirectCast(GetValue(vPensProperty), DataContainers.drawing_objects.DrawingPens)
        End Get
        Set
            SetValue(vPensProperty, Value)
        End Set
    End Property
    ''' <summary>
    ''' Specifies the type of graph to be rendered.
    ''' </summary>
    Public Property graphMode() As DataContainers.GraphType
        Get
            Return CInt(GetValue(graphModeProperty))
        End Get
        Set
            SetValue(graphModeProperty, Value)
        End Set
    End Property
    Public Property dataMode() As DataContainers.DataType
        Get
            Return CInt(GetValue(dataModeProperty))
        End Get
        Set
            SetValue(dataModeProperty, Value)
        End Set
    End Property
    Public Property Stats() As DataContainers.visualization.statistics.complete_statistics
        Get
            Return CType(GetValue(StatsProperty), DataContainers.visualization.statistics.complete_statistics)
        End Get
        Set
            SetValue(StatsProperty, Value)
        End Set
    End Property
    Public Property Vars() As DataContainers.UI.variables
        Get
            Return DirectCast(GetValue(VarsProperty), DataContainers.UI.variables)
        End Get
        Set
            SetValue(VarsProperty, Value)
        End Set
    End Property
    ''' <summary>
    ''' triggers a redraw command to the GraphBase
    ''' </summary>
    Public Property updateTrigger() As Integer
        Get
            Return CInt(GetValue(updateTriggerProperty))
        End Get
        Set
            SetValue(updateTriggerProperty, Value)
        End Set
    End Property
    Private Shared Sub updateTriggerProperty_Changed(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ' The shared callback receives whichever DependencyObject changed, so it is cast back
        ' before redrawing that instance.
        Dim graph = TryCast(obj, GraphBase)
        If graph IsNot Nothing Then
            graph.DrawGraphBase()
        End If
    End Sub
    ''' <summary>
    ''' sets a flag indicating if the VisualizationVehicle is updating (locking the draw queue)
    ''' </summary>
    Public Property isUpdating() As Boolean
        Get
            Return CBool(GetValue(isUpdatingProperty))
        End Get
        Set
            SetValue(isUpdatingProperty, Value)
        End Set
    End Property
    Public Property MinGraph() As Integer
        Get
            Return CInt(GetValue(MinGraphProperty))
        End Get
        Set
            SetValue(MinGraphProperty, Value)
        End Set
    End Property
    Public Property MaxGraph() As Integer
        Get
            Return CInt(GetValue(MaxGraphProperty))
        End Get
        Set
            SetValue(MaxGraphProperty, Value)
        End Set
    End Property
    Public Property GraphInterval() As Integer
        Get
            Return CInt(GetValue(GraphIntervalProperty))
        End Get
        Set
            SetValue(GraphIntervalProperty, Value)
        End Set
    End Property

#End Region


#Region "Overrides"
    ''' <summary>
    ''' Filled in by OnRenderSizeChanged from the first layout in which both dimensions are
    ''' non-zero.
    ''' </summary>
    Private _originalSize As Size

    Protected Overrides ReadOnly Property VisualChildrenCount As Integer
        Get
            Return visualChildren.Count
        End Get

    End Property

    ''' <summary>
    ''' Works with VisualChildrenCount because WPF reaches a FrameworkElement's own visuals only
    ''' through these two overrides; the indices follow visualChildren.
    ''' </summary>
    Protected Overrides Function GetVisualChild(index As Integer) As Visual
        If index < 0 OrElse index >= visualChildren.Count Then
            Throw New System.ArgumentOutOfRangeException("index")
        End If
        Return visualChildren(index)
    End Function
    Protected Overrides Sub OnRenderSizeChanged(ByVal sizeInfo As SizeChangedInfo)
        ' Or does not short-circuit, and the size is re-captured while either stored dimension is
        ' still zero, so a first layout of 0×200 followed by 300×200 stores 300×200.
        If (_originalSize.Width = 0) Or (_originalSize.Height = 0) Then
            _originalSize.Width = Me.ActualWidth
            _originalSize.Height = Me.ActualHeight
        End If
        ' Every coordinate in the drawing functions is derived from ActualWidth and ActualHeight,
        ' so each resize must rebuild the chart.
        DrawGraphBase()
        MyBase.OnRenderSizeChanged(sizeInfo)
    End Sub


#End Region


#Region "Functions"


    ''' <summary>
    ''' Stats values flow one way from the view model into the control. Brushes and pens are
    ''' two-way, so a value set on the control is written back to var. Vars uses the default mode,
    ''' which for these registrations without metadata flags is one-way.
    ''' </summary>
    Private Sub SetupBindings()
        SetSingleBinding(vm, "stats.graphMode", GraphBase.graphModeProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "stats.dataMode", GraphBase.dataModeProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "stats.graphMax", GraphBase.MaxGraphProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "stats.graphMin", GraphBase.MinGraphProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "stats.graphInterval", GraphBase.GraphIntervalProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "stats.stats", GraphBase.StatsProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "stats.statsUpdated", GraphBase.updateTriggerProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "stats.isUpdating", GraphBase.isUpdatingProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "var.utlBrushes", GraphBase.vBrushesProperty, BindingMode.TwoWay)
        SetSingleBinding(vm, "var.utlPens", GraphBase.vPensProperty, BindingMode.TwoWay)
        SetSingleBinding(vm, "var", GraphBase.VarsProperty, BindingMode.Default)
    End Sub
    ''' <summary>
    ''' Binds dp on this element to bindingPath relative to ViewModel; UpdateSourceTrigger matters
    ''' only for the two-way bindings, which push back as soon as the target value changes.
    ''' </summary>
    Private Sub SetSingleBinding(ByVal ViewModel As utlive_ViewModel, ByVal bindingPath As String, ByVal dp As DependencyProperty, ByVal mode As BindingMode)
        Dim b As New Binding() With {
            .Source = ViewModel,
            .Path = New PropertyPath(bindingPath),
            .Mode = mode,
            .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
        }
        BindingOperations.SetBinding(Me, dp, b)
    End Sub

#End Region

#Region "Drawing"

    ''' <summary>
    ''' The new visual is built before the old one is cleared. While isUpdating is True nothing is
    ''' touched, and the previous drawing stays on screen. For any graphMode other than
    ''' HourlyFlights, an empty DrawingVisual replaces the old one and blanks the control.
    ''' </summary>
    Public Sub DrawGraphBase()
        Dim drawing As New DrawingVisual()

        If isUpdating = False Then
            If graphMode = DataContainers.GraphType.HourlyFlights Then
                ' The framework is added before the legend, so the legend renders on top wherever
                ' the two overlap.
                drawing.Children.Add(DrawFlightsHourlyFramework())
                drawing.Children.Add(DrawFlightsHourlyLegend())
            End If

            visualChildren.Clear()
            If drawing IsNot Nothing Then
                visualChildren.Add(drawing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' internal function to draw the framework of the hourly flights visualization
    ''' </summary>
    Private Function DrawFlightsHourlyFramework() As DrawingVisual

        ' Fixed margins place the Y axis at x=50 from y=20 to ActualHeight-40, and the X axis at
        ' y=ActualHeight-50 from x=40 to ActualWidth-10, so each axis overhangs the other by 10.
        ' vPens, vBrushes and Vars must already hold bound values, since their members are read
        ' without checks.
        Dim drawing As New DrawingVisual
        Dim bottom As Double = Me.ActualHeight - 50
        Dim leftEnd As Double = Me.ActualHeight - 40
        Dim rightEnd As Double = Me.ActualWidth - 10


        Using dc As DrawingContext = drawing.RenderOpen()

            'Y Axis
            dc.DrawLine(vPens.stats.AxisLines, New Point(50, 20), New Point(50, leftEnd))

            'X Axis
            dc.DrawLine(vPens.stats.AxisLines, New Point(40, bottom), New Point(rightEnd, bottom))

            Dim fontSize As Double = 10


            'draw y-axis ticks

            Dim dY As Double
            ' Five ticks divide the height between the X axis and y=30; e.g. ActualHeight 380
            ' gives bottom 330 and dY 60, so the ticks fall at 270, 210, 150, 90 and 30, and the
            ' top tick is at y=30 whatever the height.
            dY = (ActualHeight - 80) / 5
            Dim value As Integer
            ' Labels start one interval above MinGraph and step by GraphInterval, so the defaults
            ' 0 and 2 give 2, 4, 6, 8, 10, with no label at the origin.
            value = MinGraph + GraphInterval

            For i = 1 To 5
                Dim vDrawY As Double = bottom - (dY * i)
                dc.DrawLine(vPens.stats.AxisTicks, New Point(42, vDrawY), New Point(50, vDrawY))
                Dim labelText As String = value.ToString("N0")
                Dim outputLabel = New FormattedText(labelText, CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, Vars.NormalTypeFace, fontSize, vBrushes.stats.text_light)
                Dim labelHeight = outputLabel.Height
                Dim labelWidth = outputLabel.WidthIncludingTrailingWhitespace
                ' Right-aligns each label to x=40, just left of the tick, and centres it
                ' vertically on the tick.
                dc.DrawText(outputLabel, New Point(40 - labelWidth, vDrawY - labelHeight / 2))
                value = value + GraphInterval
            Next

        End Using

        Return drawing
    End Function

    ''' <summary>
    ''' internal function to draw the legend
    ''' </summary>
    Private Function DrawFlightsHourlyLegend() As DrawingVisual

        Dim dvLegend As New DrawingVisual
        Dim areaHeight = Me.ActualHeight
        Dim areaWidth = Me.ActualWidth
        ' The legend row lies at y=ActualHeight-13. The domestic swatch sits at x=50 with its
        ' label from x=70. The international swatch sits at ActualWidth-20 with its label ending
        ' at ActualWidth-40, so the two entries mirror each other.
        Dim legendTopLeft As New Point(0, areaHeight - 25)
        Dim domesticPoint As Point = New Point(legendTopLeft.X + 50, legendTopLeft.Y + 12)
        Dim internationalPoint As Point = New Point(areaWidth - 20, legendTopLeft.Y + 12)

        Dim domesticTextFormatted = New FormattedText("domestic", CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, Vars.ItalicTypeFace, 12, vBrushes.stats.text_light)
        Dim internationalTextFormatted = New FormattedText("international", CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, Vars.ItalicTypeFace, 12, vBrushes.stats.text_light)

        Dim domesticTextHeight = domesticTextFormatted.Height
        Dim internationalTextHeight = internationalTextFormatted.Height
        Dim internationalTextWidth = internationalTextFormatted.WidthIncludingTrailingWhitespace
        Dim domesticTextPoint As New Point(domesticPoint.X + 20, domesticPoint.Y - (domesticTextHeight / 2))
        ' Subtracting the measured width right-aligns the text; its Y comes from domesticPoint,
        ' which has the same Y as internationalPoint.
        Dim internationalTextPoint As New Point(internationalPoint.X - 20 - internationalTextWidth, domesticPoint.Y - (internationalTextHeight / 2))
        Using dc As DrawingContext = dvLegend.RenderOpen()
            'draw domestic color swatch

            dc.DrawEllipse(vBrushes.stats.green_dark, vPens.stats.Green20, domesticPoint, 5, 5)
            ' Draws a stub from the circle's edge (radius 5) out to 13 units from the centre; the
            ' international swatch mirrors it to the left.
            dc.DrawLine(vPens.stats.Green20, New Point(domesticPoint.X + 5, domesticPoint.Y), New Point(domesticPoint.X + 13, domesticPoint.Y))

            'draw international color swatch
            dc.DrawEllipse(vBrushes.stats.blue_dark, vPens.stats.Blue20, internationalPoint, 5, 5)
            dc.DrawLine(vPens.stats.Blue20, New Point(internationalPoint.X - 13, internationalPoint.Y), New Point(internationalPoint.X - 5, internationalPoint.Y))

            'types
            dc.DrawText(domesticTextFormatted, domesticTextPoint)
            dc.DrawText(internationalTextFormatted, internationalTextPoint)

            'title
            Dim titleText = "Hourly Flight Totals"
            Dim titleFormatted = New FormattedText(titleText, CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, Vars.SemiBoldTypeFace, 16, New SolidColorBrush(System.Windows.Media.Color.FromRgb(254, 251, 255)))
            Dim titleWidth = titleFormatted.WidthIncludingTrailingWhitespace
            ' Centres the title over the span from the Y axis (x=50) to the right margin
            ' (ActualWidth-20); e.g. width 470 gives a centre of 250, so a 120-wide title starts
            ' at x=190 on the top edge.
            Dim dvLegendCentreX = 50 + ((ActualWidth - 20 - 50) / 2)

            Dim startPointX = dvLegendCentreX - (titleWidth / 2)
            Dim startpoint As New Point(startPointX, 0)

            dc.DrawText(titleFormatted, startpoint)

        End Using
        Return dvLegend

    End Function
#End Region

End Class
End Namespace
