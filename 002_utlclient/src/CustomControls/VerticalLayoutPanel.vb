' Stacks content vertically and splits the available height between its first and last children,
' which it expects to be Expanders, whenever one expands or collapses. At initialization it
' subscribes to Expanded and Collapsed on each direct Expander child. Those events and the panel's
' own size changes both call ResizeChildren, which gets the height from findHeight and sets both
' Expanders' heights. A collapsed Expander is held at 26 units.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Namespace CustomControls
Public Class VerticalLayoutPanel
  Inherits System.Windows.Controls.StackPanel

  ''' <summary>
  ''' Only children present when Initialized fires are hooked, and only those whose exact type is
  ''' Expander, so subclasses are skipped.
  ''' </summary>
  Private Sub VerticalLayoutPanel_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
    For Each item As UIElement In Children
      If Not item Is Nothing Then
        If item.GetType() Is GetType(Expander) Then

          Dim ChildExpander As Expander = TryCast(item, Expander)
          AddHandler ChildExpander.Expanded, AddressOf ChildLayoutChanging
          AddHandler ChildExpander.Collapsed, AddressOf ChildLayoutChanging
        End If
      End If
    Next

  End Sub

  Private Sub ChildLayoutChanging(sender As Object, e As RoutedEventArgs)
    ResizeChildren()
  End Sub
  ''' <summary>
  ''' Takes the smaller of the panel's own height and the height of a direct Grid parent.
  ''' </summary>
  Private Function findHeight() As Double
    Dim newHeight As Double = Me.ActualHeight

    Dim parentElement As system.windows.UIElement = CType(VisualTreeHelper.GetParent(Me), System.Windows.UIElement)
    If parentElement.Gettype Is GetType(System.Windows.Controls.Grid) Then
      Dim parentgrid As System.Windows.Controls.Grid = TryCast(parentElement, System.Windows.Controls.Grid)
      newHeight = Math.Min(parentgrid.ActualHeight, newheight)
    End If

    Return newHeight
  End Function
  Private Sub ResizeChildren()

    Dim newHeight As Double = findHeight()

    Dim ExpanderLower As Expander
    Dim ExpanderUpper As Expander


    ExpanderUpper = TryCast(Me.Children(0), Expander)
      ExpanderLower = TryCast(Me.Children(Me.Children.Count - 1), Expander)

    ' 52 leaves room for two 26-unit collapsed Expanders; at or below it, heights are left
    ' unchanged.
    If newHeight > 52 Then
      If ExpanderUpper.IsExpanded AndAlso ExpanderLower.IsExpanded Then
        ' Rounds to a whole number, then halves with integer division: 301.6 becomes 302, giving
        ' each 151.
        ExpanderUpper.Height = CLng(newheight) \ 2
        ExpanderLower.Height = CLng(newHeight) \ 2
      ElseIf ExpanderUpper.IsExpanded = True AndAlso ExpanderLower.IsExpanded = False Then
        ExpanderLower.Height = 26
        ExpanderUpper.Height = newHeight - 26
      ElseIf ExpanderUpper.IsExpanded = False AndAlso ExpanderLower.IsExpanded = True Then
        ExpanderUpper.Height = 26
        ExpanderLower.Height = newheight - 26
      Else
        ExpanderUpper.Height = 26
        ExpanderLower.Height = 26
      End If
    End If
  End Sub
  Private Sub VerticalLayoutPanel_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
    ResizeChildren()
  End Sub
End Class
End Namespace
