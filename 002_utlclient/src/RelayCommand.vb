' Wraps an action and an optional predicate as a WPF command whose enabled state is re-queried
' through CommandManager.
Imports System.Windows.Input

Public Class RelayCommand(Of T)
  Implements ICommand

  Private ReadOnly _execute As Action(Of T)

  Private ReadOnly _canExecute As Predicate(Of T)

  Public Sub New(execute As Action(Of T))
    Me.New(execute, Nothing)
  End Sub

  Public Sub New(execute As Action(Of T), canExecute As Predicate(Of T))
    If execute Is Nothing Then
      Throw New ArgumentNullException("execute")
    End If

    _execute = execute
    _canExecute = canExecute
  End Sub

  <DebuggerStepThrough>
  Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
    ' With no predicate the command is always executable; otherwise the parameter is converted to
    ' T with CType before testing.
    Return _canExecute Is Nothing OrElse _canExecute(CType(parameter, T))
  End Function

  ''' <summary>
  ''' Handlers attach to CommandManager.RequerySuggested, so WPF's own requery cycle updates bound
  ''' controls; raising this event does nothing.
  ''' </summary>
  Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
    AddHandler(value As EventHandler)
      AddHandler CommandManager.RequerySuggested, value
    End AddHandler
    RemoveHandler(value As EventHandler)
      RemoveHandler CommandManager.RequerySuggested, value
    End RemoveHandler
    RaiseEvent(sender As Object, e As EventArgs)
    End RaiseEvent
  End Event

  Public Sub Execute(parameter As Object) Implements ICommand.Execute
    _execute(CType(parameter, T))
  End Sub
End Class
