' Tick bar that draws its own tick marks and leaves room for a label as wide as the current value.
' Each render counts the minor intervals between Minimum and Maximum and reserves width for a
' placeholder string built from CurrentValue's digit count and ValueAbbreviation. It spaces the
' ticks evenly across the rest, lengthens the end ticks and major ticks, and draws them under a
' guideline set for crisp pixels. IsReverse picks the edge the ticks grow from, and base TickBar
' rendering runs last.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Controls

Namespace CustomControls
''' <summary>
''' Tick Bar with Major and Minor Ticks and relative position number
''' </summary>
Public Class CustomTickBar
    Inherits Primitives.TickBar

    Private tickPen As Pen
    Private NormalTypeFace As Typeface
    Private _prevWidth As Integer

    Public Shared MajorTicksProperty As DependencyProperty = DependencyProperty.Register(
        "MajorTicks", GetType(Integer), GetType(CustomTickBar),
        New FrameworkPropertyMetadata(10, FrameworkPropertyMetadataOptions.AffectsRender))

    Public Shared MinorTicksProperty As DependencyProperty = DependencyProperty.Register(
        "MinorTicks", GetType(Integer), GetType(CustomTickBar),
        New FrameworkPropertyMetadata(5, FrameworkPropertyMetadataOptions.AffectsRender))

    Public Shared CurrentValueProperty As DependencyProperty = DependencyProperty.Register(
        "CurrentValue", GetType(Integer), GetType(CustomTickBar),
        New FrameworkPropertyMetadata(5, FrameworkPropertyMetadataOptions.AffectsRender))

    Public Shared IsReverseProperty As DependencyProperty = DependencyProperty.Register(
        "IsReverse", GetType(Boolean), GetType(CustomTickBar),
        New FrameworkPropertyMetadata(False, FrameworkPropertyMetadataOptions.AffectsRender))

    Public Shared ValueAbbreviationProperty As DependencyProperty = DependencyProperty.Register(
        "ValueAbbreviation", GetType(String), GetType(CustomTickBar),
        New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.AffectsRender))

    Public Property MajorTicks() As Integer
        Get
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
    Public Property CurrentValue() As Integer
        Get
            Return CInt(GetValue(CurrentValueProperty))
        End Get
        Set(ByVal value As Integer)
            SetValue(CurrentValueProperty, value)
        End Set
    End Property
    Public Property IsReverse() As Boolean
        Get
            Return CBool(GetValue(IsReverseProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsReverseProperty, value)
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

    Public Sub New()
        NormalTypeFace = New Typeface(New FontFamily("Segoe UI"), FontStyles.Normal, FontWeights.Normal, FontStretches.Normal)

        ' FindResource throws if this key cannot be resolved, and here it runs before the element
        ' has a parent, so the brush must be reachable from application-level resources.
        Dim tickBrush As SolidColorBrush = CType(FindResource("theme.SolidBrush.control.edge"), SolidColorBrush)
        tickPen = New Pen(tickBrush, 1)
        ' A frozen pen cannot be changed and skips change tracking, which suits one pen shared by
        ' every draw call.
        If tickPen.CanFreeze Then tickPen.Freeze()
    End Sub

    Protected Overrides Sub OnRender(ByVal dc As DrawingContext)
        Dim TickBarSize As New Size(ActualWidth, ActualHeight)

        ' The effective number of tick lines rendered is the interval count + 1.
        Dim y As Integer = CInt((Maximum - Minimum) \ MinorTicks + 1)
        ' Example: range 0 to 100 with MinorTicks 5 gives 100 \ 5 + 1 = 21, reduced to 20 because
        ' the range divides evenly; range 0 to 103 keeps 21. MinorTicks of 0 makes the integer
        ' division throw.
        If (Maximum - Minimum) Mod MinorTicks = 0 Then y -= 1

        ' With one interval or fewer, nothing custom is drawn.
        If y > 1 Then
            ' Get Text Size
            Dim strCV As String = "0"
            Dim textSize As Integer
            textSize = CurrentValue
            ' Zeros stand in for the digits, so the reserved width depends only on the digit
            ' count.
            Select Case textSize
                Case 0 To 9
                    strCV = "0"
                Case 10 To 99
                    strCV = "00"
                Case 100 To 999
                    strCV = "000"
                Case 1000 To 9999
                    strCV = "0000"
                Case 10000 To 99999
                    strCV = "00000"
                Case Else
                    ' Nada
            End Select
            strCV = strCV + ValueAbbreviation

            ' Get Text Size
            Dim TextFMT As New FormattedText(strCV,
                                             Globalization.CultureInfo.CurrentCulture,
                                             FlowDirection.LeftToRight, NormalTypeFace,
                                             12, Brushes.Black)

            Dim mTextWidth As Integer = CInt(Fix(TextFMT.WidthIncludingTrailingWhitespace))

            Dim halfPenWidth As Double = tickPen.Thickness/2

            Dim dg As New GuidelineSet()

            ' Allocate tick spacing
            ' (subtract an extra pixel, because we draw the first tick 1/2 pixel away from edge)
            Dim gap As Double = (TickBarSize.Width - 1 - IIf(mTextWidth < 10, 10, mTextWidth))/y
            Dim tickLength As Integer

            Dim indices As New List(Of Double)
            Dim points As New List(Of Point)

            ' The loop runs y + 1 times, one tick per interval boundary, with the first tick at
            ' half the label width.
            For i As Integer = 0 To y
                tickLength = 4

                Select Case i
                    Case 0, y
                        tickLength = 6
                    Case Else
                        ' Mark Major Ticks
                        If (Minimum + (i*MinorTicks)) Mod MajorTicks = 0 Then
                            tickLength = 6
                        Else
                            tickLength = 4
                        End If
                End Select

                ' Each point's Y holds the tick length rather than a position; the drawing loop
                ' turns it into coordinates.
                points.Add(New Point(mTextWidth/2 + (i*gap), tickLength))
                indices.Add(mTextWidth/2 + (i*gap))
            Next

            dg.GuidelinesY.Add(0)
            dg.GuidelinesY.Add(6)

            For Each index As Double In indices
                ' Offsetting by half the 1-pixel pen width centres each line on a pixel so it
                ' renders sharp.
                dg.GuidelinesX.Add(index + halfPenWidth)
            Next

            dc.PushGuidelineSet(dg)

            For Each tickPoint As Point In points
                ' Reversed ticks hang down from the top edge; otherwise they rise from y = 6, so
                ' short and long ticks share a baseline.
                If IsReverse Then
                    dc.DrawLine(tickPen, New Point(tickPoint.X, 0), New Point(tickPoint.X, tickPoint.Y))
                Else
                    dc.DrawLine(tickPen, New Point(tickPoint.X, 6 - tickPoint.Y), New Point(tickPoint.X, 6))
                End If
            Next

            dc.Pop()
        End If

        MyBase.OnRender(dc)
    End Sub
End Class
End Namespace
