Imports log4net
Imports System.ServiceModel
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Ribbon
Imports SELVINIA.Common.Model
Imports Factuur2King20.Factuur2King2._0
Imports Factuur2King20.Interfaces
Imports DevExpress.Xpf.LayoutControl
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid
Imports System.Windows.Threading
Imports System.Windows
Imports System.Linq
Imports SELVINIA.Common
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.King
Imports SELVINIA.Views
Imports SELVINIA.Workflow
Imports System.Threading.Tasks
Imports SELVINIA.MatchWarehouse
Imports DevExpress.Spreadsheet
Imports System.IO.Compression
Imports SELVINIA.Licensing
Imports SELVINIA.Licensing.SELVINIALicense

Namespace ViewModel
    Partial Public Class WorkflowStatusViewModel
        Inherits NavigationViewModelBase

#Region "Methods (Invoices | Remove invoice from status && Refresh (reset) invoice)"
        ''' <summary>
        ''' Removes the invoice from the approval list in a fixed order: cancel the invoice in the
        ''' database, add a note to every approver row, tell the webservice, then cancel each row
        ''' and update the portal. Callers cannot await this Async Sub, and it hands control back to
        ''' them at the first Await.
        ''' </summary>
        Public Async Sub RemoveInvoiceFromStatus(invoice As SELVINIA.Common.Model.Invoice)
            If Logging.IsLoggingEnabled Then _logger.Info(String.Format("     DELETE INVOICE {0} FROM {1} FROM WORKFLOW?", invoice.ExternalInvoiceID, invoice.CreditorNumber))

            ' Vraag eerst gebruiker om het factuur weer te deblokkeren van King
            Dim sMessage As String = "Weet u zeker dat u deze factuur uit de lijst van ""te fiatteren facturen"" " &
                                    "wilt verwijderen?" & vbCrLf &
                                    "De factuur zal geblokkeerd blijven in King."
            ' The default button is No, so pressing Enter keeps the invoice in the list.
            Dim result = MessageBoxService.Show(sMessage, "Factuur verwijderen?", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
            If (result = MessageBoxResult.Yes) Then

                If Logging.IsLoggingEnabled Then _logger.Info("     -- Yes, set invoice status to Cancelled")

                ' Alleen wijzigen in DB, _niet_ naar OSP zenden 
                Try
                    ' 99 = Geannuleerd
                    invoice.UpdateInvoiceStatus(invoice.ID, InvoiceStatus.Geannuleerd)
                    If Logging.IsLoggingEnabled Then _logger.Info("     Status set to 99")
                Catch ex As Exception
                    ' A failure to set status 99 is logged, and the remaining steps are skipped
                    ' for this invoice.
                    If Logging.IsErrorLoggingEnabled Then _logger.Error("UpdateInvoiceStatus", ex)
                    Exit Sub
                End Try

                If Logging.IsLoggingEnabled Then _logger.Info("     UPDATE COMMENTS")
                ' Comments for all approvers are changed
                For Each approveInvoice As SELVINIA.Common.Model.WorkflowApproveInvoice In ApproveInvoiceCollection.Where(Function(x) x.ApproveInvoiceGUID = invoice.ApproveInvoiceGUID)
                    ' Update commentaar, maar Approvalstatus/Blockinvoice/DoNotBlockinvoice kolomen niet wijzigen
                    approveInvoice.Comments = String.Format("Handmatig verwijderd door gebruiker ""{0}"" | Origineel Commentaar: {1}", Singletons.LoggedInUser.Instance.UserName, approveInvoice.Comments)
                    ' This in-memory timestamp and the DateTime.Now passed to SaveApproveInvoice
                    ' are read separately, so they can differ slightly.
                    approveInvoice.LastUpdated = DateTime.Now
                    Try
                        ' Each row is saved on its own, and a failure is only logged, so some rows
                        ' can get the removal note while others keep their old comment.
                        Call SELVINIA.Common.Model.WorkflowApproveInvoice.SaveApproveInvoice(approveInvoice, DateTime.Now)
                    Catch ex As Exception
                        If Logging.IsErrorLoggingEnabled Then _logger.Error("SaveApproveInvoice - Update comments", ex)
                    End Try
                Next approveInvoice

                ' Starts as True and becomes False only if at least one approver row with the same
                ' ApproveInvoiceGUID has DoNotBlockInvoice set. With no matching rows it stays
                ' True.
                Dim bInvoiceRemainsBlocked As Boolean = True

                ' Kijk of er regels in de db aanwezig zijn, waarbij het Blockinvoice status niet meer hoeft te blijven bestaan
                ' In dit geval hebben we het probleem gehad dat een factuur _blijvend_ verwijderd werd van de workflow selectie,
                ' ook al was deze niet akkoord bevonden door alle approvers. Dit was een probleem, omdat we op deze manier 
                ' aan de rechtstreekse beheerder geen overzicht konden tonen van facturen die nog nergens stonden
                ' en alleen geïnitialiseerd waren (nooit verstuurd naar workflow). Daarnaast was het ook mogelijk om
                ' deze factuur _meerdere keren_ te crediteren in King, terwijl dit niet altijd correct was / onbedoeld. 
                If ApproveInvoiceCollection.Where(Function(x) x.ApproveInvoiceGUID = invoice.ApproveInvoiceGUID).Any(Function(x) x.DoNotBlockInvoice) Then bInvoiceRemainsBlocked = False
                If Logging.IsLoggingEnabled Then _logger.Info(String.Format("     INVOICE SHOULD REMAIN BLOCKED IN KING: {0}", bInvoiceRemainsBlocked))

                ' Also update data to webservice, in case that the invoice doesn't exist in King
                ' If that's the case, it would result in a DatabaseOperationFailed
                ' Settings nodig voor webservice
                Dim wbs As New SELVINIA.Common.WebserviceSettings
                wbs.AccessCode = SelectedConfiguration.PasswordOsp
                wbs.AdministratieCode = SelectedConfiguration.AdministratieCode
                wbs.BlockInvoiceInKing = bInvoiceRemainsBlocked ' Factuur moet geblokkeerd (of geblokkeerd blijven, wanneer bijboeking) blijven in King
                wbs.CreditorNumber = invoice.CreditorNumber
                ' Marks this call as a removal rather than a normal approval update.
                wbs.DeletedInvoiceInSELVINIA = True
                wbs.ExternalInvoiceID = invoice.ExternalInvoiceID
                wbs.InvoiceDate = invoice.InvoiceBookingDate
                wbs.KingWebserviceLocation = SelectedConfiguration.KingWebserviceLocation
                wbs.MessageBoxService = MessageBoxService
                wbs.SplashScreenService = SplashScreenService

                ' Both flags start False, so the loop below runs at least once.
                Dim ARes As New Tuple(Of Boolean, Boolean)(False, False)
                ' The webservice call repeats until Item1 is True, with no attempt limit and no
                ' delay, so this method does not move on until it succeeds. Item2 is not read
                ' here.
                While ARes.Item1 = False
                    ' Invoice is deleted, so we can sent it to the webservice
                    ARes = SelectedConfiguration.WebService.UpdateCommentInKing(wbs, invoice.ID, invoice.OriginalApprovalStatus, invoice.ApprovalStatus, Nothing, False)
                End While

                ' Set all approval rows to cancelled
                For Each approveInvoice As SELVINIA.Common.Model.WorkflowApproveInvoice In ApproveInvoiceCollection.Where(Function(x) x.ApproveInvoiceGUID = invoice.ApproveInvoiceGUID)
                    If Logging.IsLoggingEnabled Then
                        ' This dump runs before the status change, so it logs the pre-cancel
                        ' status, but Comments already contain the removal note from the first
                        ' loop.
                        _logger.Info(String.Format("     APPROVAL ROW {0} FOR APPROVER {1}:", approveInvoice.ID, approveInvoice.ApproverName))
                        _logger.Info("      ActiveForThisWorkflow : " & approveInvoice.ActiveForThisWorkflow)
                        _logger.Info("      AddedDate : " & approveInvoice.AddedDate)
                        _logger.Info("      ApprovalStatus : " & approveInvoice.ApprovalStatus)
                        _logger.Info("      ApproveBeforeDate : " & approveInvoice.ApproveBeforeDate)
                        _logger.Info("      ApproveInvoiceGUID : " & approveInvoice.ApproveInvoiceGUID)
                        _logger.Info("      ApproveOrder : " & approveInvoice.ApproveOrder)
                        _logger.Info("      ApproverCommentForNextApprover : " & approveInvoice.ApproverCommentForNextApprover)
                        _logger.Info("      ApproverEmail : " & approveInvoice.ApproverEmail)
                        _logger.Info("      ApproverGroup : " & approveInvoice.ApproverGroup)
                        _logger.Info("      ApproverGroupOrder : " & approveInvoice.ApproverGroupOrder)
                        _logger.Info("      ApproverGroupOrderBasedOnRules : " & approveInvoice.ApproverGroupOrderBasedOnRules)
                        _logger.Info("      ApproverGUID : " & approveInvoice.ApproverGUID)
                        _logger.Info("      ApproverID : " & approveInvoice.ApproverID)
                        _logger.Info("      ApproverName : " & approveInvoice.ApproverName)
                        _logger.Info("      Archived : " & approveInvoice.Archived)
                        _logger.Info("      CalculatedApprovalOrder : " & approveInvoice.CalculatedApprovalOrder)
                        _logger.Info("      CalculatedApprovalOrderBasedOnRules : " & approveInvoice.CalculatedApprovalOrderBasedOnRules)
                        _logger.Info("      Comments : " & approveInvoice.Comments)
                        _logger.Info("      CreatedByApproverComment : " & approveInvoice.CreatedByApproverComment)
                        _logger.Info("      CreatedByApproverID : " & approveInvoice.CreatedByApproverID)
                        _logger.Info("      DoNotBlockInvoice : " & approveInvoice.DoNotBlockInvoice)
                        _logger.Info("      ForwardToApproverID : " & approveInvoice.ForwardToApproverID)
                        _logger.Info("      InvoiceID : " & approveInvoice.InvoiceID)
                        _logger.Info("      InvoicePortalAddedDate : " & approveInvoice.InvoicePortalAddedDate)
                        _logger.Info("      InvoicePortalLastUpdated : " & approveInvoice.InvoicePortalLastUpdated)
                        _logger.Info("      LastUpdated : " & approveInvoice.LastUpdated)
                        _logger.Info("      LockForwarding : " & approveInvoice.LockForwarding)
                        _logger.Info("      MatchingRules : " & approveInvoice.MatchingRules)
                        _logger.Info("      MinimumApprovers : " & approveInvoice.MinimumApprovers)
                        _logger.Info("      OriginalApproveOrder : " & approveInvoice.OriginalApproveOrder)
                        _logger.Info("      OriginalApproverGroupOrder : " & approveInvoice.OriginalApproverGroupOrder)
                        _logger.Info("      OriginalAssignedApproverID : " & approveInvoice.OriginalAssignedApproverID)
                        _logger.Info("      OriginalComments : " & approveInvoice.OriginalComments)
                        _logger.Info("      OriginalMinimumApprovers : " & approveInvoice.OriginalMinimumApprovers)
                        _logger.Info("      PortalApprovalGUID : " & approveInvoice.PortalApprovalGUID)
                        _logger.Info("      SentDeletedToPortal : " & approveInvoice.SentDeletedToPortal)
                        _logger.Info("      SentFinishedToPortal : " & approveInvoice.SentFinishedToPortal)
                        _logger.Info("      SyncToPortal : " & approveInvoice.SyncToPortal)
                        _logger.Info("      TemporaryPDFLocation : " & approveInvoice.TemporaryPDFLocation)
                        _logger.Info("      UploadedToPortal : " & approveInvoice.UploadedToPortal)
                        _logger.Info("      UserChangedAssignedApprover : " & approveInvoice.UserChangedAssignedApprover)
                        _logger.Info("      UserEditedApproverGroupOrder : " & approveInvoice.UserEditedApproverGroupOrder)
                        _logger.Info("      UserEditedOrder : " & approveInvoice.UserEditedOrder)
                    End If

                    ' The status is set in memory before the save, so if the save fails the object
                    ' still shows Geannuleerd while the stored row does not.
                    approveInvoice.ApprovalStatus = ApproveInvoiceStatus.Geannuleerd
                    If Logging.IsLoggingEnabled Then _logger.Info(String.Format("     SET APPROVAL ROW TO STATUS {0}", approveInvoice.ApprovalStatus))
                    Try
                        Call SELVINIA.Common.Model.WorkflowApproveInvoice.SaveApproveInvoice(approveInvoice, DateTime.Now)
                    Catch ex As Exception
                        If Logging.IsErrorLoggingEnabled Then _logger.Error("SaveApproveInvoice - Set status to cancelled", ex)
                        Continue For
                    End Try

                    ' Status ook bijwerken op de factuurportal
                    If Singletons.SELVINIAVersion.Instance.Type = SELVINIAType.MU AndAlso Singletons.SELVINIALicense.Instance.InvoicePortalLicense Then
                        If Logging.IsLoggingEnabled Then _logger.Info("     UPDATE PORTAL STATUS TO 99")
                        Try
                            ' Rows with an empty or whitespace GUID are skipped for the portal,
                            ' but they are still cancelled in the database above.
                            Dim sApproveInvoiceGUID As String = approveInvoice.ApproveInvoiceGUID
                            If Not String.IsNullOrWhiteSpace(sApproveInvoiceGUID) Then
                                Dim sPortalUser As String = RegistrySettings.GetRegistryValue("InvoicePortalUser")
                                Dim sPortalPassword As String = ""
                                Try
                                    ' If decryption throws, the raw registry value is used as the
                                    ' password, so an unencrypted stored value still works.
                                    sPortalPassword = RegistrySettings.Decryptvalue(RegistrySettings.GetRegistryValue("InvoicePortalPassword"))
                                Catch ex As Exception
                                    sPortalPassword = RegistrySettings.GetRegistryValue("InvoicePortalPassword")
                                End Try

                                ' The splash screen is shown again for every approver row that
                                ' reaches the portal call.
                                SplashScreenService.ShowSplashScreen()
                                SplashScreenService.SetSplashScreenState("Bijwerken status factuur op factuurportal...")
                                ' Each portal update is awaited before the next row is handled, so
                                ' the rows are sent one after another in collection order. The 99
                                ' matches the cancelled status written to the database.
                                Await ChangePortalInvoiceStatus(approveInvoice, sPortalUser, sPortalPassword, ApproveInvoiceStatus.Geannuleerd, False)
                            End If
                        Catch ex As Exception
                            If Logging.IsErrorLoggingEnabled Then _logger.Error("ChangePortalInvoiceStatus", ex)
                        End Try
                    End If
                Next approveInvoice

            Else
                ' On No nothing is changed, but the list is still reloaded below.
                If Logging.IsLoggingEnabled Then _logger.Info("     -- No")
            End If

            ' Refresh invoices (let the factuurportal database be leading) 
            SelectedConfiguration = SelectedConfiguration

        End Sub


#End Region

        ' GET STATUS FROM FACTUUR PORTAL
        ' Dit moet op twee manieren gebeuren:
        '   1. Bij het bekijken van de workflow (tab) ==> Alleen van de geselecteerde klant 
        '   2. Wanneer de gebruiker aangeeft om van ALLE klanten de factuurportal-status op te halen (knop zetten op tab)
        Public Async Function GetInvoicePortalStatus(AppAzureAccount As String, AppAzurePassword As String) As Task(Of Boolean)

            ' Neem de laatste update als startdatum (= laatste Lastupdated timestamp in de keten)
            Dim dLastSync As Date = Nothing
            Dim kc As New SELVINIA.Common.Model.KingConfig
            ' Only changes since this last sync moment of the selected configuration are fetched
            ' from the portal.
            dLastSync = kc.GetLastInvoicePortalSync(SelectedConfiguration.ID)

            Dim portalSync As New InvoicePortalSync()
            Dim res As PortalModel.SyncInvoiceResult = Nothing
            ' The fetch repeats until a result object comes back, with no attempt limit. A result
            ' with Success False ends the loop and is handled below.
            While res Is Nothing
                ' Check workflow against factuurportal (Alleen voor het geselecteerde klantnummer) 
                res = Await portalSync.GetInvoiceApprovalStatusAsync(AppAzureAccount, AppAzurePassword, SelectedConfiguration, dLastSync, MessageBoxService, SplashScreenService)
            End While
            ' In this single-line If, both the splash hide and the message box run only on
            ' failure. The error text comes from res.ErrorMessage.
            If res.Success = False Then SplashScreenService.HideSplashScreen() : MessageBoxService.Show(String.Format("Het ophalen van de factuurstatus is mislukt met de volgende reden:{0}{1}.{0}{0}Probeert u het nog een keer of neem contact op met de King helpdesk.", Environment.NewLine, res.ErrorMessage), "Ophalen status mislukt", MessageBoxButton.OK, MessageBoxImage.Error)

            ' Refresh invoices
            SelectedConfiguration = SelectedConfiguration

            ' The function returns res.Success, so callers can detect a failed fetch from the
            ' return value.
            Return res.Success
        End Function

    End Class
End Namespace
