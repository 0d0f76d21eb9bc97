' Loads the stored database connection settings from the registry into the screen's
' ConfigMUDatabaseConfigurationViewModel when the control loads, and exposes that view model
' through a shared field.
Imports System.Windows
Imports System.Windows.Controls

Public Class ConfigMUDatabaseConfiguration

    Public Shared ViewModel As ViewModel.ConfigMUDatabaseConfigurationViewModel

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ConfigMUDatabaseConfiguration.ViewModel = CType(Me.DataContext, ViewModel.ConfigMUDatabaseConfigurationViewModel)

    End Sub

    Private Sub ConfigMUDatabaseConfiguration_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Dim VM = CType(Me.DataContext, Factuur2King20.ViewModel.ConfigMUDatabaseConfigurationViewModel)

        VM.DatabaseName = Factuur2King20.RegistrySettings.GetRegistryValue("DatabaseName")
        Try
            ' If decryption throws, the raw registry value is used as the password instead.
            VM.DatabasePassword = Factuur2King20.RegistrySettings.Decryptvalue(Factuur2King20.RegistrySettings.GetRegistryValue("DatabasePassword"))
        Catch ex As Exception
            VM.DatabasePassword = Factuur2King20.RegistrySettings.GetRegistryValue("DatabasePassword")
        End Try
        VM.DatabaseServer = Factuur2King20.RegistrySettings.GetRegistryValue("DatabaseServer")
        VM.DatabaseUsername = Factuur2King20.RegistrySettings.GetRegistryValue("DatabaseUserName")

    End Sub

End Class
