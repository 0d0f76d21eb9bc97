' Backs a dialog that sets the license server address: the user enters an address, tests it, and
' can confirm only after a test has succeeded. The test stores the address in the registry, tries
' to obtain a floating license through it and releases that license again; on failure it clears
' the stored address. A shared finishedtesting flag links the test command to whether the confirm
' command is enabled, and Cancel resets both the flag and the stored address. Validation through
' IDataErrorInfo requires only that the address is non-blank.
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Text
Imports System.Windows
Imports System.Windows.Input
Imports DevExpress.Mvvm
Imports System.ComponentModel
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons


Namespace ViewModel
    Public Class SetLicenseServerAddressDialogViewModel
        Inherits ViewModelBase
        Implements IDataErrorInfo

        ''' <summary>
        ''' True when the combined check in Error yields no message, that is, when LicenseAddress is
        ''' non-blank.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return String.IsNullOrWhiteSpace([Error])
            End Get
        End Property



        Public ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
            Get
                Return Item(Nothing)
            End Get
        End Property

        ''' <summary>
        ''' A blank or null column name runs every rule, which is how Error gathers all messages; a
        ''' specific name runs only its own rule. Returns Nothing rather than an empty string when
        ''' nothing failed.
        ''' </summary>
        Public ReadOnly Default Property Item(ByVal columnName As String) As String Implements IDataErrorInfo.Item
            Get

                Dim stringBuilder As New StringBuilder()
                If (String.IsNullOrWhiteSpace(columnName)) Or (columnName = "LicenseAddress") Then
                    If String.IsNullOrWhiteSpace(LicenseAddress) Then
                        stringBuilder.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                    End If
                End If

                If stringBuilder.Length = 0 Then
                    Return Nothing
                End If
                Return stringBuilder.Remove(stringBuilder.Length - 1, 1).ToString()
            End Get
        End Property


        Public Property DialogCommands As List(Of UICommand) = New List(Of UICommand)()

        Private privateRegisterUICommand As UICommand
        Protected Property RegisterUICommand As UICommand
            Get
                Return privateRegisterUICommand
            End Get
            Private Set(value As UICommand)
                privateRegisterUICommand = value
            End Set
        End Property

        Protected Property CancelUICommand As UICommand

        Public Sub New()
            RegisterUICommand = New UICommand With {
                    .Caption = "Instellen",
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
        ''' Confirm is enabled only after a successful test, which has already saved the address to
        ''' the registry. Any exception here shows its message and sets Cancel, which keeps the
        ''' dialog open.
        ''' </summary>
        Private Sub OnRegisterCommandExecute(ByVal parameter As CancelEventArgs)
            Try

            Catch ex As Exception
                MsgBox(ex.Message)
                parameter.Cancel = True
            End Try


        End Sub

        Private _LicenseAddress As String
        Public Property LicenseAddress As String
            Get
                Return _LicenseAddress
            End Get
            Set(value As String)
                SetProperty(_LicenseAddress, value, Function() LicenseAddress)
            End Set
        End Property

        Public ReadOnly Property TestDatabaseConnectionCommand As ICommand
            Get

                If _TestDatabaseConnectionCommand Is Nothing Then
                    _TestDatabaseConnectionCommand = New DelegateCommand(AddressOf TestDatabaseConnectionCommand_Execute)
                End If

                Return _TestDatabaseConnectionCommand
            End Get
        End Property
        ''' <summary>
        ''' Shared across instances, so it is reset at the start of each test and on Cancel rather
        ''' than for each new dialog.
        ''' </summary>
        Private Shared finishedtesting As Boolean = False
        Private _TestDatabaseConnectionCommand As ICommand
        ''' <summary>
        ''' The first release drops any license still held, and any failure there is ignored.
        ''' Nothing is passed as the message and splash services. On success the license is released
        ''' again at once, so the test itself holds no license. An exception anywhere leaves the
        ''' flag False and shows no message.
        ''' </summary>
        Private Sub TestDatabaseConnectionCommand_Execute()
            finishedtesting = False

            Try
                Try
                    Licensing.ReleaseFloatingLicense()
                Catch ex As Exception

                End Try
                RegistrySettings.SaveRegistrySetting("LicenseServerAddress", LicenseAddress)
                Dim ims As DevExpress.Mvvm.IMessageBoxService = Nothing
                Dim iss As DevExpress.Mvvm.ISplashScreenService = Nothing
                If Licensing.LoadFloatingLicense(ims, iss) Then
                    MessageBox.Show("Succesvol verbinding gemaakt met de Factuur2King Licentie service", "Verbinding succesvol", MessageBoxButton.OK, MessageBoxImage.Information)
                    Licensing.ReleaseFloatingLicense()
                    finishedtesting = True
                Else
                    finishedtesting = False
                    ' Clears the saved address, so a failed test leaves no server address stored.
                    RegistrySettings.SaveRegistrySetting("LicenseServerAddress", "")
                End If
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Confirm stays disabled until a test succeeds; starting a new test or cancelling disables
        ''' it again.
        ''' </summary>
        Private Function OnRegisterCommandCanExecute(ByVal parameter As CancelEventArgs) As Boolean

            If finishedtesting Then
                Return True
            End If
            Return False
        End Function

        Private Sub OnCancelCommandExecute(ByVal parameter As CancelEventArgs)
            finishedtesting = False
            ' Clearing the registry entry removes the address saved by any earlier test.
            RegistrySettings.SaveRegistrySetting("LicenseServerAddress", "")
        End Sub

        Private Function OnCancelCommandCanExecute(ByVal parameter As CancelEventArgs) As Boolean
            Return True
        End Function
    End Class
End Namespace
