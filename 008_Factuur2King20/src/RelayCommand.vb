' Wraps a parameterless action and an optional condition as a WPF ICommand. The command parameter
' supplied by the binding is ignored by both CanExecute and Execute.
Imports System.Windows.Input

Public Class RelayCommand
    Implements ICommand

    Private ReadOnly _Execute As Action
    Private ReadOnly _CanExecute As Func(Of Boolean)

    Public Sub New(execute As Action)
        Me.New(execute, Nothing)
    End Sub

    Public Sub New(execute As Action, canExecute As Func(Of Boolean))
        If execute Is Nothing Then
            Throw New ArgumentNullException("execute")
        End If
        _Execute = execute
        _CanExecute = canExecute
    End Sub

    ''' <summary>
    ''' Handlers are attached to CommandManager.RequerySuggested only when a condition exists,
    ''' because without one CanExecute always returns True and never needs re-checking.
    ''' </summary>
    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            If _CanExecute IsNot Nothing Then
                AddHandler CommandManager.RequerySuggested, value
            End If
        End AddHandler

        RemoveHandler(value As EventHandler)
            If _CanExecute IsNot Nothing Then
                RemoveHandler CommandManager.RequerySuggested, value
            End If
        End RemoveHandler

        RaiseEvent(sender As Object, e As EventArgs)
            ' Raising the event asks CommandManager to re-query every bound command, not only this
            ' one.
            CommandManager.InvalidateRequerySuggested()
        End RaiseEvent
    End Event

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        If _CanExecute Is Nothing Then Return True
        Return _CanExecute()
    End Function

    ''' <summary>
    ''' The parameter is unused, since the stored action takes no arguments.
    ''' </summary>
    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        _Execute()
    End Sub

End Class
