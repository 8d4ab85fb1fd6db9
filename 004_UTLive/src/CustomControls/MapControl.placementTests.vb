Imports System.Windows
Imports DataContainers.drawing_objects

Namespace CustomControls
    Partial Public Class MapControl

        ''' <summary>
        ''' The zoom panel sizes the map on its first SizeChanged, before the map has been laid
        ''' out, so that first RedrawMap finds no size and draws nothing; the map is drawn once it
        ''' has one. Later size changes come with the panel's own redraws.
        ''' </summary>
        Protected Overrides Sub OnRenderSizeChanged(sizeInfo As SizeChangedInfo)
            MyBase.OnRenderSizeChanged(sizeInfo)
            If Not hasBeenDrawn AndAlso Not isAnimating Then RedrawMap(redrawType.fullDraw)
        End Sub

#Region "Placement Tests"
        ''' <summary>
        ''' Gap in pixels between an airport node and its label.
        ''' </summary>
        Private Const labelGap As Double = 4

        ''' <summary>
        ''' The rectangle the label would take at position index around center: 0 right, 1 left,
        ''' 2 above, 3 below, 4 upper right, 5 lower right, 6 upper left, 7 lower left. An empty
        ''' Rect means that spot overlaps a label already placed in this pass (txtLocations).
        ''' </summary>
        Private Function CanDrawText(center As Point, txt As FormattedTextObject, index As Integer) As Rect
            Dim w As Double = txt.GetBoundingRect.Width
            Dim h As Double = txt.GetBoundingRect.Height
            Dim x As Double
            Dim y As Double

            Select Case index
                Case 0
                    x = center.X + labelGap : y = center.Y - h / 2
                Case 1
                    x = center.X - labelGap - w : y = center.Y - h / 2
                Case 2
                    x = center.X - w / 2 : y = center.Y - labelGap - h
                Case 3
                    x = center.X - w / 2 : y = center.Y + labelGap
                Case 4
                    x = center.X + labelGap : y = center.Y - labelGap - h
                Case 5
                    x = center.X + labelGap : y = center.Y + labelGap
                Case 6
                    x = center.X - labelGap - w : y = center.Y - labelGap - h
                Case Else
                    x = center.X - labelGap - w : y = center.Y + labelGap
            End Select

            Dim r As New Rect(x, y, w, h)
            If txtLocations.Any(Function(placed) placed.IntersectsWith(r)) Then Return New Rect

            Return r
        End Function

        ''' <summary>
        ''' True when a balloon of this radius at center covers none of the visible regions
        ''' (countryBounds), so a balloon that does not fit inside its own country sits over open
        ''' water.
        ''' </summary>
        Private Function ValidAgainstCountries(center As Point, radius As Double) As Boolean
            Dim r As New Rect(center.X - radius, center.Y - radius, radius * 2, radius * 2)
            Return Not countryBounds.Any(Function(b) b.IntersectsWith(r))
        End Function

        ''' <summary>
        ''' True when a balloon of this radius at center overlaps no balloon placed in this pass.
        ''' </summary>
        Private Function ValidAgainstBalloons(center As Point, radius As Double) As Boolean
            Dim r As New Rect(center.X - radius, center.Y - radius, radius * 2, radius * 2)
            Return Not balloonBounds.Any(Function(b) b.IntersectsWith(r))
        End Function
#End Region

    End Class
End Namespace
