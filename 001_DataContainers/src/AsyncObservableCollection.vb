Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Threading

''' <summary>
''' Raises collection and property change events on the synchronization context that was current
''' when the instance was created, so handlers attached on that thread run there even when items
''' change on another thread. A change made on the captured context raises its event directly. A
''' change made anywhere else is marshalled with Send, which blocks the changing thread until every
''' handler has finished.
''' </summary>
Public Class AsyncObservableCollection(Of T)
    Inherits ObservableCollection(Of T)

    ''' <summary>
    ''' Captured once, when the field initialiser runs during construction, so the collection must
    ''' be created on the thread whose handlers need the events, typically the UI thread.
    ''' </summary>
    Private _synchronizationContext As SynchronizationContext = SynchronizationContext.Current

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal list As IEnumerable(Of T))
        MyBase.New(list)
    End Sub

    Protected Overrides Sub OnCollectionChanged(ByVal e As NotifyCollectionChangedEventArgs)
        If SynchronizationContext.Current Is _synchronizationContext Then
            RaiseCollectionChanged(e)
        Else
            ' Send is synchronous, so the caller sees handlers complete before its Add or Remove
            ' returns, keeping event order the same as change order.
            _synchronizationContext.Send(New SendOrPostCallback(AddressOf RaiseCollectionChanged), e)
        End If
    End Sub

    Private Sub RaiseCollectionChanged(ByVal param As Object)
        MyBase.OnCollectionChanged(CType(param, NotifyCollectionChangedEventArgs))
    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        If SynchronizationContext.Current Is _synchronizationContext Then
            RaisePropertyChanged(e)
        Else
            _synchronizationContext.Send(New SendOrPostCallback(AddressOf RaisePropertyChanged), e)
        End If
    End Sub

    Private Sub RaisePropertyChanged(ByVal param As Object)
        MyBase.OnPropertyChanged(CType(param, PropertyChangedEventArgs))
    End Sub
End Class
