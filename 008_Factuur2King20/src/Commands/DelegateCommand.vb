' Wraps a typed action and an optional predicate as a WPF ICommand, so a binding can call a method
' that takes a parameter of type T. CanExecute decides whether the bound control is enabled, and
' Execute runs when the control is invoked. Both cast the object parameter to T before calling the
' stored delegate, and enabled state is re-checked whenever WPF's CommandManager suggests it.
Imports System.Windows.Input

Namespace Commands

Public Class DelegateCommand(Of T)
    Implements ICommand

#Region "Methods"
    Public Sub New(ByVal executeMethod As Action(Of T))
        Me.New(executeMethod, Nothing)
    End Sub

    Public Sub New(ByVal executeMethod As Action(Of T), ByVal canExecuteMethod As Func(Of T, Boolean))
        If executeMethod Is Nothing AndAlso canExecuteMethod Is Nothing Then
            Throw New ArgumentNullException("executeMethod")

        End If
        Me.executeMethod = executeMethod
        Me.canExecuteMethod = canExecuteMethod
    End Sub

    ''' <summary>
    ''' Subscribers are forwarded to CommandManager.RequerySuggested. The RaiseEvent body is empty,
    ''' so raising this event does nothing and refresh depends on CommandManager.
    ''' </summary>
    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(ByVal value As EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler

        RemoveHandler(ByVal value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event


    Public Function CanExecute(ByVal parameter As Object) As Boolean _
                  Implements System.Windows.Input.ICommand.CanExecute
        If canExecuteMethod Is Nothing Then
            Return True
        End If
        ' A null parameter reaches the delegate as Nothing, which T receives as its default value,
        ' e.g. 0 when T is Integer.
        If parameter Is Nothing Then
            Return canExecuteMethod(Nothing)
        Else

            ' A parameter that cannot be converted to T throws InvalidCastException here.
            Return canExecuteMethod(CType(parameter, T))
        End If
    End Function
    Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
        ' With no execute delegate, invoking the command does nothing.
        If executeMethod Is Nothing Then
            Return
        Else
            If parameter Is Nothing Then
                executeMethod(Nothing)
            Else
                Call executeMethod(CType(parameter, T))
            End If

        End If
    End Sub
#End Region

#Region "Members"
    Private ReadOnly executeMethod As Action(Of T)
    Private ReadOnly canExecuteMethod As Func(Of T, Boolean)

#End Region


End Class
End Namespace
