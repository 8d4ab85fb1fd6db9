' Code-behind for two resource dictionaries. One activates or removes an add-on schedule when its
' list item's selection changes; the other rebalances repaint values while a slider thumb is
' dragged, so that the shared repaints stay near a total of 100. Both handlers find the view model
' by walking up the visual tree from the sender to the nearest ListBox and casting its
' DataContext. Both swallow every exception, so a missing ListBox, a wrong DataContext type or a
' failing call has no visible effect.
Option Explicit On
Option Infer On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports DataContainers

Partial Public Class listBoxResources : Inherits ResourceDictionary


    Private Sub selection_changed(sender As Object, e As RoutedEventArgs)

        Try

            ' sender is late-bound, so its DataContext is read without a cast, and items of any
            ' other type are ignored.
            Dim sbi As fltinfo.addon_schedule_information = TryCast(sender.DataContext, fltinfo.addon_schedule_information)

            If sbi Is Nothing Then Exit Sub

            Dim lb As ListBox = FindAncestor(DirectCast(sender, DependencyObject))
            Dim vm As utlive_ViewModel = DirectCast(lb.DataContext, utlive_ViewModel)

            If Not vm Is Nothing Then

                If sbi.IsSelected Then
                    vm.sim.activate_addon_schedule(sbi.name)
                Else
                    vm.sim.remove_addon_schedule(sbi.name, True)
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Recursively climbs parents and returns the nearest ListBox above the object, never the
    ''' object itself, or Nothing at the tree root.
    ''' </summary>
    Public Function FindAncestor(dependencyObject As DependencyObject) As ListBox

        Dim dpOBJ As DependencyObject = VisualTreeHelper.GetParent(dependencyObject)

        If dpOBJ Is Nothing Then
            Return Nothing
        ElseIf TypeOf (dpOBJ) Is ListBox Then
            Return DirectCast(dpOBJ, ListBox)
        Else
            Return FindAncestor(dpOBJ)
        End If

    End Function


End Class


Partial Public Class sliderResources : Inherits ResourceDictionary

    ''' <summary>
    ''' Runs on every drag step. A lone repaint is pinned to 100. Otherwise the largest other
    ''' repaint absorbs the difference, clamped to 1..99, and the dragged value is then capped at
    ''' what is left. Example: dragging A to 90 with B at 30 and C at 20 gives 10 - 50 = -40, so B
    ''' becomes 1, allowed is 100 - 1 - 20 = 79, and A is cut to 79.
    ''' </summary>
    Private Sub dragging_slider(sender As Object, e As System.Windows.Controls.Primitives.DragDeltaEventArgs)

        Try

            If sender.tag = "repaint_slider" Then

                Dim rsc As fltsim.repaint_visual = DirectCast(sender.DataContext, fltsim.repaint_visual)
                If rsc Is Nothing Then Exit Sub
                Dim lb As ListBox = FindAncestor(DirectCast(sender, DependencyObject))
                Dim vm As utlive_ViewModel = DirectCast(lb.DataContext, utlive_ViewModel)

                If Not vm Is Nothing Then

                    If vm.ui.assignedRepaints.Count = 1 Then
                        rsc.val = 100
                    Else

                        Dim remaining_total As Integer = 100 - rsc.val
                        ' pctTotal is taken from the value before the final cap below.
                        rsc.pctTotal = rsc.val / 100.0

                        Dim otherTotals As Integer = 0
                        For Each r As fltsim.repaint_visual In vm.ui.assignedRepaints
                            ' Repaints are matched by trimmed, lower-cased title, and useOnce
                            ' repaints are left out of every total here.
                            If Not r.title.Trim.ToLower = rsc.title.Trim.ToLower AndAlso Not r.useOnce Then otherTotals += r.val
                        Next
                        Dim difference As Double = remaining_total - otherTotals

                        Dim idx As Integer = -1
                        Dim ctr As Integer = -1
                        Dim hightVal As Integer = Integer.MinValue
                        For Each r As fltsim.repaint_visual In vm.ui.assignedRepaints
                            ctr += 1
                            ' The strict > keeps the first of several equal largest values.
                            If Not r.title.Trim.ToLower = rsc.title.Trim.ToLower AndAlso Not r.useOnce AndAlso r.val > hightVal Then
                                idx = ctr
                                hightVal = r.val
                            End If
                        Next
                        If idx >= 0 Then

                            vm.ui.assignedRepaints(idx).val = CInt(vm.ui.assignedRepaints(idx).val + difference)
                            vm.ui.assignedRepaints(idx).val = Math.Max(1, vm.ui.assignedRepaints(idx).val)
                            vm.ui.assignedRepaints(idx).val = Math.Min(99, vm.ui.assignedRepaints(idx).val)

                        End If
                        Dim allowed As Integer = 100
                        For Each r As fltsim.repaint_visual In vm.ui.assignedRepaints
                            If Not r.title.Trim.ToLower = rsc.title.Trim.ToLower AndAlso Not r.useOnce Then allowed -= r.val
                        Next
                        rsc.val = Math.Min(allowed, rsc.val)
                    End If
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sets each repaint's share as its value over availableTotal, skipping the repaint whose title
    ''' matches theItem.
    ''' </summary>
    Private Sub setRepaintsPercentage(ByRef vm As utlive_ViewModel, availableTotal As Integer, ByRef theItem As fltsim.repaint_visual)
        If Not vm Is Nothing Then

            For Each r As fltsim.repaint_visual In vm.ui.assignedRepaints
                If Not r.title.Trim.ToLower = theItem.title.Trim.ToLower Then
                    r.pctTotal = r.val / CDbl(availableTotal)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Sets every repaint's share as its value over 100, so 25 becomes 0.25.
    ''' </summary>
    Private Sub setRepaintsPercentage(ByRef vm As utlive_ViewModel)
        If Not vm Is Nothing Then

            For Each r As fltsim.repaint_visual In vm.ui.assignedRepaints
                r.pctTotal = r.val / 100.0
            Next
        End If
    End Sub

    ''' <summary>
    ''' Does the same upward search as in listBoxResources, kept private to this class.
    ''' </summary>
    Private Function FindAncestor(dependencyObject As DependencyObject) As ListBox

        Dim dpOBJ As DependencyObject = VisualTreeHelper.GetParent(dependencyObject)

        If dpOBJ Is Nothing Then
            Return Nothing
        ElseIf TypeOf (dpOBJ) Is ListBox Then
            Return DirectCast(dpOBJ, ListBox)
        Else
            Return FindAncestor(dpOBJ)
        End If

    End Function

End Class
