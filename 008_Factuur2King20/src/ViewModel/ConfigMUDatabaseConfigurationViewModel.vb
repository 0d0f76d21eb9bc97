' Lets the user edit, test and save the SQL Server connection settings kept in the registry. Each
' edited value is copied straight into the shared SetSQLDatabaseLocationDialog instance, and both
' commands read the connection string from that instance. The test command checks the database and
' raises SaveDatabaseChanges on success, and any later edit lowers it again. The save command
' writes the dialog's values back to the registry, encrypting the password and connection string,
' then flags that the user must log in again.
Imports System.Windows.Input
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.ViewModel
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums

Namespace ViewModel

    Public Class ConfigMUDatabaseConfigurationViewModel
        Inherits NavigationViewModelBase

        ''' <summary>
        ''' Looked up anew through GetService on each access, so it works only if the view has
        ''' registered a message box service.
        ''' </summary>
        Friend ReadOnly Property MessageBoxService() As IMessageBoxService
            Get
                Return GetService(Of IMessageBoxService)()
            End Get
        End Property

        Private ReadOnly Property SplashScreenService() As ISplashScreenService
            Get
                Return GetService(Of ISplashScreenService)()
            End Get
        End Property

        Private _databaseserver As String
        ''' <summary>
        ''' All four connection setters follow the same pattern: store and notify, mirror the value
        ''' into the dialog singleton, then clear SaveDatabaseChanges so a changed value has to be
        ''' tested again before it counts as verified.
        ''' </summary>
        Public Property DatabaseServer() As String
            Get
                Return _databaseserver
            End Get
            Set(ByVal value As String)
                SetProperty(_databaseserver, value, Function() DatabaseServer)
                SetSQLDatabaseLocationDialog.Instance.DatabaseServer = value
                SaveDatabaseChanges = False
            End Set
        End Property

        Private _databaseusername As String
        Public Property DatabaseUsername() As String
            Get
                Return _databaseusername
            End Get
            Set(ByVal value As String)
                SetProperty(_databaseusername, value, Function() DatabaseUsername)
                SetSQLDatabaseLocationDialog.Instance.DatabaseUsername = value
                SaveDatabaseChanges = False
            End Set
        End Property

        Private _databasepassword As String
        Public Property DatabasePassword() As String
            Get
                Return _databasepassword
            End Get
            Set(ByVal value As String)
                SetProperty(_databasepassword, value, Function() DatabasePassword)
                SetSQLDatabaseLocationDialog.Instance.DatabasePassword = value
                SaveDatabaseChanges = False
            End Set
        End Property

        Private _databasename As String
        Public Property DatabaseName() As String
            Get
                Return _databasename
            End Get
            Set(ByVal value As String)
                SetProperty(_databasename, value, Function() DatabaseName)
                SetSQLDatabaseLocationDialog.Instance.DatabaseName = value
                SaveDatabaseChanges = False
            End Set
        End Property

        Public Sub New()
            ' Only a SQL Server installation loads values here; for other database types the
            ' dialog keeps whatever it already held.
            If SELVINIAVersion.Instance.DBType = Enums.DatabaseType.SQLServer Then
                SetSQLDatabaseLocationDialog.Instance.DatabaseName = RegistrySettings.GetRegistryValue("DatabaseName")
                ' The stored password may be encrypted or plain; if decryption throws, the raw
                ' registry value is used as it is.
                Try
                    SetSQLDatabaseLocationDialog.Instance.DatabasePassword = RegistrySettings.Decryptvalue(RegistrySettings.GetRegistryValue("DatabasePassword"))
                Catch ex As Exception
                    SetSQLDatabaseLocationDialog.Instance.DatabasePassword = RegistrySettings.GetRegistryValue("DatabasePassword")
                End Try
                SetSQLDatabaseLocationDialog.Instance.DatabaseServer = RegistrySettings.GetRegistryValue("DatabaseServer")
                SetSQLDatabaseLocationDialog.Instance.DatabaseUsername = RegistrySettings.GetRegistryValue("DatabaseUsername")

                SaveDatabaseChanges = False
            End If
        End Sub

        Private _TestDatabaseConnectionCommand As ICommand
        Public ReadOnly Property TestDatabaseConnectionCommand As ICommand
            Get
                ' Created on first read and reused afterwards, so every binding gets the same
                ' command object.
                If _TestDatabaseConnectionCommand Is Nothing Then _TestDatabaseConnectionCommand = New DelegateCommand(AddressOf TestDatabaseConnectionCommand_Execute)
                Return _TestDatabaseConnectionCommand
            End Get
        End Property

        Private _SaveSQLSettingsCommand As ICommand
        Public ReadOnly Property SaveSQLSettingsCommand As ICommand
            Get
                If _SaveSQLSettingsCommand Is Nothing Then _SaveSQLSettingsCommand = New DelegateCommand(AddressOf SaveSQLSettingsCommand_Execute)
                Return _SaveSQLSettingsCommand
            End Get
        End Property

        ''' <summary>
        ''' Set True only by a successful connection test in this class; each connection-field
        ''' setter and the constructor reset it to False.
        ''' </summary>
        Private _SaveDatabaseChanges As Boolean
        Public Property SaveDatabaseChanges As Boolean
            Get
                Return _SaveDatabaseChanges
            End Get
            Set(ByVal value As Boolean)
                SetProperty(_SaveDatabaseChanges, value, Function() SaveDatabaseChanges)
            End Set
        End Property

        Private Sub TestDatabaseConnectionCommand_Execute()
            ' Cleared first so a failed or interrupted test leaves the current values unverified.
            SaveDatabaseChanges = False
            Dim ActualConnectionString As String
            Try
                ' The connection string as last saved, decrypted if possible, kept so a failed
                ' test can point the location dialog back at it.
                ActualConnectionString = RegistrySettings.Decryptvalue(RegistrySettings.GetRegistryValue("ConnectionString"))
            Catch ex As Exception
                ActualConnectionString = RegistrySettings.GetRegistryValue("ConnectionString")
            End Try


            Dim DatabaseLocationDialog As SetSQLDatabaseLocationDialog = SetSQLDatabaseLocationDialog.Instance
            Dim db As New Database() With {
                .ConnectionString = DatabaseLocationDialog.ConnectionString,
                                                  .DBType = SELVINIAVersion.Instance.DBType
            }

            Try
                ' Success is recognised from the returned text: a message containing
                ' "geïnstalleerd op" is shown as it is, and an empty string means the database was
                ' found. For example, "" shows "Database gevonden" and sets the flag to True.
                Dim result As String = Database.CheckDBExistOrCreate()
                If result.Contains("geïnstalleerd op") Then
                    MessageBoxService.ShowMessage(result, "Database", MessageButton.OK, MessageIcon.Information)
                    SaveDatabaseChanges = True
                ElseIf result = "" Then
                    MessageBoxService.ShowMessage("Database gevonden", "Database", MessageButton.OK, MessageIcon.Information)
                    SaveDatabaseChanges = True
                End If
                ' Any other non-empty text is a failure: an error is shown,
                ' SetDatabaseLocationDialog's location is set back to the saved connection string
                ' and the flag stays False.
                If result <> "" And Not result.Contains("geïnstalleerd op") Then
                    MessageBoxService.ShowMessage("Fout bij benaderen database", "Database", MessageButton.OK, MessageIcon.Error)
                    db.ConnectionString = ActualConnectionString
                    Dim x As SetDatabaseLocationDialog = SetDatabaseLocationDialog.GetInstance
                    x.DatabaseLocation = ActualConnectionString
                    SaveDatabaseChanges = False
                End If

            Catch ex As Exception
                ' An exception is handled like a failed check, showing its message and restoring
                ' the same saved location.
                MessageBoxService.ShowMessage(ex.Message, "Fout bij benaderen database", MessageButton.OK, MessageIcon.Error)
                db.ConnectionString = ActualConnectionString
                Dim x As SetDatabaseLocationDialog = SetDatabaseLocationDialog.GetInstance
                x.DatabaseLocation = ActualConnectionString
                SaveDatabaseChanges = False
            End Try

        End Sub

        ''' <summary>
        ''' Writes the dialog singleton's current values to the registry, not this view model's
        ''' backing fields. The password and the connection string built by the dialog are encrypted
        ''' before they are stored.
        ''' </summary>
        Private Sub SaveSQLSettingsCommand_Execute()
            Try
                Dim DatabaseLocationDialog As SetSQLDatabaseLocationDialog = SetSQLDatabaseLocationDialog.Instance
                Dim db As New Database() With {
                    .ConnectionString = DatabaseLocationDialog.ConnectionString,
                                                      .DBType = SELVINIAVersion.Instance.DBType
                }
                RegistrySettings.SaveRegistrySetting("DatabaseName", DatabaseLocationDialog.DatabaseName)
                RegistrySettings.SaveRegistrySetting("DatabaseServer", DatabaseLocationDialog.DatabaseServer)
                RegistrySettings.SaveRegistrySetting("DatabaseUserName", DatabaseLocationDialog.DatabaseUsername)
                RegistrySettings.SaveRegistrySetting("DatabasePassword", RegistrySettings.EncryptValue(DatabaseLocationDialog.DatabasePassword))
                RegistrySettings.SaveRegistrySetting("ConnectionString", RegistrySettings.EncryptValue(db.ConnectionString))
                MessageBoxService.ShowMessage("De wijzigingen zijn opgeslagen", "Database wijzigingen opgeslagen", MessageButton.OK, MessageIcon.Information)
                ' Reached only after all five registry writes and the confirmation message have
                ' completed without an exception.
                ConfigFeedback.Instance.UserNeedsToLoginAgain = True
            Catch ex As Exception
                ' Any exception during the writes is reported as missing administrator rights.
                ' Writes that completed before the failure are not rolled back and stay in the
                ' registry.
                MessageBoxService.ShowMessage(String.Format("Het wijzigen van deze instelling vereist administrator rechten, start Factuur2King opnieuw op{0}" +
                 "door met de rechtermuisknop op de programma snelkoppeling te klikken en{0}'Als administrator uitvoeren' te selecteren.", Environment.NewLine),
                                              "Factuur2King database instellingen kunnen niet worden opgeslagen", MessageButton.OK, MessageIcon.Error)
                Return
            End Try

        End Sub
    End Class
End Namespace
