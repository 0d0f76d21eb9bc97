' Backs the login dialog. The constructor builds two dialog commands, sign-in and cancel, and
' exposes them through DialogCommands for the view to show as buttons. Each user field written
' through a property setter is also stored on the shared LoggedInUser instance. The sign-in
' command is enabled only while that shared instance holds a non-blank user name and a non-blank
' temporary password, so typing into the bound fields is what enables it.
Imports System.Windows


Imports DevExpress.Mvvm
Imports System.ComponentModel

Imports SELVINIA.Common.Singletons

Namespace ViewModel
    Public Class LoginDialogViewModel
        Inherits ViewModelBase


        Public Property DialogCommands As List(Of UICommand) = New List(Of UICommand)()
        Public Sub New()
            RegisterUICommand = New UICommand With {
                    .Caption = "Aanmelden",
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
        Protected Property RegisterUICommand As UICommand

        Protected Property CancelUICommand As UICommand

        ''' <summary>
        ''' Does no work itself; the chosen button is identified by its Id of MessageBoxResult.OK,
        ''' and the setters have already put the entered values on the shared user.
        ''' </summary>
        Private Sub OnRegisterCommandExecute(ByVal parameter As CancelEventArgs)
        End Sub

        ''' <summary>
        ''' Reads the shared LoggedInUser rather than the local fields; the two agree because the
        ''' setters below write both. Example: user name "admin" with a whitespace-only temporary
        ''' password gives False, because whitespace counts as empty.
        ''' </summary>
        Private Function OnRegisterCommandCanExecute(ByVal parameter As CancelEventArgs) As Boolean
            Dim result As Boolean
            If Not String.IsNullOrWhiteSpace(user.UserName) And Not String.IsNullOrWhiteSpace(user.TempPassword) Then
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

        ''' <summary>
        ''' Created once for the type, so every instance of this view model writes to the same
        ''' LoggedInUser object.
        ''' </summary>
        Private Shared ReadOnly user As LoggedInUser = LoggedInUser.Instance


        ''' <summary>
        ''' This setter and the ones below store the value locally and also assign it to the shared
        ''' user, without raising a change notification.
        ''' </summary>
        Public Property UserID As Integer
            Get
                Return _userID
            End Get
            Set(value As Integer)
                _userID = value
                user.UserID = value
            End Set
        End Property
        Public Property UserName As String
            Get
                Return _userName
            End Get
            Set(value As String)
                _userName = value
                user.UserName = value
            End Set
        End Property

        Public Property TempPassword As String
            Get
                Return _TempPassword
            End Get
            Set(value As String)
                _TempPassword = value
                user.TempPassword = value
            End Set
        End Property

        Public Property AllowedLogin As Boolean
            Get
                Return _allowedLogin
            End Get
            Set(value As Boolean)
                _allowedLogin = value
                user.AllowedLogin = value
            End Set
        End Property


        Public Property isAdmin As Boolean
            Get
                Return _isAdmin
            End Get
            Set(value As Boolean)
                _isAdmin = value
                user.isAdmin = value
            End Set
        End Property
        ''' <summary>
        ''' Unlike the properties above, this value stays in the view model and is not passed to the
        ''' shared user.
        ''' </summary>
        Public Property FocusPasswordField As Boolean
            Get
                Return _focusPasswordField
            End Get
            Set(value As Boolean)
                _focusPasswordField = value
            End Set
        End Property
        Private _focusPasswordField As Boolean
        Private _isAdmin As Boolean
        Private _allowedLogin As Boolean
        Private _userName As String
        Private _userID As Integer
        Private _TempPassword As String
    End Class
End Namespace
