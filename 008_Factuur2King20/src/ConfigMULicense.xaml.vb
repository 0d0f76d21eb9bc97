' Fills the license screen's ConfigLicenseViewModel from registry values on load and hides the
' invoice portal fields when InvoicePortalLicense is False. The constructor publishes the
' DataContext view model through the shared ViewModel field. The Loaded handler always reads the
' license server address first, and reads the portal credentials only when the portal license is
' present.
Imports System.Windows
Imports System.Windows.Controls

Public Class ConfigMULicense

#Region "Public Properties"

    Public Shared ViewModel As ViewModel.ConfigLicenseViewModel

#End Region

#Region "Constructors"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ConfigMULicense.ViewModel = CType(Me.DataContext, ViewModel.ConfigLicenseViewModel)

    End Sub

#End Region
#Region "Eventhandlers"
    Private Sub ConfigMUDatabaseConfiguration_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Dim VM = CType(Me.DataContext, Factuur2King20.ViewModel.ConfigLicenseViewModel)

        VM.LicenseServerAddress = Factuur2King20.RegistrySettings.GetRegistryValue("LicenseServerAddress")

        'Check if invoiceportal License is invalid if not, supress portal license fields
        If SELVINIA.Common.Singletons.SELVINIALicense.Instance.InvoicePortalLicense = False Then
            InvoicePortalLabel.Visibility = Windows.Visibility.Collapsed
            lblInvoicePortalUser.Visibility = Windows.Visibility.Collapsed
            lblInvoicePortalPassword.Visibility = Windows.Visibility.Collapsed
            txtInvoicePortalUser.Visibility = Windows.Visibility.Collapsed
            txtInvoicePortalPassword.Visibility = Windows.Visibility.Collapsed

            ' Leaving here means the portal user and password are not set from the registry.
            Exit Sub
        End If

        VM.InvoicePortalUser = Factuur2King20.RegistrySettings.GetRegistryValue("InvoicePortalUser")
        Try
            ' A stored password that fails to decrypt is shown as its raw registry value.
            VM.InvoicePortalPassword = Factuur2King20.RegistrySettings.Decryptvalue(Factuur2King20.RegistrySettings.GetRegistryValue("InvoicePortalPassword"))
        Catch ex As Exception
            VM.InvoicePortalPassword = Factuur2King20.RegistrySettings.GetRegistryValue("InvoicePortalPassword")

        End Try


    End Sub

#End Region

End Class
