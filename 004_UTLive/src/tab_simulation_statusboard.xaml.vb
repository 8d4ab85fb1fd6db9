' Fits the status board's columns and font to its width, and sorts it when a header is clicked.
' Resizes, stylus hover moves and binding updates rerun one sizing pass. Five columns take
' percentage shares and column 2 takes the rest. The font is fitted to column 1, and a field keeps
' the applied size so changes are applied only when it differs.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Media

''' <summary>
''' Interaction logic for tab_simulation_statusboard.xaml
''' </summary>
Public Class tab_Simulation_Statusboard
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Font size last applied; -1 marks that no sizing pass has applied one yet.
    ''' </summary>
    Private _useFontSize As Integer = -1

    ''' <summary>
    ''' Case-insensitive header match; FirstOrDefault yields 0 when nothing matches, so the sort
    ''' switch treats that like column 0.
    ''' </summary>
    Private Function GetColumnIndex(headerText As String) As Integer
        Return (From col As GridViewColumn In CType(lvStatusBoard.View, GridView).Columns _
            Where col.Header.ToString.ToLower = headerText.ToLower _
            Select CType(lvStatusBoard.View, GridView).Columns.IndexOf(col)).FirstOrDefault
    End Function

    Private Sub ColumnHeaderClicked(sender As Object, e As RoutedEventArgs)
        Dim uVM As utlive_ViewModel = Me.FindResource("utlvm")
        Me.lvStatusBoard.UnselectAll()

        Dim ch As GridViewColumnHeader = TryCast(e.OriginalSource, GridViewColumnHeader)

        If ch IsNot Nothing AndAlso ch.Column IsNot Nothing Then
            Dim cName As String = TryCast(ch.Column.Header, String)
            Dim cIndex As Integer = Me.GetColumnIndex(cName)
            ' Column 1 and any unlisted index fall through to departure time.
            Dim sortType As DataContainers.StatusBoardSortType = 0
            Select Case cIndex
                Case 0
                    sortType = DataContainers.StatusBoardSortType.flightID
                Case 2
                    sortType = DataContainers.StatusBoardSortType.destination
                Case 3
                    sortType = DataContainers.StatusBoardSortType.altitude
                Case 4
                    sortType = DataContainers.StatusBoardSortType.speed
                Case 5
                    sortType = DataContainers.StatusBoardSortType.enrouteTime
                Case Else
                    sortType = DataContainers.StatusBoardSortType.departureTime
            End Select
            If uVM.sb.sortStatusBoard.CanExecute(Nothing) Then
                uVM.sb.sortStatusBoard.Execute(sortType)
            End If
        End If
    End Sub

    Private Sub SetSizingOptions()

        If Me.IsVisible = True Then
            Dim gv As GridView = Me.lvStatusBoard.View
            ' Usable width drops 10 px, plus the scrollbar width and 5 px when the ScrollViewer is
            ' visible; e.g. 1010 with a 17 px bar gives 978.
            Dim totalWidth As Double = Me.lvStatusBoard.ActualWidth - 10


            'get the scrollviewer/scrollbar of the listview
            Dim lvBorder As Decorator = VisualTreeHelper.GetChild(Me.lvStatusBoard, 0)
            ' The list's first visual child is a border whose child is the ScrollViewer; the bar
            ' is found by its template part name.
            Dim lvScrollViewer As ScrollViewer = lvBorder.Child
            If lvScrollViewer.Visibility = Visibility.Visible Then
                Dim vScrollBar As ScrollBar = lvScrollViewer.Template.FindName("PART_VerticalScrollBar", lvScrollViewer)
                totalWidth -= vScrollBar.ActualWidth + 5
            End If

            Dim totalWidthOthers As Integer = 0

            Dim minCellWidth As Integer = 5
            Me.lvStatusBoard.UpdateLayout()


            ' Each call sets a column to its share of the usable width and returns the pixels
            ' used; e.g. 1000 px with five shares of 0.1 uses 500.
            totalWidthOthers += Me.SetColumWidth(gv, 0, totalWidth)
            totalWidthOthers += Me.SetColumWidth(gv, 1, totalWidth)
            totalWidthOthers += Me.SetColumWidth(gv, 3, totalWidth)
            totalWidthOthers += Me.SetColumWidth(gv, 4, totalWidth)
            totalWidthOthers += Me.SetColumWidth(gv, 5, totalWidth)
            ' Column 2 takes the leftover, 1000 - 500 = 500 in that example.
            gv.Columns(2).Width = totalWidth - totalWidthOthers


            ' The loop keeps the size just below the first one at which "0000" is wider than half
            ' of column 1. E.g. at 100 px, if size 20 first passes 50 px, it picks 19. It stays 48
            ' if none passes and falls to 11 if even 12 does.
            Dim cellWidth As Integer = CInt(gv.Columns(1).Width)
            Dim newFontSize As Integer = 48
            '   find the largest fontsize that will work for the current cellsize

            For tmpFontSize As Integer = 12 To 48
                Dim measureText = New FormattedText(
                                "0000",
                                Globalization.CultureInfo.GetCultureInfo("en-us"),
                                FlowDirection.LeftToRight,
                                New Typeface("Segoe UI"),
                                tmpFontSize,
                                Brushes.Black)
                Dim fontSizeWidth As Integer = CInt(measureText.WidthIncludingTrailingWhitespace)
                If fontSizeWidth > cellWidth / 2 Then
                    'use the old one
                    newFontSize = tmpFontSize - 1
                    Exit For
                End If
            Next

            ' The extra layout pass is skipped on the first run, while the field is still -1.
            If _useFontSize <> newFontSize Then

                If _useFontSize <> -1 Then
                    Me.lvStatusBoard.UpdateLayout()
                End If
                Me.SetColumWidth(gv, 0, totalWidth)
                gv.Columns(2).Width = totalWidth - totalWidthOthers
                Me.SetColumWidth(gv, 1, totalWidth)
                Me.SetColumWidth(gv, 3, totalWidth)
                Me.SetColumWidth(gv, 4, totalWidth)
                Me.SetColumWidth(gv, 5, totalWidth)
                _useFontSize = newFontSize
                Me.lvStatusBoard.FontSize = newFontSize
                Me.lvStatusBoard.UnselectAll()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Every index passed must hold a CustomViewColumn or the cast throws; the Integer parameter
    ''' rounds the usable width, and CInt rounds the product again.
    ''' </summary>
    Private Function SetColumWidth(gv As GridView, idx As Integer, totalWidth As Integer) As Integer
        Dim colWidth As UTLive.CustomControls.CustomViewColumn = CType(gv.Columns(idx), UTLive.CustomControls.CustomViewColumn)

        Dim percWidth As Double = colWidth.PercentageWidth
        Dim setWidth As Integer = CInt(totalWidth * percWidth)
        gv.Columns(idx).Width = setWidth
        Return setWidth
    End Function

    Private Sub lvStatusBoard_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles lvStatusBoard.SizeChanged
        Me.SetSizingOptions()
    End Sub

    Private Sub lvStatusBoard_StylusInAirMove(sender As Object, e As Input.StylusEventArgs) Handles lvStatusBoard.StylusInAirMove
        Me.SetSizingOptions()
    End Sub

    Private Sub lvStatusBoard_TargetUpdated(sender As Object, e As DataTransferEventArgs) Handles lvStatusBoard.TargetUpdated
        Me.SetSizingOptions()
    End Sub

End Class
