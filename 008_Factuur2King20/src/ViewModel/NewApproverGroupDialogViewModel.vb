' Backs a dialog where a single Kenmerk value for a new approver group is entered and validated
' before it can be created. The checks live in the IDataErrorInfo indexer. IsValid,
' AllowCloseDialog and the create command's CanExecute all derive from Error, so they always
' agree. DialogCommands offers a create and a cancel command. On create, the value is copied into
' that command's Tag so the caller can read it.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text
Imports System.Windows
Imports DevExpress.Mvvm

Namespace ViewModel

    Public Class NewApproverGroupDialogViewModel
        Inherits ViewModelBase
        Implements IDataErrorInfo

        Private _Kenmerk As String
        Public Property Kenmerk() As String
            Get
                Return _Kenmerk
            End Get
            Set(ByVal value As String)
                _Kenmerk = value
                SetProperty(_Kenmerk, value, Function() Kenmerk)
            End Set
        End Property

        ''' <summary>
        ''' True when Error is Nothing, empty or whitespace, meaning no check failed.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return String.IsNullOrWhiteSpace([Error])
            End Get
        End Property

        ReadOnly Property [Error] As String Implements System.ComponentModel.IDataErrorInfo.Error
            Get
                Return Item(Nothing)
            End Get
        End Property

        ReadOnly Property Item(columnName As String) As String Implements System.ComponentModel.IDataErrorInfo.Item
            Get
                Dim message As New StringBuilder
                ' A blank name (from Error) or "Kenmerk" runs both checks: the field is required,
                ' and it may hold at most 100 characters. For example, 100 characters pass and 101
                ' give the length message. A blank value gives only the required message, because
                ' the length check is skipped for it.
                If String.IsNullOrWhiteSpace(columnName) Or columnName = "Kenmerk" Then
                    If String.IsNullOrWhiteSpace(Kenmerk) Then message.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                    If Not String.IsNullOrWhiteSpace(Kenmerk) Then
                        If Kenmerk.Length > 100 Then message.Append("De waarde mag niet langer dan 100 tekens zijn" & vbNewLine)
                    End If
                End If
                If message.Length = 0 Then Return Nothing
                Return message.Remove(message.Length - 1, 1).ToString()
            End Get
        End Property

        ''' <summary>
        ''' Gives the same result as IsValid.
        ''' </summary>
        Public ReadOnly Property AllowCloseDialog As Boolean
            Get
                If IsValid Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        Property DialogCommands As New List(Of UICommand)
        Protected Property RegisterUICommand() As UICommand
        Protected Property CancelUICommand() As UICommand

        Public Sub New()
            ' The dialog returns the Id value OK or Cancel, so the caller can tell create from
            ' cancel.
            RegisterUICommand = New UICommand() With {
                .Caption = "Aanmaken",
                .Command = New DelegateCommand(Of CancelEventArgs)(Sub(param) OnRegisterCommandExecute(param), Function(param) OnRegisterCommandCanExecute(param)),
                .IsDefault = True,
                .Id = MessageBoxResult.OK
                }
            CancelUICommand = New UICommand() With {
                .Caption = "Annuleren",
                .Command = New DelegateCommand(Of CancelEventArgs)(Sub(param) OnCancelCommandExecute(param), Function(param) OnCancelCommandCanExecute(param)),
                .IsCancel = True,
                .Id = MessageBoxResult.Cancel
            }
            DialogCommands.Add(RegisterUICommand)
            DialogCommands.Add(CancelUICommand)

            ' Starting with an empty string means the dialog opens invalid, so the create command
            ' can't run until a non-blank value is typed.
            Kenmerk = ""

        End Sub

        Private Sub OnRegisterCommandExecute(ByVal parameter As CancelEventArgs)
            ' Puts the entered value on the OK command so the caller can take it from the command
            ' the dialog returns.
            RegisterUICommand.Tag = Kenmerk
        End Sub
        Private Function OnRegisterCommandCanExecute(ByVal parameter As CancelEventArgs) As Boolean
            ' Create is enabled only while Kenmerk passes validation.
            If IsValid Then
                Return True
            End If
            Return False
        End Function

        Private Sub OnCancelCommandExecute(ByVal parameter As CancelEventArgs)

        End Sub
        ''' <summary>
        ''' Cancel is always enabled, and its execute method does nothing.
        ''' </summary>
        Private Function OnCancelCommandCanExecute(ByVal parameter As CancelEventArgs) As Boolean
            Return True
        End Function


    End Class

End Namespace
