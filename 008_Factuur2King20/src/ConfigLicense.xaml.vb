Imports System.Windows
Imports System.Windows.Controls

Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums.Enums


''' <summary>
'''  The configuration of the licenses with respect to the Portal.
'''  IsInvoicePortal If visible or not depends from type of License.
''' </summary>
''' <remarks></remarks>
Partial Public Class ConfigLicense


    Private Sub ConfigLicense_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        'Check if invoiceportal License is valid and version type is not SU, if not supress portal license fields
        If (SELVINIALicense.Instance.InvoicePortalLicense = False) Or SELVINIAVersion.Instance.Type = SELVINIAType.SU Then
            ' Portal fields are hidden rather than disabled, and no portal registry values are
            ' loaded in this branch.
            InvoicePortalLabel.Visibility = Windows.Visibility.Collapsed
            lblInvoicePortalUser.Visibility = Windows.Visibility.Collapsed
            lblInvoicePortalPassword.Visibility = Windows.Visibility.Collapsed
            txtInvoicePortalUser.Visibility = Windows.Visibility.Collapsed
            txtInvoicePortalPassword.Visibility = Windows.Visibility.Collapsed
            SavePortalSettingsButton.Visibility = Windows.Visibility.Collapsed
        Else
            ' DataContext must already be a ConfigLicenseViewModel at Loaded, otherwise CType
            ' throws.
            Dim VM = CType(Me.DataContext, Factuur2King20.ViewModel.ConfigLicenseViewModel)
            VM.InvoicePortalUser = Factuur2King20.RegistrySettings.GetRegistryValue("InvoicePortalUser")
            Try
                ' If decryption throws, the stored value is used as is, so a password saved
                ' without encryption still loads.
                VM.InvoicePortalPassword = Factuur2King20.RegistrySettings.Decryptvalue(Factuur2King20.RegistrySettings.GetRegistryValue("InvoicePortalPassword"))
            Catch ex As Exception
                VM.InvoicePortalPassword = Factuur2King20.RegistrySettings.GetRegistryValue("InvoicePortalPassword")
            End Try
        End If
    End Sub

End Class
