' Code-behind for a status board that shows a departures list view and an arrivals list view.
' Clicking a column header maps that column's position to a sort type and passes it to a sort
' command on the view model held in the "utlvm" resource. Size changes, stylus in-air moves and
' binding target updates on either list call SetSizingOptions. That method sets each column's
' pixel width from its percentage, gives column 1 the leftover width, and picks a font size that
' fits there. The _useFontSize field is shared by both lists and holds the last applied font size.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports DataContainers

Namespace UserControl

    Public Class sb_base

        ''' <summary>
        ''' Holds the last font size applied to either list; -1 means none has been applied yet, and
        ''' in that case the second pass in SetSizingOptions skips its extra UpdateLayout call.
        ''' </summary>
        Private _useFontSize As Integer = -1
        ''' <summary>
        ''' Matches the header text case-insensitively and returns the column's position; with no
        ''' match, FirstOrDefault yields 0, the same result as the first column.
        ''' </summary>
        Private Function GetColumnIndexDep(ByVal headerText As String) As Integer

            Dim gridView As GridView = DirectCast(lvStatusBoardDepartures.View, GridView)
            Dim colIndex As Integer = gridView.Columns.Where(Function(col) _
                    col.Header.ToString.ToLower = headerText.ToLower).Select(Function(col) _
                   gridView.Columns.IndexOf(col)).FirstOrDefault()
            Return colIndex
        End Function
        Private Function GetColumnIndexArr(ByVal headerText As String) As Integer

            Dim gridView As GridView = DirectCast(lvStatusBoardArrivals.View, GridView)
            Dim colIndex As Integer = gridView.Columns.Where(Function(col) _
                    col.Header.ToString.ToLower = headerText.ToLower).Select(Function(col) _
                   gridView.Columns.IndexOf(col)).FirstOrDefault()
            Return colIndex
        End Function
        Private Sub ColumnHeaderClickedDep(ByVal sender As Object, ByVal e As RoutedEventArgs)
            ' FindResource throws if no "utlvm" resource is found up the element tree, so this
            ' handler depends on that resource being declared.
            Dim vm As utLive_fsModel = DirectCast(FindResource("utlvm"), utLive_fsModel)

            ' The selection is cleared on every header click, before the source is checked to be a
            ' column header.
            lvStatusBoardDepartures.UnselectAll()
            Dim headerClicked As GridViewColumnHeader = TryCast(e.OriginalSource, GridViewColumnHeader)
            If headerClicked IsNot Nothing AndAlso headerClicked.Column IsNot Nothing Then
                Dim headerText As String = TryCast(headerClicked.Column.Header, String)
                Dim clickedIndex As Integer = GetColumnIndexDep(headerText)
                Dim sortCol As DataContainers.StatusBoardSortType = DataContainers.StatusBoardSortType.none

                ' Positions 0 to 3 map to etd, cs, dep and arr; any other position, such as a
                ' column added later, falls back to none.
                Select Case clickedIndex
                    Case 0
                        sortCol = DataContainers.StatusBoardSortType.etd
                    Case 1
                        sortCol = DataContainers.StatusBoardSortType.cs
                    Case 2
                        sortCol = DataContainers.StatusBoardSortType.dep
                    Case 3
                        sortCol = DataContainers.StatusBoardSortType.arr
                    Case Else
                        sortCol = DataContainers.StatusBoardSortType.none
                End Select
                ' CanExecute is asked with Nothing, while Execute gets the chosen sort type.
                If vm.sortStatusBoardDep.CanExecute(Nothing) Then vm.sortStatusBoardDep.Execute(sortCol)
            End If
        End Sub

        Private Sub ColumnHeaderClickedArr(ByVal sender As Object, ByVal e As RoutedEventArgs)
            Dim vm As utLive_fsModel = DirectCast(FindResource("utlvm"), utLive_fsModel)

            lvStatusBoardArrivals.UnselectAll()
            Dim headerClicked As GridViewColumnHeader = TryCast(e.OriginalSource, GridViewColumnHeader)
            If headerClicked IsNot Nothing AndAlso headerClicked.Column IsNot Nothing Then
                Dim headerText As String = TryCast(headerClicked.Column.Header, String)
                Dim clickedIndex As Integer = GetColumnIndexArr(headerText)
                Dim sortCol As DataContainers.StatusBoardSortType = DataContainers.StatusBoardSortType.none

                ' Same mapping as for departures, except that the first column sorts by eta
                ' instead of etd.
                Select Case clickedIndex
                    Case 0
                        sortCol = DataContainers.StatusBoardSortType.eta
                    Case 1
                        sortCol = DataContainers.StatusBoardSortType.cs
                    Case 2
                        sortCol = DataContainers.StatusBoardSortType.dep
                    Case 3
                        sortCol = DataContainers.StatusBoardSortType.arr
                    Case Else
                        sortCol = DataContainers.StatusBoardSortType.none
                End Select
                If vm.sortStatusBoardArr.CanExecute(Nothing) Then vm.sortStatusBoardArr.Execute(sortCol)
            End If
        End Sub

        Private Sub SetSizingOptions(ByRef lv As ListView)

            ' A hidden control is not resized; its layout is recomputed on a later size, stylus or
            ' binding event.
            If Me.IsVisible = True Then
                Dim gridView As GridView = DirectCast(lv.View, GridView)
                ' A 10 pixel margin is reserved, and widths below 15 are ignored; for example, an
                ' ActualWidth of 810 gives 800 available.
                Dim availableWidth As Double = lv.ActualWidth - 10

                If availableWidth >= 15 Then
                    ' This assumes the ListView template's first visual child is a Decorator whose
                    ' child is a ScrollViewer; DirectCast throws if the template differs.
                    Dim RowBorder As Decorator = DirectCast(VisualTreeHelper.GetChild(lv, 0), Decorator)
                    Dim SearchScrollViewer As ScrollViewer = DirectCast(RowBorder.Child, ScrollViewer)
                    Dim autoSetFont As Integer
                    ' When the scroll viewer is visible, the vertical scrollbar's width plus 5 is
                    ' subtracted; for example, 800 - (17 + 5) = 778.
                    If SearchScrollViewer.Visibility = Windows.Visibility.Visible Then
                        Dim VerticalScrollBar As Primitives.ScrollBar = DirectCast(SearchScrollViewer.Template.FindName("PART_VerticalScrollBar", SearchScrollViewer), Primitives.ScrollBar)
                        availableWidth = availableWidth - (VerticalScrollBar.ActualWidth + 5)
                    End If
                    autoSetFont = 5

                    Dim CountryWidth As Integer

                    ' Forces a layout pass before the percentage widths are applied.
                    lv.UpdateLayout()

                    ' CountryWidth adds up the pixel widths given to columns 0 and 2 to 10, so
                    ' column 1 can take whatever remains.
                    CountryWidth += SetColumWidth(gridView, 0, CInt(availableWidth))
                    CountryWidth += SetColumWidth(gridView, 2, CInt(availableWidth))
                    CountryWidth += SetColumWidth(gridView, 3, CInt(availableWidth))
                    CountryWidth += SetColumWidth(gridView, 4, CInt(availableWidth))
                    CountryWidth += SetColumWidth(gridView, 5, CInt(availableWidth))
                    CountryWidth += SetColumWidth(gridView, 6, CInt(availableWidth))
                    CountryWidth += SetColumWidth(gridView, 7, CInt(availableWidth))
                    CountryWidth += SetColumWidth(gridView, 8, CInt(availableWidth))
                    CountryWidth += SetColumWidth(gridView, 9, CInt(availableWidth))
                    CountryWidth += SetColumWidth(gridView, 10, CInt(availableWidth))
                    ' Column 1 fills the rest; if the other columns sum to 544 of 778, it gets
                    ' 234.
                    gridView.Columns(1).Width = availableWidth - CountryWidth
                    autoSetFont = CInt(gridView.Columns(1).Width)

                    Dim FontSize As Integer = 48

                    Dim FormattedFlightNo As FormattedText
                    ' Finds the largest size from 11 to 47 at which the sample text "0000" is no
                    ' wider than half of column 1; with 234 pixels, the limit is 117. If no size
                    ' up to 48 exceeds the limit, FontSize stays 48.
                    For i As Integer = 12 To 48
                        FormattedFlightNo = New FormattedText("0000", System.Globalization.CultureInfo.GetCultureInfo("en-us"), Windows.FlowDirection.LeftToRight, New Typeface("Segoe UI"), CDbl(i), Brushes.Black)
                        Dim fnWidth As Integer = CInt(FormattedFlightNo.WidthIncludingTrailingWhitespace)
                        ' The / operator does floating-point division here, so an odd width keeps
                        ' its half pixel.
                        If fnWidth > autoSetFont / 2 Then
                            FontSize = i - 1
                            Exit For
                        End If
                    Next

                    ' This second pass runs only when the computed size differs from the last
                    ' applied one or from this list's font. It reuses CountryWidth from the first
                    ' pass. The field is shared by both lists.
                    If _useFontSize <> FontSize OrElse lv.FontSize <> FontSize Then
                        ' we need to resize the flight numbers to the same font size

                        If _useFontSize <> -1 Then lv.UpdateLayout()
                        SetColumWidth(gridView, 0, CInt(availableWidth))
                        gridView.Columns(1).Width = availableWidth - CountryWidth
                        SetColumWidth(gridView, 2, CInt(availableWidth))
                        SetColumWidth(gridView, 3, CInt(availableWidth))
                        SetColumWidth(gridView, 4, CInt(availableWidth))
                        SetColumWidth(gridView, 5, CInt(availableWidth))
                        SetColumWidth(gridView, 6, CInt(availableWidth))
                        SetColumWidth(gridView, 7, CInt(availableWidth))
                        SetColumWidth(gridView, 8, CInt(availableWidth))
                        SetColumWidth(gridView, 9, CInt(availableWidth))
                        SetColumWidth(gridView, 10, CInt(availableWidth))

                        ' Because the field is shared, a list can match _useFontSize while its own
                        ' FontSize differs; the OrElse condition above still resizes that list.
                        _useFontSize = FontSize
                        lv.FontSize = FontSize
                        lv.UnselectAll()
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Sets column idx to totalWidth times the column's PercentageWidth and returns the pixel
        ''' width used. CInt rounds to the nearest whole number, with halves going to the even
        ''' number, so 778 * 0.15 = 116.7 gives 117. When totalWidth is zero or less, the column is
        ''' left unchanged and 0 is returned.
        ''' </summary>
        Private Function SetColumWidth(ByVal gv As GridView, ByVal idx As Integer, ByVal totalWidth As Integer) As Integer

            If totalWidth > 0 Then
                'Get the column's view model so we can access its Percentage Width
                Dim cvc As CustomControls.CustomViewColumn = DirectCast(gv.Columns(idx), CustomControls.CustomViewColumn)

                ' Use the total width and percentage told to use to manually set each columns pixel width
                Dim newWidth As Integer
                Dim colPercentage As Double = cvc.PercentageWidth
                newWidth = CInt(totalWidth * colPercentage)
                gv.Columns(idx).Width = newWidth
                Return newWidth
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Each list has its own handlers for resizing, in-air stylus movement and binding target
        ''' updates, and they all recompute that list's layout.
        ''' </summary>
        Private Sub lvStatusBoardDep_SizeChanged(ByVal sender As Object, ByVal e As SizeChangedEventArgs) Handles lvStatusBoardDepartures.SizeChanged
            SetSizingOptions(lvStatusBoardDepartures)
        End Sub

        Private Sub lvStatusBoardDep_StylusInAirMove(ByVal sender As Object, ByVal e As System.Windows.Input.StylusEventArgs) Handles lvStatusBoardDepartures.StylusInAirMove
            SetSizingOptions(lvStatusBoardDepartures)
        End Sub

        Private Sub lvStatusBoardDep_TargetUpdated(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles lvStatusBoardDepartures.TargetUpdated
            SetSizingOptions(lvStatusBoardDepartures)
        End Sub

        Private Sub lvStatusBoardArr_SizeChanged(ByVal sender As Object, ByVal e As SizeChangedEventArgs) Handles lvStatusBoardArrivals.SizeChanged
            SetSizingOptions(lvStatusBoardArrivals)
        End Sub

        Private Sub lvStatusBoardArr_StylusInAirMove(ByVal sender As Object, ByVal e As System.Windows.Input.StylusEventArgs) Handles lvStatusBoardArrivals.StylusInAirMove
            SetSizingOptions(lvStatusBoardArrivals)
        End Sub

        Private Sub lvStatusBoardArr_TargetUpdated(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles lvStatusBoardArrivals.TargetUpdated
            SetSizingOptions(lvStatusBoardArrivals)
        End Sub
    End Class

    ''' <summary>
    ''' Information panel whose constructor only runs the designer-generated InitializeComponent.
    ''' </summary>
    Public Class sb_Information

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

    End Class
End Namespace
