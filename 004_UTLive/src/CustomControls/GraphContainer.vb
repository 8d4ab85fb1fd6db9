' Stacks every child over the panel's full area, so the children overlay one another, and clips
' drawing at its bounds.
Imports System.Windows
Imports System.Windows.Controls

Namespace CustomControls
Public Class GraphContainer
    Inherits Panel

    ''' <summary>
    ''' Claims all available space along a bounded axis and the largest child along an unbounded
    ''' one; e.g. 300×∞ with children 100×40 and 80×60 gives 300×60.
    ''' </summary>
    Protected Overrides Function MeasureOverride(availableSize As System.Windows.Size) As System.Windows.Size
        Dim maxSize As Size = New Size(0.0F, 0.0F)

        For Each child As UIElement In Children
            child.Measure(availableSize)
            maxSize.Width = Math.Max(maxSize.Width, child.DesiredSize.Width)
            maxSize.Height = Math.Max(maxSize.Height, child.DesiredSize.Height)
        Next

        maxSize.Width = If(Double.IsPositiveInfinity(availableSize.Width), maxSize.Width, availableSize.Width)
        maxSize.Height = If(Double.IsPositiveInfinity(availableSize.Height), maxSize.Height, availableSize.Height)

        Return maxSize
    End Function

    ''' <summary>
    ''' Gives each child the same full rectangle.
    ''' </summary>
    Protected Overrides Function ArrangeOverride(finalSize As System.Windows.Size) As System.Windows.Size
        For Each child As UIElement In InternalChildren
            child.Arrange(New Rect(finalSize))

        Next

        Return finalSize
    End Function

    Public Sub New()
        MyBase.New()
        ' Clipping keeps children drawn past the edges inside the panel.
        Me.SetValue(Panel.ClipToBoundsProperty, True)
        ToolTip = Nothing


    End Sub

End Class
End Namespace
