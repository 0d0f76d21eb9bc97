' Refreshes invoice portal data for the workflow status screen: when the version type is MU and an
' invoice portal license exists, it reads portal credentials from the registry and pushes local
' changes to the portal under a splash screen, then fetches invoice status. The command handler
' awaits four sync steps in a fixed order (missing invoices, finished statuses, deleted statuses,
' updated invoices) and runs the status fetch last, all with the same credentials. Thin wrappers
' forward to Send and Get methods elsewhere in the class. Uploading missing invoices filters each
' unsynced invoice by its approval records and can be halted by a sync result.
Imports DevExpress.Mvvm
Imports SELVINIA.Common

Imports System.Windows
Imports PortalModel
Imports SELVINIA.Common.Model
Imports SELVINIA.Workflow
Imports SELVINIA.Enums

Namespace ViewModel
    Partial Public Class WorkflowStatusViewModel
        Inherits NavigationViewModelBase

        Public Async Function RefreshOnlineStatusCommand_Execute(arg As Object) As Task(Of Boolean)
            Me.SplashScreenService.ShowSplashScreen()
            Me.SplashScreenService.SetSplashScreenState("Ophalen factuur status van factuurportal...")

            ' Without both conditions nothing is synced and no message is shown, yet the command
            ' still returns True.
            If SELVINIA.Common.Singletons.SELVINIAVersion.Instance.Type = Enums.SELVINIAType.MU AndAlso SELVINIA.Common.Singletons.SELVINIALicense.Instance.InvoicePortalLicense Then
                'Check invoice portal credentials aanwezig
                Dim AppAzureAccount As String = RegistrySettings.GetRegistryValue("InvoicePortalUser")
                Dim AppAzurePassword As String = ""
                Try
                    ' The password is normally stored encrypted; if decryption throws, the raw
                    ' registry value is used as the password instead.
                    AppAzurePassword = RegistrySettings.Decryptvalue(RegistrySettings.GetRegistryValue("InvoicePortalPassword"))
                Catch ex As Exception
                    AppAzurePassword = RegistrySettings.GetRegistryValue("InvoicePortalPassword")
                End Try

                ' Both values must be non-blank, or the user is told the credentials are missing
                ' and no sync call is made.
                If Not String.IsNullOrWhiteSpace(AppAzureAccount) AndAlso Not String.IsNullOrWhiteSpace(AppAzurePassword) Then
                    'sync old invoices by check which invoice is still present on portal
                    Await MissingInvoicesToPortal(AppAzureAccount, AppAzurePassword)
                    Await Me.MissingFinishedStatusSetOnPortal(AppAzureAccount, AppAzurePassword)
                    Await Me.MissingDeletedStatusSetOnPortal(AppAzureAccount, AppAzurePassword)
                    Await Me.MissingUpdatedInvoicesToPortal(AppAzureAccount, AppAzurePassword)

                    Me.SplashScreenService.ShowSplashScreen()
                    Me.SplashScreenService.SetSplashScreenState("Ophalen factuurstatus factuurportal...")
                    Await Me.InvoicePortalStatus(AppAzureAccount, AppAzurePassword)

                Else
                    Me.SplashScreenService.HideSplashScreen()
                    Me.MessageBoxService.Show(String.Format("Voor deze administratie is fiattering geactiveerd en is een factuurportal licentie aanwezig, maar de factuurportal inloggegevens ontbreken.{0}Hierdoor kunnen te fiatteren facturen niet met het portal worden gesynchroniseerd.{0}{0}Vul de factuurportal inloggegevens in bij Configuratie > Factuur2King licentie.", Environment.NewLine), "Geen factuurportal inloggegevens", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
                ' Hides the splash screen on both branches, so the success path and the
                ' missing-credentials path end the same way.
                Me.SplashScreenService.HideSplashScreen()
            End If

            ' The result does not reflect whether any sync step succeeded.
            Return True
        End Function

        Public Async Function InvoicePortalStatus(AppAzureAccount As String, AppAzurePassword As String) As Task(Of Boolean)
            Return Await GetInvoicePortalStatus(AppAzureAccount, AppAzurePassword)
        End Function

        Public Async Function MissingInvoicesToPortal(AppAzureAccount As String, AppAzurePassword As String) As Task(Of Boolean)
            'sync invoices to portal
            Return Await Me.SendMissingInvoicesToPortal(AppAzureAccount, AppAzurePassword)
        End Function

        Public Async Function MissingUpdatedInvoicesToPortal(AppAzureAccount As String, AppAzurePassword As String) As Task(Of Boolean)
            'sync invoices to portal
            Return Await Me.SendMissingUpdatedStatusSetToPortal(AppAzureAccount, AppAzurePassword)
        End Function

        ''' <summary>
        ''' Uploads every unsynced invoice of the selected configuration that passes the approval
        ''' and import checks, stopping early if a send result asks for it; always returns True.
        ''' </summary>
        Public Async Function SendMissingInvoicesToPortal(AppAzureAccount As String, AppAzurePassword As String) As Task(Of Boolean)
            Dim pos As Integer = 0

            Dim wfApproveInvoice As New WorkflowApproveInvoice
            Me.SplashScreenService.SetSplashScreenState("Uploaden ontbrekende facturen naar factuurportal...")
            Dim missingInvoices As List(Of Invoice) = wfApproveInvoice.GetNotSyncedInvoiceIDsByKingConfigID(Me.SelectedConfiguration.ID, WorkflowService.GetSELVINIAAdminID(Me.SelectedConfiguration.ID))
            For Each wfapInvoice As Invoice In missingInvoices
                ' A blank customer name is filled from the company lookup by creditor number
                ' before the invoice is sent.
                If String.IsNullOrWhiteSpace(wfapInvoice.CustomerName) Then
                    wfapInvoice.CustomerName = SELVINIA.Common.KingDatabase.GetCompanyName(wfapInvoice.CreditorNumber)
                End If

                Dim SELVINIAAdminID As Int64 = WorkflowService.GetSELVINIAAdminID(Me.SelectedConfiguration.ID)
                Dim approvalList As List(Of WorkflowApproveInvoice) = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(wfapInvoice.ID, True, False, SELVINIAAdminID, False)
                'for invoice to be send to portal as unsynced, action for comment must exist
                If approvalList.Where(Function(x) x.ApprovalStatus <> Enums.ApproveInvoiceStatus.Geannuleerd AndAlso x.ApproverName <> "F2KADMIN").Any Then

                    If Not String.IsNullOrWhiteSpace(wfapInvoice.FAingelezen) Then
                        pos = pos + 1
                        ' The counter only grows for invoices that pass the checks, while the
                        ' total is the full list; with 10 missing invoices and 3 skipped, progress
                        ' ends at 7 of 10.
                        Me.SplashScreenService.SetSplashScreenProgress(pos, missingInvoices.Count)

                        'send invoice to portal
                        If Not String.IsNullOrWhiteSpace(AppAzureAccount) AndAlso Not String.IsNullOrWhiteSpace(AppAzurePassword) Then
                            Dim invPortalSync As New InvoicePortalSync
                            Dim result As New SyncInvoiceResult
                            result = Await invPortalSync.SendInvoiceToPortalAsync(AppAzureAccount, AppAzurePassword, wfapInvoice, Me.SelectedConfiguration, Me.MessageBoxService, Me.SplashScreenService)
                            ' StopSync ends the loop, so later invoices in the list are not sent
                            ' in this run.
                            If result.StopSync Then
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next
            Return True
        End Function

        Public Async Function MissingFinishedStatusSetOnPortal(AppAzureAccount As String, AppAzurePassword As String) As Task(Of Boolean)
            'sync old invoices with sync Status set to false
            Return Await Me.SendMissingFinishedStatusSetToPortal(AppAzureAccount, AppAzurePassword)
        End Function

    End Class
End Namespace
