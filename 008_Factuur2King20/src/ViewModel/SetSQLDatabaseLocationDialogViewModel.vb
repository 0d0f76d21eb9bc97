' Backs a dialog that configures the SQL database: the user enters server, database name, user
' name and password, tests the connection, and can confirm only after a test has succeeded. Each
' field setter raises a change notification, copies the value to the SetSQLDatabaseLocationDialog
' instance whose ConnectionString is used for testing and saving, and resets the shared
' testsuccessful flag, so any edit after a test disables confirm again. Confirming writes the
' settings to the registry and hands the connection string on through the command's Tag.
' Validation through IDataErrorInfo requires all four fields to be non-blank.
Imports System.Data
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
    Public Class SetSQLDatabaseLocationDialogViewModel
        Inherits ViewModelBase
        Implements IDataErrorInfo

        ''' <summary>
        ''' True when Error, which runs all four checks, yields no message.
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
        ''' A blank or null column name runs every check, which is how Error collects all messages;
        ''' a named field runs only its own check. Example: with only DatabaseName blank,
        ''' Item("DatabaseName") and Error both return the required-field message, while
        ''' Item("DatabaseServer") returns Nothing. With all four fields blank, Error contains the
        ''' message four times.
        ''' </summary>
        Public ReadOnly Default Property Item(ByVal columnName As String) As String Implements IDataErrorInfo.Item
            Get

                Dim stringBuilder As New StringBuilder()
                If (String.IsNullOrWhiteSpace(columnName)) Or (columnName = "DatabaseName") Then
                    If String.IsNullOrWhiteSpace(DatabaseName) Then
                        stringBuilder.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                    End If
                End If
                If (String.IsNullOrWhiteSpace(columnName)) Or (columnName = "DatabasePassword") Then
                    If String.IsNullOrWhiteSpace(DatabasePassword) Then
                        stringBuilder.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                    End If
                End If
                If (String.IsNullOrWhiteSpace(columnName)) Or (columnName = "DatabaseServer") Then
                    If String.IsNullOrWhiteSpace(DatabaseServer) Then
                        stringBuilder.Append("Verplicht veld mag niet leeg zijn" & vbNewLine)
                    End If
                End If
                If (String.IsNullOrWhiteSpace(columnName)) Or (columnName = "DatabaseUsername") Then
                    If String.IsNullOrWhiteSpace(DatabaseUsername) Then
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

        Protected Property RegisterUICommand As UICommand

        Private privateCancelUICommand As UICommand
        Protected Property CancelUICommand As UICommand
            Get
                Return privateCancelUICommand
            End Get
            Private Set(value As UICommand)
                privateCancelUICommand = value
            End Set
        End Property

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
        ''' Reads the values from the dialog instance rather than from the local fields; the setters
        ''' keep the two in step. The password is encrypted before it is stored, and the connection
        ''' string, which includes the password, is also stored encrypted.
        ''' </summary>
        Private Sub OnRegisterCommandExecute(ByVal parameter As CancelEventArgs)
            Try
                Dim databaseserversettingsWindow As SetSQLDatabaseLocationDialog = SetSQLDatabaseLocationDialog.Instance
                RegistrySettings.SaveRegistrySetting("DatabaseName", databaseserversettingsWindow.DatabaseName)
                RegistrySettings.SaveRegistrySetting("DatabaseServer", databaseserversettingsWindow.DatabaseServer)
                RegistrySettings.SaveRegistrySetting("DatabaseUserName", databaseserversettingsWindow.DatabaseUsername)
                RegistrySettings.SaveRegistrySetting("DatabasePassword", RegistrySettings.EncryptValue(databaseserversettingsWindow.DatabasePassword))

                ' Example: server "srv", database "selvinia", user "sa" and password "pw" give "Data
                ' Source=srv;Initial Catalog=selvinia;Persist Security Info=True;User
                ' ID=sa;Password=pw".
                Dim ConnectionstringNew = databaseserversettingsWindow.ConnectionString
                RegistrySettings.SaveRegistrySetting("ConnectionString", RegistrySettings.EncryptValue(ConnectionstringNew))
                ' The Tag carries the unencrypted connection string on the OK command, where
                ' readers of the chosen UICommand can find it.
                RegisterUICommand.Tag = ConnectionstringNew
            Catch ex As Exception
                MsgBox(ex.Message)
                ' Setting Cancel keeps the dialog open; any settings written before the failure
                ' remain in the registry.
                parameter.Cancel = True
            End Try


        End Sub

        Private _databaseserver As String
        Public Property DatabaseServer As String
            Get
                Return _databaseserver
            End Get
            Set(value As String)
                SetProperty(_databaseserver, value, Function() DatabaseServer)
                ' Every field change resets the test result, so confirm requires a new test of the
                ' new values.
                testsuccessful = False
                SetSQLDatabaseLocationDialog.Instance.DatabaseServer = value
            End Set
        End Property
        Private _databaseusername As String
        Public Property DatabaseUsername As String
            Get
                Return _databaseusername
            End Get
            Set(value As String)
                SetProperty(_databaseusername, value, Function() DatabaseUsername)
                testsuccessful = False
                SetSQLDatabaseLocationDialog.Instance.DatabaseUsername = value
            End Set
        End Property
        Private _databasepassword As String
        Public Property DatabasePassword As String
            Get
                Return _databasepassword
            End Get
            Set(value As String)
                SetProperty(_databasepassword, value, Function() DatabasePassword)
                testsuccessful = False
                SetSQLDatabaseLocationDialog.Instance.DatabasePassword = value
            End Set
        End Property
        Private _databasename As String
        Public Property DatabaseName As String
            Get
                Return _databasename
            End Get
            Set(value As String)
                SetProperty(_databasename, value, Function() DatabaseName)
                testsuccessful = False
                SetSQLDatabaseLocationDialog.Instance.DatabaseName = value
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
        'Database connection 
        Private Shared testsuccessful As Boolean = False
        Private _TestDatabaseConnectionCommand As ICommand
        ''' <summary>
        ''' Configures a Database with the dialog's connection string and the DBType from
        ''' SELVINIAVersion, then calls the shared CheckDBExistOrCreate. Its text result falls into
        ''' one of three cases. Text containing "geïnstalleerd op" is shown as information and
        ''' counts as success. Any other non-empty text is shown as an error and does not count. An
        ''' empty string is reported as a found database and counts as success. An exception shows
        ''' its message and leaves the flag False.
        ''' </summary>
        Private Sub TestDatabaseConnectionCommand_Execute()
            testsuccessful = False

            ' Uses the dialog instance's connection string, which the field setters keep up to
            ' date.
            Dim databaseserversettingsWindow As SetSQLDatabaseLocationDialog = SetSQLDatabaseLocationDialog.Instance
            Dim x As New Database With {
                .ConnectionString = databaseserversettingsWindow.ConnectionString,
                .DBType = SELVINIAVersion.Instance.DBType
            }

            Try
                Dim y As String = Database.CheckDBExistOrCreate()
                ' The two checks below exclude this case and each other, so a non-null result
                ' shows exactly one message.
                If y.Contains("geïnstalleerd op") Then
                    MessageBox.Show(y, "Database", MessageBoxButton.OK, MessageBoxImage.Information)
                    testsuccessful = True
                End If
                If y <> "" And Not y.Contains("geïnstalleerd op") Then
                    MessageBox.Show(y, "Fout bij benaderen database", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
                If y = "" Then
                    MessageBox.Show("Factuur2King database gevonden", "Database gevonden", MessageBoxButton.OK, MessageBoxImage.Information)
                    testsuccessful = True
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Fout bij benaderen database", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try


        End Sub
        ''' <summary>
        ''' Enabled only when the latest test succeeded and no field has changed since.
        ''' </summary>
        Private Function OnRegisterCommandCanExecute(ByVal parameter As CancelEventArgs) As Boolean

            If testsuccessful Then
                Return True
            End If
            Return False
        End Function

        Private Sub OnCancelCommandExecute(ByVal parameter As CancelEventArgs)
            ' Sets up a Database with an empty connection string and the current DBType;
            ' cancelling writes nothing to the registry.
            Dim x As New Database With {
                .ConnectionString = "",
                .DBType = SELVINIAVersion.Instance.DBType
            }


        End Sub

        Private Function OnCancelCommandCanExecute(ByVal parameter As CancelEventArgs) As Boolean
            Return True
        End Function
    End Class
End Namespace
