' Keeps a selection in place: any change to the items selects the first item, loading re-applies
' the current one by index, and each selection change copies the first added item into
' SelectedItem or clears it.
Imports System.Collections.Specialized
Imports System.Windows.Controls

Namespace CustomControls

Public Class AutoSelectComboBox
    Inherits ComboBox

    Public Sub ComboBoxLoaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetSelectedItem()
    End Sub
    Public Sub ComboBoxSelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles Me.SelectionChanged
        If (e.AddedItems.Count > 0) Then
            SelectedItem = e.AddedItems(0)
        Else
            SelectedItem = Nothing
        End If
    End Sub
    Public Sub SetSelectedItem()

        Dim currentItem As Object = SelectedItem

        ' An item that is no longer in Items gives index -1, which clears the selection.
        If Items.Count > 0 AndAlso currentItem IsNot Nothing Then SelectedIndex = Items.IndexOf(currentItem)
    End Sub
    Protected Overrides Sub OnItemsChanged(ByVal e As NotifyCollectionChangedEventArgs)
        MyBase.OnItemsChanged(e)

        If Items IsNot Nothing AndAlso Items.Count > 0 Then SelectedItem = Items(0)

        SetSelectedItem()
    End Sub
End Class
End Namespace
