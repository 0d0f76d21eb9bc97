' Backs a dialog where a new password is typed twice. After every change, the two entry properties
' decide whether the shared UserSingleton holds the password, and the OK command is enabled only
' while it does. Validation through IDataErrorInfo reports a mismatch on the second entry only,
' and finding that mismatch also clears the shared password. The first entry re-runs the second
' entry's setter and raises its change notification, so editing either box keeps the shared
' password and the error text current.
Imports System.Windows


Imports DevExpress.Mvvm
Imports System.ComponentModel
Imports System.Dynamic
Imports DevExpress.Mvvm.Native
Imports log4net
Imports System.Data.SqlClient
Imports SELVINIA.Common.Model

Imports SELVINIA.Common.Singletons

Namespace ViewModel
    Public Class PasswordDialogViewModel
        Inherits ViewModelBase
        Implements IDataErrorInfo

        Public Property txtPassword1 As String
            Get
                Return _txtPassword1
            End Get
            Set(value As String)
                SetProperty(_txtPassword1, value, Function() txtPassword1)
                ' Assigning the second entry to itself publishes or withdraws the password again,
                ' and the change notification revalidates the second entry.
                txtPassword2 = _txtPassword2
                ' Needed because SetProperty notifies only when the value actually changes, and
                ' the self-assignment above never does. Without this line, the mismatch message
                ' would not refresh after an edit to the first entry.
                RaisePropertyChanged("txtPassword2")
            End Set
        End Property

        Public Property txtPassword2 As String
            Get
                Return _txtPassword2
            End Get
            Set(value As String)
                SetProperty(_txtPassword2, value, Function() txtPassword2)
                ' A change to either entry publishes the password when both entries are
                ' non-blank and equal, and withdraws it otherwise. Changing the first entry
                ' also revalidates the second entry.
                If (Not String.IsNullOrWhiteSpace(_txtPassword1)) And
                    (Not String.IsNullOrWhiteSpace(_txtPassword2)) And
                    (_txtPassword1 = _txtPassword2) Then
                    UserSingleton.Instance.Password = _txtPassword2
                Else
                    UserSingleton.Instance.Password = Nothing
                End If
            End Set
        End Property

        Public Property DialogCommands As List(Of UICommand) = New List(Of UICommand)()

        Public Sub New()
            RegisterUICommand = New UICommand With {
                    .Caption = "OK",
                    .Command = New DelegateCommand(Of CancelEventArgs)(AddressOf OnRegisterCommandExecute, AddressOf OnRegisterCommandCanExecute),
                    .IsDefault = True,
                    .Id = MessageBoxResult.OK
                }
            CancelUICommand = New UICommand With {
                .Caption = "Annuleren",
                .Command = New DelegateCommand(Of CancelEventArgs)(AddressOf OnCancelCommandExecute, AddressOf OnCancelCommandCanExecute),
                .IsCancel = True,
                .Id = MessageBoxResult.Cancel
            }
            DialogCommands.Add(RegisterUICommand)
            DialogCommands.Add(CancelUICommand)
        End Sub

        ''' <summary>
        ''' Always empty, so there is never an object-level error; only the per-property check below
        ''' produces messages.
        ''' </summary>
        Public ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
            Get
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' Checks only txtPassword2, and only once both entries are non-blank, so a half-filled
        ''' form shows no error. Example: "abc" and "abd" return the mismatch text and set the
        ''' shared password to Nothing, while "abc" and "abc" return Nothing. Reading this property
        ''' can therefore change the shared user.
        ''' </summary>
        Public ReadOnly Default Property Item(ByVal name As String) As String Implements IDataErrorInfo.Item
            Get
                Dim result As String = Nothing
                If name = "txtPassword2" Then
                    If (Not String.IsNullOrWhiteSpace(txtPassword1)) And
                        (Not String.IsNullOrWhiteSpace(txtPassword2)) Then
                        If txtPassword1 <> txtPassword2 Then
                            result = "De ingevoerde wachtwoorden zijn niet gelijk aan elkaar, de wijziging kan niet worden doorgevoerd"
                            UserSingleton.Instance.Password = Nothing
                        End If
                    End If
                End If
                Return result
            End Get

        End Property

        Protected Property RegisterUICommand As UICommand

        Protected Property CancelUICommand As UICommand

        Private Sub OnRegisterCommandExecute(ByVal parameter As CancelEventArgs)
        End Sub

        ''' <summary>
        ''' Enabled exactly when the shared password is non-blank, and the entry setters set it only
        ''' when both entries match.
        ''' </summary>
        Private Function OnRegisterCommandCanExecute(ByVal parameter As CancelEventArgs) As Boolean
            Dim result As Boolean
            If Not String.IsNullOrWhiteSpace(UserSingleton.Instance.Password) Then
                result = True
            Else
                result = False
            End If
            Return result
        End Function

        Private Sub OnCancelCommandExecute(ByVal parameter As CancelEventArgs)
        End Sub

        Private Function OnCancelCommandCanExecute(ByVal parameter As CancelEventArgs) As Boolean
            Return True
        End Function
#Region "Properties"
        Private _txtPassword1 As String

        Private _txtPassword2 As String

#End Region
    End Class
End Namespace
