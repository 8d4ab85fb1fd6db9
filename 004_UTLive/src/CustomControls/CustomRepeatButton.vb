' Repeat button that shifts itself by the width of its label. Each render measures a placeholder
' string as wide as CurrentValue's digits plus ValueAbbreviation, then sets a negative right
' margin of half that width. Both properties are registered with AffectsRender, so changing either
' one runs this measuring again.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace CustomControls
Public Class CustomRepeatButton
    Inherits Primitives.RepeatButton

    ' Fields
    Private NormalTypeFace As Typeface

    ' Dependency Properties
    ' Current Value of the Button
    Public Shared CurrentValueProperty As DependencyProperty = DependencyProperty.Register(
        "CurrentValue", GetType(Integer), GetType(CustomRepeatButton),
        New FrameworkPropertyMetadata(5, FrameworkPropertyMetadataOptions.AffectsRender))
    ' Value Abbreviation
    Public Shared ValueAbbreviationProperty As DependencyProperty = DependencyProperty.Register(
         "ValueAbbreviation", GetType(String), GetType(CustomRepeatButton),
         New FrameworkPropertyMetadata(String.Empty, FrameworkPropertyMetadataOptions.AffectsRender))

    ' Getters/Setters
    Public Property CurrentValue() As Integer
        Get
            Return CInt(GetValue(CurrentValueProperty))
        End Get
        Set(ByVal value As Integer)
            SetValue(CurrentValueProperty, value)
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

    ' Constructor
    Public Sub New()
        MyBase.New()
        ' Text is always measured in this fixed Segoe UI face at size 12, not in the button's own
        ' font settings.
        NormalTypeFace = New Typeface(New FontFamily("Segoe UI"), FontStyles.Normal, FontWeights.Normal, FontStretches.Normal)
    End Sub

    Protected Overrides Sub OnRender(ByVal drawingContext As System.Windows.Media.DrawingContext)

        Dim TextFMT As FormattedText
        Dim mTextWidth As Double
        Dim mThickness As Thickness
        Dim textSize, xtextSize As Integer

        Dim strCV As String = "0"
        textSize = CurrentValue
        ' Zeros stand in for the digits, so the width depends only on the digit count; values
        ' below 0 or above 99999 fall to Case Else and keep the single "0".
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
        TextFMT = New FormattedText(strCV,
                                    Globalization.CultureInfo.CurrentCulture,
                                    FlowDirection.LeftToRight, NormalTypeFace,
                                    12, Brushes.Black)

        ' Example: CurrentValue 42 with abbreviation "ms" measures "00ms"; if that is 31.7 wide,
        ' Fix gives 31 and the right margin becomes -15.5.
        xtextSize = CInt(Fix(TextFMT.WidthIncludingTrailingWhitespace))
        mTextWidth = -(xtextSize / 2)

        ' Set Margin So as textbox location don't change
        mThickness = New Thickness(0, 0, mTextWidth, 0)

        ' Margin is a layout property, so a new value set here starts a fresh layout pass after
        ' this render.
        Margin = mThickness


        ' Render 
        MyBase.OnRender(drawingContext)
    End Sub
End Class
End Namespace
