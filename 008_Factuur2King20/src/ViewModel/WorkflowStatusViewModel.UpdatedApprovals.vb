' Sends the current approval records of one invoice to the invoice portal and stores what the
' portal returns. PrepareAndSendUpdatedApproveInvoiceToPortalAsync loads the invoice's
' non-archived records and adjusts their comments and status in memory only. It then passes the
' list to SendUpdatedApproveInvoiceToPortalAsync, which checks edition and license, reads
' credentials from the registry and calls the portal sync. On success, each returned entry marks
' the stored record as synced and fills in a missing portal GUID. On failure, the user gets an
' error message.
Imports System.Windows
Imports DevExpress.Mvvm
Imports PortalModel
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums.Enums
Imports SELVINIA.King
Imports SELVINIA.Workflow

Namespace ViewModel
    Partial Public Class WorkflowStatusViewModel
        Inherits NavigationViewModelBase

        Private Async Function PrepareAndSendUpdatedApproveInvoiceToPortalAsync(InvoiceID As Long, ApproveInvoiceGUID As String) As Task(Of SyncInvoiceResult)
            ' haal recentste update op uit database
            Dim SELVINIAAdminID = WorkflowService.GetSELVINIAAdminID(SelectedConfiguration.ID)
            ' Archived records are filtered out here, so they are never sent or updated by this
            ' method.
            Dim workflowapproveinvoicelist = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(InvoiceID, True, True, SELVINIAAdminID, False).Where(Function(x) Not x.Archived).ToList
            Dim result As SyncInvoiceResult = Nothing
            'aanpassing voor portal: bij fiatteer kan enkel nog input invoice status op "fiatteren", dus doorsturen kan alleen nog geannuleerd zijn
            For Each _approveinvoice In workflowapproveinvoicelist
                Dim Seperator() As String = {"Doorgestuurd door "}
                ' Only records created by another approver are trimmed, keeping the text before
                ' "Doorgestuurd door ". For example, "Akkoord Doorgestuurd door X" becomes
                ' "Akkoord". A Nothing comment stays Nothing.
                If _approveinvoice.CreatedByApproverID > 0 Then
                    _approveinvoice.Comments = _approveinvoice.Comments?.Split(Seperator, StringSplitOptions.None)(0).TrimEnd
                End If
                'annulement te behandelen
                If _approveinvoice.Comments?.Contains("Fiatteur verwijderd door ") Then
                    _approveinvoice.ApprovalStatus = ApproveInvoiceStatus.Geannuleerd
                End If

            Next

            ' The callee never returns Nothing: it returns either the portal's result or a new
            ' unsuccessful one.
            result = Await SendUpdatedApproveInvoiceToPortalAsync(workflowapproveinvoicelist, ApproveInvoiceGUID, MessageBoxService, SplashScreenService)
            If result.Success Then
                ' Update guid door portal geretourneerd en verwijder update van lijst
                For Each _result In result.ApproverGUIDCollection
                    ' CInt throws an OverflowException if the returned ID does not fit in an
                    ' Integer. Entries whose record is no longer found are skipped.
                    Dim _workflowapproveinvoice = WorkflowApproveInvoice.GetApproveInvoiceByApproveInvoiceID(CInt(_result.SELVINIAApproveInvoiceID))
                    If _workflowapproveinvoice IsNot Nothing Then
                        _workflowapproveinvoice.SyncToPortal = False
                        ' A GUID already stored on the record is kept. The portal's value is only
                        ' used when none is present.
                        If String.IsNullOrWhiteSpace(_workflowapproveinvoice.PortalApprovalGUID) Then
                            _workflowapproveinvoice.PortalApprovalGUID = _result.ApprovalGUID
                        End If
                        WorkflowApproveInvoice.UpdateApproveInvoice(_workflowapproveinvoice, _workflowapproveinvoice.LastUpdated)
                    End If
                Next
            Else
                ' If the call was skipped for lack of edition, license or credentials, the result
                ' has no message, so the user sees "Onbekende fout".
                If String.IsNullOrWhiteSpace(result.ErrorMessage) Then
                    result.ErrorMessage = "Onbekende fout"
                End If
                ' The splash screen is hidden before the modal error message is shown.
                SplashScreenService.HideSplashScreen()
                MessageBoxService.Show($"Het doorsturen van de wijziging(en) naar het portal is mislukt met de volgende reden:{Environment.NewLine}{result.ErrorMessage}.{Environment.NewLine}{Environment.NewLine}Probeert u het nog een keer of neem contact op met de King helpdesk.",
                   "Doorsturen status mislukt",
                   MessageBoxButton.OK,
                   MessageBoxImage.Error)
            End If
            Return result
        End Function
        Private Async Function SendUpdatedApproveInvoiceToPortalAsync(workflowapproveinvoicelist As List(Of WorkflowApproveInvoice), InvoiceGUID As String, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService) As Task(Of SyncInvoiceResult)
            Dim portalUser As String
            Dim portalPassword As String
            ' In any other edition, or without a portal license, nothing is shown or sent and the
            ' method falls through to the unsuccessful result below.
            If (SELVINIAVersion.Instance.Type = SELVINIAType.MU) AndAlso SELVINIALicense.Instance.InvoicePortalLicense Then
                SplashScreenService.ShowSplashScreen()
                SplashScreenService.SetSplashScreenState("Doorsturen fiatteerlijst naar factuurportal...")
                portalUser = RegistrySettings.GetRegistryValue("InvoicePortalUser")
                portalPassword = ""

                ' If decrypting fails, the raw registry value is used as the password instead.
                Try
                    portalPassword = RegistrySettings.Decryptvalue(RegistrySettings.GetRegistryValue("InvoicePortalPassword"))
                Catch ex As Exception
                    'decryptvalue againg this exception for old wrong encryption
                    portalPassword = RegistrySettings.GetRegistryValue("InvoicePortalPassword")

                End Try

                ' Both user and password must be non-blank, otherwise no portal call is made and a
                ' missing-credentials message is shown.
                If Not String.IsNullOrWhiteSpace(portalUser) AndAlso Not String.IsNullOrWhiteSpace(portalPassword) Then
                    Dim invoicePortalSync = New InvoicePortalSync()
                    Dim result As SyncInvoiceResult = Nothing
                    ' The portal call is repeated until it returns a non-Nothing result.
                    Do Until Not result Is Nothing
                        result = Await invoicePortalSync.SetInvoiceApprovalStatusAsync(portalUser, portalPassword, workflowapproveinvoicelist, InvoiceGUID, MessageBoxService, SplashScreenService)
                    Loop
                    SplashScreenService.HideSplashScreen()
                    Return result 'fiatteerlijst verstuurd
                Else
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.Show($"Voor deze administratie is fiattering geactiveerd en is een factuurportal licentie aanwezig, maar de factuurportal inloggegevens ontbreken.{Environment.NewLine}Hierdoor kunnen te fiatteren facturen niet met het portal worden gesynchroniseerd.{Environment.NewLine}{Environment.NewLine}Vul de factuurportal inloggegevens in bij Configuratie > Factuur2King licentie.",
                  "Geen factuurportal inloggegevens",
                  MessageBoxButton.OK,
                  MessageBoxImage.Error)
                End If
            End If
            ' An unsuccessful result is returned with no error message. The caller replaces that
            ' with its generic text.
            Return New SyncInvoiceResult With {.Success = False}
        End Function
    End Class
End Namespace
