' Startup check that makes sure the application has a usable database connection string before
' continuing. The constructor stores the splash, message box and dialog services and the start
' screen view model in shared properties, which the shared helpers and GetDatabaseLocation then
' use. GetDatabaseLocation saves any pending configuration edit, confirms the registry can be
' written, and reads the stored connection string. If no location is known yet, it prompts in a
' loop until a usable string exists, then asks Database to check or create the database. A False
' result means the main window has been closed and startup should stop.
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.UI
Imports DevExpress.Utils
Imports DevExpress.Xpf.WindowsUI
Imports DevExpress.Xpf.Core
Imports SELVINIA.Enums
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Common.Model
Imports Factuur2King20.ViewModel


''' <summary>
''' All state is shared, so each new instance overwrites the services and view model used by every
''' caller, including the shared helpers.
''' </summary>
Public Class LoadDatabaseConnection

    Protected Shared Property SetSQLDatabaseLocationDialogViewModel As SetSQLDatabaseLocationDialogViewModel

    Protected Shared Property SplashScreenService As ISplashScreenService

    Protected Shared Property MessageBoxService As IMessageBoxService

    Protected Shared Property DialogService As IDialogService

    Protected Shared Property DialogService_SetSQL As IDialogService

    Protected Shared Property ParentViewModel As StartScreenViewModel

    Public Sub New(SplashScreen As DevExpress.Mvvm.ISplashScreenService, MessageBox As DevExpress.Mvvm.IMessageBoxService, Dialog As DevExpress.Mvvm.IDialogService, Dialog_SetSQL As DevExpress.Mvvm.IDialogService, ParentViewModel As StartScreenViewModel)
        ' A fresh SQL Server dialog view model is created per construction; its DialogCommands and
        ' its instance are both handed to the SQL dialog service later.
        SetSQLDatabaseLocationDialogViewModel = New ViewModel.SetSQLDatabaseLocationDialogViewModel
        SplashScreenService = SplashScreen
        MessageBoxService = MessageBox
        DialogService = Dialog
        DialogService_SetSQL = Dialog_SetSQL
        LoadDatabaseConnection.ParentViewModel = ParentViewModel
    End Sub

    ''' <summary>
    ''' Runs first in GetDatabaseLocation so an edited configuration is written before the registry
    ''' is copied and cleared.
    ''' </summary>
    Private Shared Sub SaveConfigIfHasBeenEdited()
        'SaveConfig after loading of ConfigUserControl is finished(cause of datacontextchanged)
        If ConfigFeedback.Instance.HasConfigBeenEdited Then
            If ConfigFeedback.Instance.EditedConfiguration IsNot Nothing Then
                ' The splash is hidden first so any message box raised while saving is not covered
                ' by it.
                SplashScreenService.HideSplashScreen()
                SaveConfiguration.SaveConfig(True, ConfigFeedback.Instance.EditedConfiguration, MessageBoxService, False)
            End If
            ' The flag is reset even when EditedConfiguration is Nothing, so a half-finished edit
            ' is never retried.
            ConfigFeedback.Instance.HasConfigBeenEdited = False
        End If
    End Sub

    <SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
    <SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")>
    Private Shared Function CheckRegistrySettingsWriteable() As Boolean
        ' CopyAndThenClearMySettings both moves the settings and proves write access; a returned
        ' reason counts as failure.
        Try
            Dim failureReason As String = RegistrySettings.CopyAndThenClearMySettings()
            If failureReason IsNot String.Empty Then
                ' Every failure path follows the same order: hide the splash, show the error,
                ' close the main window, return False.
                SplashScreenService.HideSplashScreen()
                MessageBoxService.Show(String.Format("Het opslaan van de configuratie instellingen in het Windows register is mislukt,{1} met de volgende reden: {0}", failureReason, Environment.NewLine), "Applicatie instellingen kunnen niet worden opgeslagen", MessageBoxButton.OK, MessageBoxImage.Error)
                Try
                    ' An InvalidOperationException from Close is swallowed so the method still
                    ' returns False instead of crashing startup.
                    Application.Current.MainWindow.Close()
                Catch ex As InvalidOperationException

                End Try
                Return False
            End If
        Catch e As System.Security.SecurityException
            SplashScreenService.HideSplashScreen()
            MessageBoxService.Show(String.Format("Voer Factuur2King uit met administrator rechten door met de rechtermuisknop op de programma{0}snelkoppeling te klikken en 'Als administrator uitvoeren' te selecteren.", Environment.NewLine), "Applicatie instellingen kunnen niet worden opgeslagen", MessageBoxButton.OK, MessageBoxImage.Error)
            Try
                Application.Current.MainWindow.Close()
            Catch ex As InvalidOperationException

            End Try
            Return False
        Catch e As System.UnauthorizedAccessException
            SplashScreenService.HideSplashScreen()
            MessageBoxService.Show(String.Format("Voer Factuur2King uit met administrator rechten door met de rechtermuisknop op{0}de programma snelkoppeling te klikken en 'Als administrator uitvoeren' te selecteren.", Environment.NewLine), "Applicatie instellingen kunnen niet worden opgeslagen", MessageBoxButton.OK, MessageBoxImage.Error)
            Try
                Application.Current.MainWindow.Close()
            Catch ex As InvalidOperationException

            End Try
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns True to let startup continue and False only after the main window has been closed. A
    ''' database access error is reported but still returns True.
    ''' </summary>
    Public Function GetDatabaseLocation() As Boolean

        SaveConfigIfHasBeenEdited()

        'check if registry keys can be written. For later settings
        If CheckRegistrySettingsWriteable() = False Then
            Return False
        End If

        ' The singleton's DatabaseLocation is the marker for an already resolved connection, both
        ' on entry and after the prompts.
        Dim view = SetDatabaseLocationDialog.GetInstance

        'set SQLConnection from registry
        Dim SQLConnection As String
        ' The stored value may be encrypted or plain text; if decrypting throws, the raw registry
        ' value is used as is.
        Try
            SQLConnection = RegistrySettings.Decryptvalue(RegistrySettings.GetRegistryValue("ConnectionString"))
        Catch ex As Exception
            SQLConnection = RegistrySettings.GetRegistryValue("ConnectionString")
        End Try

        ' The model is filled again once the final string has been re-read from the registry.
        Dim databaseModel = New Database With {.ConnectionString = SQLConnection, .DBType = CInt(SELVINIAVersion.Instance.DBType)}

        'convert old connectionstrings to none
        If SELVINIAVersion.Instance.DBType = DatabaseType.SQLServer Then
            If Not String.IsNullOrWhiteSpace(SQLConnection) Then
                If SQLConnection.Contains("Factuur2King.sdf") Or SQLConnection.Contains("Factuur2KingMU.sdf") Then
                    SQLConnection = ""
                End If
            End If
        ElseIf SELVINIAVersion.Instance.DBType = DatabaseType.SQLCeCompact Then
            If Not String.IsNullOrWhiteSpace(SQLConnection) Then
                If SQLConnection.Contains("Initial Catalog") Then
                    SQLConnection = ""
                End If
            End If
        End If

        'Check if database location is filled in. If not give application a location else stop getting location SQL
        'check if database location already been filled in (because of testrun(phantom)/updates)
        If Not String.IsNullOrWhiteSpace(view.DatabaseLocation) Then
            Return True
        Else
            'check if registry connectionstring has the correct .sdf location. if not make this ""
            If SELVINIAVersion.Instance.DBType = DatabaseType.SQLCeCompact Then
                ' The MU edition must point at Factuur2KingMU.sdf and the others at
                ' Factuur2King.sdf. "Factuur2KingMU.sdf" does not contain "Factuur2King.sdf", so
                ' each check only catches the other edition's file.
                If SELVINIAVersion.Instance.Type = SELVINIAType.MU Then
                    If SQLConnection.Contains("Factuur2King.sdf") Then
                        SQLConnection = ""
                    End If
                ElseIf Not SELVINIAVersion.Instance.Type = SELVINIAType.MU Then
                    If SQLConnection.Contains("Factuur2KingMU.sdf") Then
                        SQLConnection = ""
                    End If
                End If

                ' Loops until a connection string is built. Cancel ends the loop by returning,
                ' while OK with an empty location or any other result shows the dialog again.
                While SQLConnection = ""

                    Try
                        ' Clearing the stored value before each prompt also tests write access; if
                        ' it fails, startup stops with the administrator message.
                        RegistrySettings.SaveRegistrySetting("ConnectionString", "")
                    Catch ex As Exception
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.Show(String.Format("Voer Factuur2King uit met administrator rechten door met de rechtermuisknop op{0}de programma snelkoppeling te klikken en 'Als administrator uitvoeren' te selecteren.", Environment.NewLine), "Applicatie instellingen kunnen niet worden opgeslagen", MessageBoxButton.OK, MessageBoxImage.Error)
                        Try
                            Application.Current.MainWindow.Close()
                        Catch ex1 As InvalidOperationException

                        End Try
                        Return False
                    End Try
                    ' The splash is hidden and the main window brought forward so the modal
                    ' dialog, owned by ParentViewModel, is visible and focused.
                    SplashScreenService.HideSplashScreen()
                    Application.Current.MainWindow.Activate()
                    Application.Current.MainWindow.Focus()
                    Dim result As MessageResult
                    result = DialogService.ShowDialog(MessageButton.OKCancel, "Database opslaglocatie ontbreekt", "SetDatabaseLocation", Nothing, ParentViewModel)
                    If result = MessageResult.OK Then
                        ' The chosen folder gets the edition's file name appended, for example
                        ' "C:\Data" in MU gives "Data Source=C:\Data\Factuur2KingMU.sdf", and is
                        ' stored encrypted.
                        Dim view2 = SetDatabaseLocationDialog.GetInstance
                        'check if something has been filled in correctly
                        If view2.DatabaseLocation = "" Then
                        Else
                            'check per version SELVINIA
                            'build database filelocation correctly
                            If SELVINIAVersion.Instance.Type = SELVINIAType.MU And SELVINIAVersion.Instance.DBType = DatabaseType.SQLCeCompact Then
                                'Selvinia MU
                                SQLConnection = "Data Source=" & view2.DatabaseLocation & "\Factuur2KingMU.sdf"
                            Else
                                'selvinia uc or LOSG
                                SQLConnection = "Data Source=" & view2.DatabaseLocation & "\Factuur2King.sdf"
                            End If
                            'save registrysetting
                            RegistrySettings.SaveRegistrySetting("ConnectionString", RegistrySettings.EncryptValue(SQLConnection))
                            ' Setting the location makes the string non-empty, which ends the
                            ' loop, and marks the connection as resolved for later calls.
                            view.DatabaseLocation = SQLConnection

                        End If
                    ElseIf result = MessageResult.Cancel Then
                        Try
                            Application.Current.MainWindow.Close()
                        Catch ex1 As InvalidOperationException

                        End Try
                        Return False
                    End If
                End While
            ElseIf SELVINIAVersion.Instance.DBType = DatabaseType.SQLServer Then
                ' SQL Server mode asks for login details in a loop instead of a folder.
                While SQLConnection = ""
                    Try
                        RegistrySettings.SaveRegistrySetting("ConnectionString", "")
                    Catch ex As Exception
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.Show(String.Format("Voer Factuur2King uit met administrator rechten door met de rechtermuisknop op{0}de programma snelkoppeling te klikken en 'Als administrator uitvoeren' te selecteren.", Environment.NewLine), "Applicatie instellingen kunnen niet worden opgeslagen", MessageBoxButton.OK, MessageBoxImage.Error)
                        Try
                            Application.Current.MainWindow.Close()
                        Catch ex1 As InvalidOperationException

                        End Try
                        Return False
                    End Try
                    SplashScreenService.HideSplashScreen()
                    Application.Current.MainWindow.Activate()
                    Application.Current.MainWindow.Focus()
                    ' A Nothing result (dialog closed without a command) repeats the prompt. The
                    ' "Instellen" command carries the full connection string in its Tag, and any
                    ' other command closes the application.
                    Dim resultaat As UICommand = DialogService_SetSQL.ShowDialog(SetSQLDatabaseLocationDialogViewModel.DialogCommands, "Geef Factuur2King database inloggegevens op", SetSQLDatabaseLocationDialogViewModel)
                    'check if something has been filled in correctly
                    If resultaat IsNot Nothing Then
                        If resultaat.Caption.ToString = "Instellen" Then
                            'name of the database is obtained
                            RegistrySettings.SaveRegistrySetting("ConnectionString", RegistrySettings.EncryptValue(CStr(resultaat.Tag)))
                            SQLConnection = CStr(resultaat.Tag)
                        Else
                            'close app
                            Try
                                Application.Current.MainWindow.Close()
                            Catch ex1 As InvalidOperationException

                            End Try
                            Return False
                        End If
                    End If
                End While
            End If
            ' The value is re-read from the registry so the model uses exactly what was persisted,
            ' with the same decrypt-or-raw fallback as at the start.
            Try
                SQLConnection = RegistrySettings.Decryptvalue(RegistrySettings.GetRegistryValue("ConnectionString"))
            Catch ex As Exception
                SQLConnection = RegistrySettings.GetRegistryValue("ConnectionString")
            End Try
            databaseModel.ConnectionString = SQLConnection
            'give correct db type
            databaseModel.DBType = CInt(SELVINIAVersion.Instance.DBType)
            Try
                ' CheckDBExistOrCreate signals through its text. An empty string means success,
                ' and text with "Database aangemaakt in" or "geïnstalleerd op" is informational.
                ' Any other text is an error.
                Dim databaseErrorMessage As String = Database.CheckDBExistOrCreate()
                ' The location is recorded before the message is inspected, so it stays set even
                ' after an error message; if the call throws, it is not set.
                view.DatabaseLocation = SQLConnection
                If databaseErrorMessage.Contains("Database aangemaakt in") Or databaseErrorMessage.Contains("geïnstalleerd op") Then
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.Show(databaseErrorMessage, "Database", MessageBoxButton.OK, MessageBoxImage.Information)
                    ' After an informational message the splash is shown again because startup
                    ' carries on. After an error it stays hidden.
                    SplashScreenService.ShowSplashScreen()
                End If
                If Not databaseErrorMessage = "" AndAlso Not (databaseErrorMessage.Contains("Database aangemaakt in") Or databaseErrorMessage.Contains("geïnstalleerd op")) Then
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.Show(databaseErrorMessage, "Fout bij benaderen database", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            Catch ex As Exception
                SplashScreenService.HideSplashScreen()
                MessageBoxService.Show(ex.Message, "Fout bij benaderen database", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End If

        ' Reached after any database outcome, including errors, so the caller continues startup.
        Return True

    End Function

End Class
