' Lets the user pick the folder that holds the local .sdf database, stores a matching encrypted
' connection string in the registry, and checks the database found there. The folder text lives in
' DatabaseLocation. It is filled at construction from the SetDatabaseLocationDialog singleton, and
' then changed either through the shared folder browser or by the install-folder command.
' SetSUDatabaseLocationCommand rebuilds the full connection string from that folder and writes it
' to both the singleton and the registry. It then runs the database check under a splash screen
' and shows one of three messages, putting the earlier folder back when the check reports an
' error.
Imports System.Windows.Forms
Imports System.Windows.Input
Imports DevExpress.Data.Filtering
Imports DevExpress.Mvvm
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports Factuur2King20.RegistrySettings
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Licensing

Namespace ViewModel
    Public Class ConfigDatabaseConfigurationViewModel
        Inherits NavigationViewModelBase
        ''' <summary>
        ''' Shared, so one dialog object serves every instance of this view model, and its
        ''' SelectedPath carries over between openings.
        ''' </summary>
        Public Shared setDatabaseLocation As New FolderBrowserDialog()
        ''' <summary>
        ''' Looked up through GetService on every read instead of being cached.
        ''' </summary>
        Friend ReadOnly Property MessageBoxService As IMessageBoxService
            Get
                Return GetService(Of IMessageBoxService)()
            End Get
        End Property

        Private ReadOnly Property SplashScreenService As ISplashScreenService
            Get
                Return GetService(Of ISplashScreenService)()
            End Get
        End Property
        Public Sub New()
            Dim _SetDatabaseLocationDialog As SetDatabaseLocationDialog = SetDatabaseLocationDialog.GetInstance
            ' Reduces the stored connection string to its folder: for example "Data
            ' Source=C:\Data\" followed by either known .sdf file name becomes "C:\Data". Only
            ' these two file names are stripped, so any other file name stays part of the text.
            _databaselocation = _SetDatabaseLocationDialog.DatabaseLocation.Replace("Data Source=", "").Replace("\Factuur2King.sdf", "").Replace("\Factuur2KingMU.sdf", "")
        End Sub

        Dim _databaselocation As String
        Public Property DatabaseLocation As String
            Get
                Return _databaselocation
            End Get

            Set(value As String)
                ' SetProperty updates the field and raises PropertyChanged only when the new value
                ' differs from the current one.
                SetProperty(_databaselocation, value, Function() DatabaseLocation)
            End Set
        End Property



        Private _SelectFolderCommand As ICommand
        Public ReadOnly Property SelectFolderCommand() As ICommand
            Get

                If _SelectFolderCommand Is Nothing Then _SelectFolderCommand = New DelegateCommand(AddressOf SelectFolderCommand_Execute)
                Return _SelectFolderCommand
            End Get
        End Property
        Private Sub SelectFolderCommand_Execute()
            Dim result = setDatabaseLocation.ShowDialog()
            ' Cancelling the dialog leaves DatabaseLocation unchanged; only OK copies the chosen
            ' path.
            If result <> DialogResult.OK Then Return
            DatabaseLocation = setDatabaseLocation.SelectedPath
        End Sub



        Private _SetInstallFolderCommand As ICommand
        Public ReadOnly Property SetInstallFolderCommand() As ICommand
            Get

                If _SetInstallFolderCommand Is Nothing Then _SetInstallFolderCommand = New DelegateCommand(AddressOf SetInstallFolderCommand_Execute)
                Return _SetInstallFolderCommand
            End Get
        End Property
        Private Sub SetInstallFolderCommand_Execute()
            ' Uses the folder the running executable was started from.
            DatabaseLocation = My.Application.Info.DirectoryPath
        End Sub


        Private _SetSUDatabaseLocationCommand As ICommand
        Public ReadOnly Property SetSUDatabaseLocationCommand() As ICommand
            Get

                If _SetSUDatabaseLocationCommand Is Nothing Then _SetSUDatabaseLocationCommand = New DelegateCommand(AddressOf SetSUDatabaseLocationCommand_Execute)
                Return _SetSUDatabaseLocationCommand
            End Get
        End Property
        ''' <summary>
        ''' The order matters: the old folder is captured first, the new connection string is
        ''' written, and only then is the database checked, so that a failed check can put the old
        ''' folder back.
        ''' </summary>
        Private Sub SetSUDatabaseLocationCommand_Execute()

            ' sVal keeps the folder of the connection string currently in the registry; if the
            ' decrypted value is Nothing it stays Nothing, and a later error clears the setting
            ' instead of restoring it.
            Dim sVal = Decryptvalue(RegistrySettings.GetRegistryValue("ConnectionString"))
            If sVal IsNot Nothing Then sVal = sVal.Replace("Data Source=", "").Replace("\Factuur2King.sdf", "").Replace("\Factuur2KingMU.sdf", "")
            SplashScreenService.ShowSplashScreen()
            SplashScreenService.SetSplashScreenState("Controleren database locatie...")
            Try
                ' The MU type with SQL Server Compact gets the MU .sdf file name, and every other
                ' combination gets the other one; for example DatabaseLocation "D:\Db" becomes
                ' "Data Source=D:\Db\" followed by that file name. The singleton is updated too,
                ' so view models constructed afterwards start from the new folder.
                If SELVINIAVersion.Instance.Type = SELVINIAType.MU And SELVINIAVersion.Instance.DBType = DatabaseType.SQLCeCompact Then
                    Dim _SetDatabaseLocationDialog As SetDatabaseLocationDialog = SetDatabaseLocationDialog.GetInstance
                    _SetDatabaseLocationDialog.DatabaseLocation = String.Format("Data Source={0}\Factuur2KingMU.sdf", DatabaseLocation)
                    RegistrySettings.SaveRegistrySetting("ConnectionString", EncryptValue(_SetDatabaseLocationDialog.DatabaseLocation))
                Else
                    Dim _SetDatabaseLocationDialog As SetDatabaseLocationDialog = SetDatabaseLocationDialog.GetInstance
                    _SetDatabaseLocationDialog.DatabaseLocation = String.Format("Data Source={0}\Factuur2King.sdf", DatabaseLocation)
                    RegistrySettings.SaveRegistrySetting("ConnectionString", EncryptValue(_SetDatabaseLocationDialog.DatabaseLocation))
                End If
            Catch ex As Exception
                ' Any exception while storing is reported as missing administrator rights, and the
                ' method returns before the database is checked.
                SplashScreenService.HideSplashScreen()
                MessageBoxService.ShowMessage(String.Format("Het wijzigen van deze instelling vereist administrator rechten, start Factuur2King opnieuw op{0}" _
                                                            & "door met de rechtermuisknop op de programma snelkoppeling te klikken en{0}" _
                                                            & "'Als administrator uitvoeren' te selecteren", Environment.NewLine), "Factuur2King database locatie kan niet worden opgeslagen", MessageButton.OK, MessageIcon.Information)
                Return
            End Try
            Dim _Database As New Database
            ' The connection string is read back from the registry, so the object gets exactly
            ' what was just stored.
            _Database.ConnectionString = Decryptvalue(RegistrySettings.GetRegistryValue("ConnectionString"))
            _Database.DBType = SELVINIAVersion.Instance.DBType

            Try
                ' The returned text decides the outcome: text containing the created or installed
                ' phrase is informational, an empty string means the database was found, and any
                ' other text is an error.
                Dim sDbCheck = Database.CheckDBExistOrCreate
                If sDbCheck.Contains("Database aangemaakt in") Or sDbCheck.Contains("geïnstalleerd op")
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.ShowMessage(sDbCheck, "Database", MessageButton.OK, MessageIcon.Information)
                End If
                If sDbCheck = "" Then
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.ShowMessage("Database gevonden in aangegeven locatie", "Database gevonden", MessageButton.OK, MessageIcon.Information)
                End If
                ' This branch covers every non-empty text that matched neither phrase checked
                ' above.
                If sDbCheck <> "" And Not (sDbCheck.Contains("Database aangemaakt in") Or sDbCheck.Contains("geïnstalleerd op"))
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.ShowMessage(sDbCheck, "Fout bij benaderen database", MessageButton.OK, MessageIcon.Error)
                    ' On error, the previous folder is written back so the rejected location does
                    ' not stay in the registry. With no previous folder the location is cleared.
                    If String.IsNullOrEmpty(sVal) Then
                        RegistrySettings.SaveRegistrySetting("ConnectionString", "")
                    ElseIf SELVINIAVersion.Instance.Type = SELVINIAType.MU And SELVINIAVersion.Instance.DBType = DatabaseType.SQLCeCompact Then
                        Dim _SetDatabaseLocationDialog As SetDatabaseLocationDialog = SetDatabaseLocationDialog.GetInstance
                        _SetDatabaseLocationDialog.DatabaseLocation = String.Format("Data Source={0}\Factuur2KingMU.sdf", sVal)
                        RegistrySettings.SaveRegistrySetting("ConnectionString", EncryptValue(_SetDatabaseLocationDialog.DatabaseLocation))
                    Else
                        Dim _SetDatabaseLocationDialog As SetDatabaseLocationDialog = SetDatabaseLocationDialog.GetInstance
                        _SetDatabaseLocationDialog.DatabaseLocation = String.Format("Data Source={0}\Factuur2King.sdf", sVal)
                        RegistrySettings.SaveRegistrySetting("ConnectionString", EncryptValue(_SetDatabaseLocationDialog.DatabaseLocation))
                    End If
                End If


            Catch ex As Exception
                ' In this path the registry keeps the newly written location.
                SplashScreenService.HideSplashScreen()
                MessageBoxService.ShowMessage(ex.Message, "Fout bij benaderen database", MessageButton.OK, MessageIcon.Error)
            End Try
        End Sub
    End Class
End Namespace
