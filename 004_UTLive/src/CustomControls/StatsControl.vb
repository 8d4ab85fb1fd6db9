' Draws a statistics panel as a custom WPF element made of five rows, each pairing an icon with
' text. The layout depends on dataMode (Airport, Domestic or Airline). All data comes through
' dependency properties bound to the "utlvm" view model resource. The panel is rebuilt into a
' visual collection when the control is resized or when updateTrigger changes. Font sizes and
' positions are scaled by the ratio of the current size to the size first measured.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Imaging
Imports System.Windows.Shapes
Imports DataContainers
Imports DataContainers.drawing_objects
Imports DataContainers.UI
Imports DataContainers.visualization.statistics
Imports UTLive.Code.Database
Namespace CustomControls
''' <summary>
''' Rebuilds its child visuals on demand instead of using a template, so WPF only sees them through
''' the VisualChildrenCount and GetVisualChild overrides.
''' </summary>
Public Class StatsControl
    Inherits System.Windows.FrameworkElement

    ''' <summary>
    ''' Size captured once, at the first moment both dimensions are non-zero. Every later width or
    ''' height ratio divides by it, so while it is 0 no drawing happens.
    ''' </summary>
    Private _myOriginalSize As Size

    '== Make the control's base class inherit its Background ==
    Public Shared ReadOnly BackgroundProperty As DependencyProperty = Panel.BackgroundProperty.AddOwner(GetType(StatsControl), New PropertyMetadata(Brushes.Transparent))

    '== Control variables ===
    Private ReadOnly visualChildren As Media.VisualCollection ' collection of child visuals
    ''' <summary>
    ''' Resolved once in the constructor and used only as the binding source.
    ''' </summary>
    Private ReadOnly vm As utlive_ViewModel

    ''' <summary>
    ''' Written by DrawStatistics and resizeFonts, then read by the Draw helpers while the children
    ''' are built.
    ''' </summary>
    Private headerFontSize As Double
    Private labelFontSize As Double
    Private valueFontSize As Double

    '== Create the viewmodel dependencies - NB Dependency Objects don't become null and need default values set
    ' Statistics Control
    Public Shared ReadOnly dataModeProperty As DependencyProperty = DependencyProperty.Register("dataMode", GetType(DataType), GetType(StatsControl), New FrameworkPropertyMetadata(DataType.Domestic))
    ''' <summary>
    ''' Bound in SetupBindings but not read anywhere in this control's drawing.
    ''' </summary>
    Public Shared ReadOnly mapModeProperty As DependencyProperty = DependencyProperty.Register("mapMode", GetType(MapType), GetType(StatsControl), New FrameworkPropertyMetadata(MapType.FourSectors))

    ''' <summary>
    ''' Default code "XXX" matches the substitute DrawFlag uses for an empty code, so Flags\XXX.png
    ''' is loaded when no country is chosen.
    ''' </summary>
    Public Shared ReadOnly SelectedCountryProperty As DependencyProperty = DependencyProperty.Register("SelectedCountry", GetType(SelectedCountryData), GetType(StatsControl), New FrameworkPropertyMetadata(New SelectedCountryData With {.Code = "XXX"}))
    Public Shared ReadOnly SelectedAirportProperty As DependencyProperty = DependencyProperty.Register("SelectedAirport", GetType(StatisticsAirport), GetType(StatsControl))

    Public Shared ReadOnly StatsProperty As DependencyProperty = DependencyProperty.Register("Stats", GetType(complete_statistics), GetType(StatsControl))
    Public Shared ReadOnly StatLabelsProperty As DependencyProperty = DependencyProperty.Register("StatLabels", GetType(Labels), GetType(StatsControl))

    ''' <summary>
    ''' Bound TwoWay, so a value set on the control is pushed back to the view model.
    ''' </summary>
    Public Shared ReadOnly vBrushesProperty As DependencyProperty = DependencyProperty.Register("vBrushes", GetType(drawing_objects.DrawingBrushes), GetType(StatsControl))
    Public Shared ReadOnly vPensProperty As DependencyProperty = DependencyProperty.Register("vPens", GetType(drawing_objects.DrawingPens), GetType(StatsControl))

    Public Shared ReadOnly VarsProperty As DependencyProperty = DependencyProperty.Register("Vars", GetType(variables), GetType(StatsControl))

    '== Current UI Language
    Public Shared ReadOnly curLangProperty As DependencyProperty = DependencyProperty.Register("curLang", GetType(language_settings), GetType(StatsControl), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsRender))

    ''' <summary>
    ''' Only the change matters: each new value runs updateTriggerProperty_Changed, which redraws,
    ''' so the view model bumps this number to request a repaint.
    ''' </summary>
    Public Shared ReadOnly updateTriggerProperty As DependencyProperty = DependencyProperty.Register("updateTrigger", GetType(Integer), GetType(StatsControl), New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf updateTriggerProperty_Changed)))
    ''' <summary>
    ''' While True, DrawStatistics leaves the existing children untouched. Clearing it does not
    ''' redraw by itself; a later trigger or resize does.
    ''' </summary>
    Public Shared ReadOnly isUpdatingProperty As DependencyProperty = DependencyProperty.Register("isUpdating", GetType(Boolean), GetType(StatsControl))

    ''' <summary>
    ''' The collection must exist before any redraw, because bindings set up here can fire
    ''' updateTrigger and call DrawStatistics.
    ''' </summary>
    Public Sub New()
        visualChildren = New Media.VisualCollection(Me)

        ' FindResource throws if the key cannot be reached from this element's lookup at
        ' construction time.
        vm = DirectCast(FindResource("utlvm"), utlive_ViewModel)
        SetupBindings()
    End Sub

    '== Draw the background ==
    Protected Overrides Sub OnRender(dc As Media.DrawingContext)
        ' Paints only the background. Icons and text are separate child visuals drawn above it.
        dc.DrawRectangle(Background, Nothing, New Rect(RenderSize))
    End Sub

    Protected Overrides ReadOnly Property VisualChildrenCount As Integer
        Get
            Return visualChildren.Count
        End Get
    End Property

    Protected Overrides Function GetVisualChild(index As Integer) As Media.Visual
        ' WPF calls this with indexes below VisualChildrenCount; other indexes throw.
        If index < 0 OrElse index >= visualChildren.Count Then Throw New ArgumentOutOfRangeException(NameOf(index))
        Return visualChildren(index)
    End Function

    ''' <summary>
    ''' Redraw comes before the base call, so children are rebuilt at the new ActualWidth and
    ''' ActualHeight.
    ''' </summary>
    Protected Overrides Sub OnRenderSizeChanged(sizeInfo As SizeChangedInfo)
        DrawStatistics()
        MyBase.OnRenderSizeChanged(sizeInfo)
    End Sub

    ''' <summary>
    ''' Paths are relative to the view model, e.g. "stats.dataMode" reads vm.stats.dataMode. The
    ''' statsUpdated and isUpdating bindings drive redraws.
    ''' </summary>
    Private Sub SetupBindings()
        SetSingleBinding(vm, "stats.dataMode", dataModeProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "stats.mapMode", mapModeProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "stats.selectedCountry", SelectedCountryProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "stats.stats", StatsProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "stats.statLabels", StatLabelsProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "stats.selectedAirport", SelectedAirportProperty, BindingMode.OneWay)

        SetSingleBinding(vm, "stats.statsUpdated", updateTriggerProperty, BindingMode.OneWay)
        SetSingleBinding(vm, "stats.isUpdating", isUpdatingProperty, BindingMode.OneWay)

        SetSingleBinding(vm, "var.utlBrushes", vBrushesProperty, BindingMode.TwoWay)
        SetSingleBinding(vm, "var.utlPens", vPensProperty, BindingMode.TwoWay)
        SetSingleBinding(vm, "var", VarsProperty, BindingMode.Default)
        SetSingleBinding(vm, "ui.curLang", curLangProperty, BindingMode.OneWay)

    End Sub

    ''' <summary>
    ''' UpdateSourceTrigger only has an effect for TwoWay bindings such as the brushes and pens;
    ''' OneWay bindings ignore it.
    ''' </summary>
    Private Sub SetSingleBinding(ViewModel As utlive_ViewModel, bindingPath As String, dp As DependencyProperty, mode As BindingMode)
        Dim b = New Binding
        b.Source = ViewModel
        b.Path = New PropertyPath(bindingPath)
        b.Mode = mode
        b.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
        BindingOperations.SetBinding(Me, dp, b)
    End Sub

    ''' <summary>
    ''' Records the first laid-out size, unless DrawStatistics already captured one from an earlier
    ''' resize.
    ''' </summary>
    Private Sub StatsControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If (_myOriginalSize.Width = 0 Or _myOriginalSize.Height = 0) Then
            _myOriginalSize.Width = ActualWidth
            _myOriginalSize.Height = ActualHeight
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds every child visual from scratch, so a redraw never leaves stale rows behind.
    ''' </summary>
    Private Sub DrawStatistics()
        ' The same capture as in Loaded, because a resize can arrive first. The first call with a
        ' real size becomes the reference, which makes t equal 1 on that draw.
        If (_myOriginalSize.Width = 0 Or _myOriginalSize.Height = 0) Then
            _myOriginalSize.Width = ActualWidth
            _myOriginalSize.Height = ActualHeight
        End If

        ' Only draw the statistics if the control has a width and height greater than zero and if we aren't updating the values
        If _myOriginalSize.Width > 0 And _myOriginalSize.Height > 0 And isUpdating = False Then

            ' Worked example: reference width 300 and ActualWidth 450 give t = 1.5. That yields
            ' header 21.3, label 16.5 and value 25.95 points, wid 60 and h 105.
            Dim t As Double
            Dim h As Double
            t = ActualWidth / _myOriginalSize.Width
            '== local header size from the width
            headerFontSize = 14.2 * t
            labelFontSize = 11.0 * t
            valueFontSize = 17.3 * t

            Dim wid As Double = 40 * t

            ' Keeps a 70:40 ratio, used as the flag image's width-to-height, with wid as its
            ' height.
            h = wid * 70.0 / 40.0

            ' Clears before the Select, so a dataMode value outside the three cases leaves the
            ' control empty.
            visualChildren.Clear()
            Select Case dataMode
                Case DataType.Airport
                    ' Rows sit at unscaled y offsets 0, 45, 90, 135 and 180. The helpers scale
                    ' them by the height ratio. The icon min/max pair chooses which numbered path
                    ' resources are layered.
                    visualChildren.Add(DrawStatsIcon("statsIcons.Airport.", 0, 1, 5, 0))
                    visualChildren.Add(DrawStatsIcon("statsIcons.Domestic.", 0, 1, 5, 45))
                    visualChildren.Add(DrawStatsIcon("statsIcons.International.", 0, 1, 5, 90))
                    visualChildren.Add(DrawStatsIcon("statsIcons.Airline.", 0, 5, 5, 135))
                    visualChildren.Add(DrawStatsIcon("statsIcons.Airframe.", 0, 1, 5, 180))
                    ' In Airport mode the top row text is the airport code in bold, followed by
                    ' its name as the smaller header and the location as the label.
                    visualChildren.Add(DrawInformation(0, 55, StatLabels.AirportCode, StatLabels.AirportName, StatLabels.AirportLocation))
                    visualChildren.Add(DrawInformation(45, 55, StatLabels.DomesticValue, StatLabels.DomesticHeader, StatLabels.DomesticLabel))
                    visualChildren.Add(DrawInformation(90, 55, StatLabels.InternationalValue, StatLabels.InternationalHeader, StatLabels.InternationalLabel))
                    visualChildren.Add(DrawInformation(135, 55, StatLabels.AirlineValue, StatLabels.AirlineHeader, StatLabels.AirlineLabel))
                    visualChildren.Add(DrawInformation(180, 55, StatLabels.AirframeValue, StatLabels.AirframeHeader, StatLabels.AirframeLabel))
                ' Domestic mode puts a country flag and a title block in the top row instead of an
                ' icon and DrawInformation.
                Case DataType.Domestic
                    visualChildren.Add(DrawFlag(h, wid))
                    visualChildren.Add(DrawStatsIcon("statsIcons.Domestic.", 0, 1, 5, 45))
                    visualChildren.Add(DrawStatsIcon("statsIcons.International.", 0, 1, 5, 90))
                    visualChildren.Add(DrawStatsIcon("statsIcons.Airport.", 0, 1, 5, 135))
                    visualChildren.Add(DrawStatsIcon("statsIcons.Airline.", 0, 5, 5, 180))
                    visualChildren.Add(DrawHeaderInformation())
                    visualChildren.Add(DrawInformation(45, 55, StatLabels.DomesticValue, StatLabels.DomesticHeader, StatLabels.DomesticLabel))
                    visualChildren.Add(DrawInformation(90, 55, StatLabels.InternationalValue, StatLabels.InternationalHeader, StatLabels.InternationalLabel))
                    visualChildren.Add(DrawInformation(135, 55, StatLabels.AirportValue, StatLabels.AirportHeader, StatLabels.AirportLabel))
                    visualChildren.Add(DrawInformation(180, 55, StatLabels.AirlineValue, StatLabels.AirlineHeader, StatLabels.AirlineLabel))
                Case DataType.Airline
                    visualChildren.Add(DrawStatsIcon("statsIcons.Airline.", 0, 5, 5, 0))
                    visualChildren.Add(DrawStatsIcon("statsIcons.Domestic.", 0, 1, 5, 45))
                    visualChildren.Add(DrawStatsIcon("statsIcons.International.", 0, 1, 5, 90))
                    visualChildren.Add(DrawStatsIcon("statsIcons.Airport.", 0, 1, 5, 135))
                    visualChildren.Add(DrawStatsIcon("statsIcons.Airframe.", 0, 1, 5, 180))
                    visualChildren.Add(DrawInformation(0, 55, StatLabels.AirlineValue, StatLabels.AirlineHeader, StatLabels.AirlineLabel))
                    visualChildren.Add(DrawInformation(45, 55, StatLabels.DomesticValue, StatLabels.DomesticHeader, StatLabels.DomesticLabel))
                    visualChildren.Add(DrawInformation(90, 55, StatLabels.InternationalValue, StatLabels.InternationalHeader, StatLabels.InternationalLabel))
                    visualChildren.Add(DrawInformation(135, 55, StatLabels.AirportValue, StatLabels.AirportHeader, StatLabels.AirportLabel))
                    visualChildren.Add(DrawInformation(180, 55, StatLabels.AirframeValue, StatLabels.AirframeHeader, StatLabels.AirframeLabel))
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Builds the Domestic top-row text: a bold title above a percentage line. It is drawn at x =
    ''' 80t with no translate transform, so it shares the flag's row.
    ''' </summary>
    Private Function DrawHeaderInformation() As DrawingVisual
        Dim vis As New DrawingVisual
        Dim tHeader As FormattedTextObject
        Dim infHeader As String
        Dim tValue As FormattedTextObject
        Dim t As Double
        t = ActualWidth / _myOriginalSize.Width

        ' determine total height
        Dim tH As Double
        tHeader = New FormattedTextObject(StatLabels.TitleLabel, Vars.BoldTypeFace, headerFontSize, vBrushes.stats.text_dark)
        infHeader = StatLabels.PctValue & " " & StatLabels.PctLabel
        tValue = New FormattedTextObject(infHeader, Vars.SemiBoldTypeFace, labelFontSize, vBrushes.stats.text_dark)

        ' InStr is 1-based, so for "45% ..." p is 3 and p - 1 is the zero-based index of the
        ' percent sign. With no percent sign p stays 0 and the calls below cover the whole text.
        Dim p = InStr(tValue.Text, "%", CompareMethod.Text)
        If p > 0 Then
            tValue.SetFontSize(labelFontSize, p - 1, 1)

        End If

        tValue.SetFontSize(labelFontSize, p, tValue.Text.Length - p)
        tValue.SetFontWeight(FontWeights.Normal, p, tValue.Text.Length - p)

        ' Example: baselines of 13 and 11 give tH = 30. With t = 1, hTop = 20 - 15 = 5, so the
        ' two-line block is centred on y = 20t.
        tH = tHeader.Baseline + tValue.Baseline + 6
        Dim ll As Double = 80.0 * t
        Dim hTop As Double = 20.0 * t - tH / 2
        ' The second line starts 6 units below the title's bounding rectangle rather than its
        ' baseline.
        Dim lTop As Double = hTop + tHeader.GetBoundingRect.Height + 6
        Using dc As DrawingContext = vis.RenderOpen()
            dc.DrawText(tHeader, New Point(ll, hTop))
            dc.DrawText(tValue, New Point(ll, lTop))
        End Using

        Return vis
    End Function

    ''' <summary>
    ''' Draws one row's text: "value header" in bold on one line, then the label below. The visual
    ''' is drawn at the origin and moved into place by a transform.
    ''' </summary>
    Private Function DrawInformation(top As Double, left As Double, value As String, header As String, label As String) As DrawingVisual
        ' Null value and header become empty so the Length calls below work. A null value still
        ' yields a leading space in the joined text.
        If value Is Nothing Then value = ""
        If header Is Nothing Then header = ""
        Dim vis As New DrawingVisual
        Dim tValue As FormattedTextObject
        Dim tLabel As FormattedTextObject
        Dim tLen As Integer
        Dim hLen As Integer
        Dim infheader As String
        Dim t As Double
        t = ActualWidth / _myOriginalSize.Width
        Dim h As Double
        h = ActualHeight / _myOriginalSize.Height

        ' determine total height
        Dim tH As Double
        ' Example: value "12" and header "flights" give "12 flights". tLen = 2 and hLen = 7, so
        ' characters 3 to 9 ("flights") get the header size and semi-bold, while "12" keeps the
        ' value size.
        infheader = value & " " & header
        tValue = New FormattedTextObject(infheader, Vars.BoldTypeFace, valueFontSize, vBrushes.stats.text_dark)
        tLabel = New FormattedTextObject(label, Vars.NormalTypeFace, labelFontSize, vBrushes.stats.text_dark)
        tLen = value.Length
        hLen = header.Length
        tValue.SetFontSize(headerFontSize, tLen + 1, hLen)
        tValue.SetFontWeight(FontWeights.SemiBold, tLen + 1, hLen)
        tH = tValue.Baseline + tLabel.Baseline + 6
        ' Centres the two lines on y = 20t within the row, the same rule DrawHeaderInformation
        ' uses.
        Dim tTop As Double = 20.0 * t - tH / 2
        Dim lTop As Double = tTop + tValue.GetBoundingRect.Height + 6
        Using dc As DrawingContext = vis.RenderOpen()
            dc.DrawText(tValue, New Point(0, tTop))
            dc.DrawText(tLabel, New Point(0, lTop))
        End Using
        ' left uses the width ratio and top the height ratio. Example: top 90 with h = 1.2 places
        ' the row at y = 108, and left 55 with t = 1.5 at x = 82.5.
        vis.Transform = New TranslateTransform(left * t, top * h)

        Return vis
    End Function

    ''' <summary>
    ''' The image rectangle is the first argument wide and the second argument tall, offset 5 from
    ''' the left edge. DrawStatistics passes (70t, 40t).
    ''' </summary>
    Private Function DrawFlag(w As Double, h As Double) As DrawingVisual
        Dim vis As New DrawingVisual
        Dim ctry As String
        Dim nfname As String
        ' A null SelectedCountry throws here; the default metadata supplies an object with code
        ' "XXX".
        ctry = SelectedCountry.Code
        If ctry = String.Empty Then ctry = "XXX"
        ' The path is built from the image directory plus Flags\<code>.png and must be absolute
        ' for UriKind.Absolute to accept it.
        nfname = Vars.ImageDirectory & "\Flags\{0}.png"
        nfname = String.Format(nfname, ctry)
        Using dc As DrawingContext = vis.RenderOpen()
            Dim img As ImageSource = New BitmapImage(New Uri(nfname, UriKind.Absolute))
            RenderOptions.SetBitmapScalingMode(img, BitmapScalingMode.HighQuality)
            dc.DrawImage(img, New Rect(5, 0, w, h))
        End Using
        AddShadow(vis)
        Return vis
    End Function

    ''' <summary>
    ''' Layers the path resources named iconString &amp; min through iconString &amp; max, both
    ''' inclusive. "statsIcons.Airline." with 0 to 5 draws six parts, while the other icons draw
    ''' parts 0 and 1.
    ''' </summary>
    Private Function DrawStatsIcon(iconString As String, min As Integer, max As Integer, transX As Integer, transY As Integer) As DrawingVisual
        Dim vis As New DrawingVisual
        Dim icn As Path
        Dim s As String
        Using dc As DrawingContext = vis.RenderOpen()
            For i As Integer = min To max
                s = iconString & i.ToString
                ' FindResource throws when a numbered part is missing. Each resource must be a
                ' Path, since Data, Fill and Stroke are read from it.
                icn = FindResource(s)
                Dim gi As New GeometryDrawing() With {
                   .Geometry = icn.Data,
                   .Brush = icn.Fill,
                   .Pen = IIf(icn.StrokeThickness > 0, New Pen(icn.Stroke, icn.StrokeThickness), Nothing)
                }
                dc.DrawDrawing(gi)
            Next
        End Using
        Dim t As Double = ActualWidth / _myOriginalSize.Width
        Dim h As Double = ActualHeight / _myOriginalSize.Height

        ' The scale is applied before the translate, so the offset is not scaled a second time.
        ' Icons scale uniformly by the width ratio, and their y offset uses the height ratio, as
        ' DrawInformation does.
        Dim tg As New TransformGroup
        tg.Children.Add(New ScaleTransform(t, t))
        tg.Children.Add(New TranslateTransform(transX * t, transY * h))
        vis.Transform = tg

        AddShadow(vis)


        Return vis
    End Function

    Private Function DrawStatsAirport() As DrawingVisual
        Dim vscAirport As New DrawingVisual
        Return vscAirport
    End Function

    ''' <summary>
    ''' A zero depth puts the 4-unit blur evenly on all sides, giving a soft 40% black halo rather
    ''' than an offset shadow.
    ''' </summary>
    Private Sub AddShadow(ByRef dv As DrawingVisual)
        Dim ds As New DropShadowEffect
        ds.Color = Color.FromRgb(0, 0, 0)
        ds.ShadowDepth = 0
        ds.BlurRadius = 4
        ds.Opacity = 0.4
        ds.Direction = 0
        ds.RenderingBias = RenderingBias.Performance
        dv.Effect = ds
    End Sub

    ''' <summary>
    ''' Steps the label size down by 0.5 until all five labels fit, then scales header and value by
    ''' the same factor to keep them in proportion.
    ''' </summary>
    Public Sub resizeFonts()
        '== Labels - no smaller than 10 - resize to fit with each other
        Dim fs As Double = labelFontSize
        ' Example: starting at 16.5, if every label first fits at 13.5 the loop stops there and ch
        ' = 13.5 / 16.5, about 0.82. If none fit, the size ends at the last step reached, 10 in
        ' this case. A start below 10 skips the loop, so ch is 1.
        For n = labelFontSize To 10 Step -0.5
            If textFits(StatLabels.DomesticLabel, n) AndAlso
           textFits(StatLabels.InternationalLabel, n) AndAlso
           textFits(StatLabels.AirportLabel, n) AndAlso
           textFits(StatLabels.AirlineLabel, n) AndAlso
           textFits(StatLabels.AirframeLabel, n) Then
                labelFontSize = n
                Exit For
            Else
                labelFontSize = n
            End If
        Next

        Dim ch As Double = labelFontSize / fs
        headerFontSize = headerFontSize * ch
        valueFontSize = valueFontSize * ch
    End Sub

    ''' <summary>
    ''' A label fits when it can start at x = 55 and still end more than 5 units before the right
    ''' edge. With ActualWidth 300, the text must be narrower than 240.
    ''' </summary>
    Public Function textFits(txtInfo As String, sz As Double) As Boolean
        Dim txt = New FormattedTextObject(txtInfo, Vars.NormalTypeFace, sz, vBrushes.stats.text_light)
        If 55.0 + txt.wid < (ActualWidth - 5.0) Then Return True
        Return False
    End Function

    '== Current UI Language
    Public Property curLang As language_settings
        Get
            Return GetValue(curLangProperty)
        End Get
        Set(value As language_settings)
            SetValue(curLangProperty, value)
        End Set
    End Property

    Public Property vBrushes As DrawingBrushes
        Get
            Return GetValue(vBrushesProperty)
        End Get
        Set(value As DrawingBrushes)
            SetValue(vBrushesProperty, value)
        End Set
    End Property

    Public Property vPens As DrawingPens
        Get
            Return GetValue(vPensProperty)
        End Get
        Set(value As DrawingPens)
            SetValue(vPensProperty, value)
        End Set
    End Property

    Public Property Background As Brush
        Get
            Return GetValue(BackgroundProperty)
        End Get
        Set(value As Brush)
            SetValue(BackgroundProperty, value)
        End Set
    End Property

    Public Property dataMode As DataType
        Get
            Return GetValue(dataModeProperty)
        End Get
        Set(value As DataType)
            SetValue(dataModeProperty, value)
        End Set
    End Property

    Public Property mapMode As MapType
        Get
            Return GetValue(mapModeProperty)
        End Get
        Set(value As MapType)
            SetValue(mapModeProperty, value)
        End Set
    End Property

    Public Property SelectedCountry As SelectedCountryData
        Get
            Return GetValue(SelectedCountryProperty)
        End Get
        Set(value As SelectedCountryData)
            SetValue(SelectedCountryProperty, value)
        End Set
    End Property

    Public Property Stats As complete_statistics
        Get
            Return GetValue(StatsProperty)
        End Get
        Set(value As complete_statistics)
            SetValue(StatsProperty, value)
        End Set
    End Property

    Public Property StatLabels As Labels
        Get
            Return GetValue(StatLabelsProperty)
        End Get
        Set(value As Labels)
            SetValue(StatLabelsProperty, value)
        End Set
    End Property

    Public Property SelectedAirport As StatisticsAirport
        Get
            Return GetValue(SelectedAirportProperty)
        End Get
        Set(value As StatisticsAirport)
            SetValue(SelectedAirportProperty, value)
        End Set
    End Property

    Public Property Vars As variables
        Get
            Return GetValue(VarsProperty)
        End Get
        Set(value As variables)
            SetValue(VarsProperty, value)
        End Set
    End Property

    Public Property updateTrigger As Integer
        Get
            Return GetValue(updateTriggerProperty)
        End Get
        Set(value As Integer)
            SetValue(updateTriggerProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Static because it is registered in metadata. It redraws the instance whose trigger changed.
    ''' </summary>
    Private Shared Sub updateTriggerProperty_Changed(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim s As StatsControl = TryCast(obj, StatsControl)
        If s IsNot Nothing Then
            s.DrawStatistics()

        End If
    End Sub

    Public Property isUpdating As Boolean
        Get
            Return GetValue(isUpdatingProperty)
        End Get
        Set(value As Boolean)
            SetValue(isUpdatingProperty, value)
        End Set
    End Property
End Class
End Namespace
