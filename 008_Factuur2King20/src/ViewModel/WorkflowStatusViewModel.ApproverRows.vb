' Manages the approver rows linked to the selected invoice and sends their status to the invoice
' portal. The two status methods call InvoicePortalSync, and on a failed result they hide the
' splash screen and show the returned error message. The delete command removes an unsaved row
' from the collection. For a saved row it asks for confirmation and, where required, a portal
' update, then archives the row. The save command checks the row, then inserts or updates it. When
' the assigned approver was changed, it also archives a clone of the old row. Both commands share
' ApproveInvoiceCollection, SelectedItem, SelectedConfiguration and the splash and message
' services, and both end with the WorkflowService comments update.
Imports System.Windows
Imports DevExpress.Data.Filtering
Imports DevExpress.Mvvm
Imports DevExpress.Utils.Menu
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core.ConditionalFormatting
Imports DevExpress.Xpf.Docking.Base
Imports DevExpress.Xpf.Grid
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Workflow
Imports PortalModel

Namespace ViewModel
    Partial Public Class WorkflowStatusViewModel
        Inherits DevExpress.Mvvm.NavigationViewModelBase

        ''' <summary>
        ''' Sends ApprovalStatus for the row's ApproveInvoiceGUID using the given account
        ''' credentials. Only the Verwerkt and Geannuleerd statuses set a flag and save the row; any
        ''' other status saves nothing.
        ''' </summary>
        Public Async Function ChangePortalInvoiceStatus(approveinvoice As WorkflowApproveInvoice, AppAzureAccount As String, AppAzurePassword As String, ApprovalStatus As Integer, DoNotCareAboutError As Boolean) As Task
            Dim syncResult As SyncInvoiceResult = Nothing
            Dim portalSync As New InvoicePortalSync

            syncResult = Await portalSync.UpdatePortalApprovalStatusAsync(AppAzureAccount, AppAzurePassword, approveinvoice.ApproveInvoiceGUID, ApprovalStatus, MessageBoxService, SplashScreenService)

            Do While syncResult Is Nothing

            Loop

            ' With DoNotCareAboutError set, the sent flag is set and saved even when the portal
            ' reported a failure, and no error dialog appears.
            If syncResult.Success Or DoNotCareAboutError Then
                If ApprovalStatus = ApproveInvoiceStatus.Verwerkt Then
                    approveinvoice.SentFinishedToPortal = True
                    ' The row's own LastUpdated is passed as the save date instead of the current
                    ' time.
                    WorkflowApproveInvoice.SaveApproveInvoice(approveinvoice, approveinvoice.LastUpdated)
                ElseIf ApprovalStatus = ApproveInvoiceStatus.Geannuleerd Then
                    approveinvoice.SentDeletedToPortal = True
                    WorkflowApproveInvoice.SaveApproveInvoice(approveinvoice, approveinvoice.LastUpdated)
                End If
            Else
                SplashScreenService.HideSplashScreen()
                MessageBoxService.Show($"Het bijwerken van de factuurstatus is mislukt met de volgende reden: {syncResult.ErrorMessage}{vbNewLine}{vbNewLine}" _
                                 & "Probeert u het nog een keer of neem contact op met de King helpdesk.", "Bijwerken status mislukt", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End Function

        ''' <summary>
        ''' Returns whether the caller may go on. It returns False only when the portal update runs
        ''' and reports failure. It returns True when the version type is not MU, when the portal
        ''' license is off, when the stored user or password is blank, or when the update succeeds.
        ''' </summary>
        Public Async Function ChangeApprovalStatus(ApprovalGUID As String, ApprovalStatus As Integer, InvoiceGUID As String, AzureAccountName As String) As Task(Of Boolean)
            If SELVINIAVersion.Instance.Type = SELVINIAType.MU AndAlso SELVINIALicense.Instance.InvoicePortalLicense Then
                Dim InvoicePortalProd As String = RegistrySettings.GetRegistryValue("InvoicePortalUser")
                Dim Password As String = ""
                Dim ex As Exception

                Try
                    ' If decrypting the stored value throws, the raw registry value is used as the
                    ' password, so both encrypted and unencrypted stored values are accepted.
                    Password = RegistrySettings.Decryptvalue(RegistrySettings.GetRegistryValue("InvoicePortalPassword"))
                Catch ex
                    Password = RegistrySettings.GetRegistryValue("InvoicePortalPassword")
                End Try

                ' If either value is blank, no portal call is made and the method falls through to
                ' return True.
                If (String.IsNullOrWhiteSpace(InvoicePortalProd) = False AndAlso String.IsNullOrWhiteSpace(Password) = False) Then

                    Dim syncResult As SyncInvoiceResult = Nothing
                    Dim portalSync = New InvoicePortalSync

                    syncResult = Await portalSync.UpdateApprovalStatusAsync(InvoicePortalProd, Password, ApprovalGUID, ApprovalStatus, InvoiceGUID, AzureAccountName, MessageBoxService, SplashScreenService)

                    Do While syncResult Is Nothing

                    Loop

                    If syncResult.Success = False Then
                        SplashScreenService.HideSplashScreen()
                        MessageBoxService.Show($"Het bijwerken van de factuurstatus is mislukt met de volgende reden: {syncResult.ErrorMessage}{vbNewLine}{vbNewLine}" _
                                     & "Probeert u het nog een keer of neem contact op met de King helpdesk.", "Bijwerken status mislukt", MessageBoxButton.OK, MessageBoxImage.Error)

                        Return False
                    End If
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Unsaved rows are recognised by ID 0 and only leave the in-memory collection. Saved rows
        ''' are never physically removed; they are marked Archived and updated.
        ''' </summary>
        Public Async Sub DeleteApproverRowCommand_Execute(arg As Object)
            Dim form As WorkflowApproveInvoice = TryCast(arg, WorkflowApproveInvoice)

            If form IsNot Nothing Then
                If form.ID = 0 Then
                    Me.ApproveInvoiceCollection.Remove(form)
                    Me.ApproveInvoiceCollectionView.View.Refresh()
                Else
                    ' This counts the non-archived rows of the whole collection. When only one is
                    ' left, deletion is refused, so the last active approver cannot be removed
                    ' here.
                    If Me.ApproveInvoiceCollection.Where(Function(x) x.Archived = False).Count = 1 Then
                        MessageBoxService.ShowMessage($"Dit is de laatste gekoppelde fiatteur, u kunt deze niet verwijderen.{Environment.NewLine}{Environment.NewLine}Indien u de hele factuur uit het fiatteringsproces wilt halen, verwijder dan de factuur{Environment.NewLine}met de X knop.",
                                                      "Laatste fiatteur kan niet worden verwijderd", MessageButton.OK, MessageIcon.Error)
                    Else

                        ' CanDelete stays False when the user answers No or the portal update
                        ' fails. In that case the row is not archived.
                        Dim CanDelete As Boolean = False

                        If MessageBoxService.ShowMessage("Weet u zeker dat u de gekoppelde fiatteur wilt verwijderen voor deze factuur?", "Fiatteur verwijderen?", MessageButton.YesNo, MessageIcon.Question, MessageResult.No) = MessageResult.Yes Then
                            If SELVINIAVersion.Instance.Type = SELVINIAType.MU AndAlso SELVINIALicense.Instance.InvoicePortalLicense Then
                                'Update fiatteringsportal
                                SplashScreenService.ShowSplashScreen()
                                SplashScreenService.SetSplashScreenState("Verwijderen fiatteur op fiatteringsportal...")
                                ' Passes the status value 99, the row's PortalApprovalGUID, the
                                ' invoice GUID, and the ApproverGUID in the account-name position.
                                CanDelete = Await ChangeApprovalStatus(form.PortalApprovalGUID, 99, form.ApproveInvoiceGUID, form.ApproverGUID)
                            Else
                                CanDelete = True
                            End If
                        End If

                        ' The splash screen is shown on every path into this block and is hidden
                        ' at the end, after the comments update.
                        SplashScreenService.ShowSplashScreen()
                        SplashScreenService.SetSplashScreenState("Verwijderen fiatteur...")

                        If CanDelete Then

                            ' The comment text is rewritten to record who removed the approver.
                            ' Anything from "Doorgestuurd door " onward is cut off. For example,
                            ' "Check bedrag Doorgestuurd door <name>" becomes "Fiatteur verwijderd
                            ' door <user> - Origineel commentaar: Check bedrag".
                            If String.IsNullOrWhiteSpace(form.Comments) Then
                                form.Comments = $"Fiatteur verwijderd door {LoggedInUser.Instance.UserName}"
                            Else
                                Dim commentsSplit = {"Doorgestuurd door "}
                                form.Comments = form.Comments?.Split(commentsSplit, StringSplitOptions.None)(0).TrimEnd
                                form.Comments = $"Fiatteur verwijderd door {LoggedInUser.Instance.UserName} - Origineel commentaar: {form.Comments}"
                            End If

                            form.Archived = True
                            WorkflowApproveInvoice.UpdateApproveInvoice(form, DateTime.Now)
                        End If

                        ' This runs whether or not the row was archived.
                        WorkflowService.UpdateApprovalCommentsInKingPost(form, Me.SelectedConfiguration, Me.MessageBoxService, SplashScreenService)

                        SplashScreenService.HideSplashScreen()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' The row is checked in this order: an approver must be assigned, that approver must not
        ''' already be active on the invoice, and it must not be the admin approver of the selected
        ''' configuration.
        ''' </summary>
        Public Async Sub SaveApproverRowCommand_Execute(arg As Object)
            Dim form As WorkflowApproveInvoice = TryCast(arg, WorkflowApproveInvoice)

            If form Is Nothing = False Then
                If form.ApproverID = 0 Then
                    MessageBoxService.ShowMessage("Geen fiatteur gekoppeld, deze moet u eerst toewijzen voor deze regel kan worden opgeslagen.", "Geen fiatteur gekoppeld", MessageButton.OK, MessageIcon.Error)
                Else
                    ' The edited row is itself in the collection and counted. So one other active
                    ' row with the same ApproverID gives a count of 2, which is refused.
                    If Me.ApproveInvoiceCollection.Where(Function(x) x.Archived = False AndAlso x.ApproverID = form.ApproverID).Count > 1 Then
                        MessageBoxService.ShowMessage("Deze fiatteur is al gekoppeld aan deze factuur, u kunt deze niet nog een keer toewijzen.", "Fiatteur al gekoppeld", MessageButton.OK, MessageIcon.Error)
                    Else
                        ' If the configuration has no such approver, FirstOrDefault gives Nothing
                        ' and the check below is skipped.
                        Dim f2kadmin = WorkflowApprover.GetF2KADMINApproverByKingConfigID(CInt(Me.SelectedConfiguration.ID)).FirstOrDefault

                        If f2kadmin Is Nothing = False AndAlso form.ApproverID = f2kadmin.ID Then
                            'F2KADMIN mag niet worden gekoppeld.
                            MessageBoxService.ShowMessage("De F2KADMIN fiatteur mag niet worden gekoppeld, dit is een interne fiatteur van Factuur2King.", "F2KADMIN koppelen niet toegestaan", MessageButton.OK, MessageIcon.Error)
                            Exit Sub
                        End If

                        Dim oldApproveInvoice As New WorkflowApproveInvoice

                        ' A changed approver is saved as a new row. The clone keeps the old ID and
                        ' values for archiving below, and resetting ID to 0 sends the form down
                        ' the insert path.
                        If form.UserChangedAssignedApprover Then
                            'Bewaar oude regel
                            oldApproveInvoice = form.Clone
                            form.ID = 0
                        End If

                        Dim changeDate = DateTime.Now

                        ' New rows get MatchingRules 1. When the approver record is found, its
                        ' group and group order are copied; otherwise these keep their current
                        ' values.
                        If form.ID = 0 Then
                            'Standaard kopieren van configuratie fiatteur relatie
                            form.MatchingRules = 1
                            Dim approver = WorkflowApprover.GetWorkflowApproverByID(form.ApproverID)

                            If approver Is Nothing = False Then
                                form.ApproverGroup = approver.WorkflowApproverApproverGroup
                                form.ApproverGroupOrder = approver.ApproverGroupOrder
                            End If

                            ' Every row of the invoice shares one ApproveInvoiceGUID, so the first
                            ' row that has one supplies it. If no row has one, the
                            ' null-conditional gives Nothing.
                            form.ApproveInvoiceGUID = Me.ApproveInvoiceCollection.Where(Function(x) String.IsNullOrWhiteSpace(x.ApproveInvoiceGUID) = False).FirstOrDefault?.ApproveInvoiceGUID
                            form.AddedDate = changeDate
                            form.InvoiceID = Me.SelectedItem.ID
                            form.ApproveBeforeDate = Me.SelectedItem.ApproveBeforeDate
                            form.PortalApprovalGUID = Nothing
                            form.SyncToPortal = True
                            form.LastUpdated = changeDate
                            ' The ID returned by the save is stored back so that a later save of
                            ' this row takes the update path instead of inserting again.
                            form.ID = CInt(WorkflowApproveInvoice.SaveApproveInvoice(form, changeDate))
                        Else
                            Dim commentsSplit = {"Doorgestuurd door "}
                            Dim oriComment = form.Comments

                            ' For rows created by another approver, the forwarded part of the
                            ' comment is stripped only for the stored update. The full text is put
                            ' back in memory right after the update.
                            If form.CreatedByApproverID > 0 Then
                                form.Comments = form.Comments?.Split(commentsSplit, StringSplitOptions.None)(0).TrimEnd
                            End If

                            form.SyncToPortal = True
                            form.LastUpdated = changeDate
                            WorkflowApproveInvoice.UpdateApproveInvoice(form, changeDate)
                            form.Comments = oriComment
                        End If

                        ' The clone becomes the archived record of the previous assignment. It is
                        ' given back the original approver and marked Archived.
                        If form.UserChangedAssignedApprover Then
                            'Update oude rij
                            oldApproveInvoice.ApproverID = form.OriginalAssignedApproverID
                            oldApproveInvoice.Archived = True

                            ' Each original value is copied back only when it compares unequal to
                            ' Nothing; otherwise the cloned value is kept.
                            If oldApproveInvoice.OriginalApproveOrder <> Nothing Then
                                oldApproveInvoice.ApproveOrder = oldApproveInvoice.OriginalApproveOrder
                            End If

                            If oldApproveInvoice.OriginalMinimumApprovers <> Nothing Then
                                oldApproveInvoice.MinimumApprovers = oldApproveInvoice.OriginalMinimumApprovers
                            End If

                            If oldApproveInvoice.OriginalApproverGroupOrder <> Nothing Then
                                oldApproveInvoice.ApproverGroupOrder = oldApproveInvoice.OriginalApproverGroupOrder
                            End If

                            ' The comment starts again from the original text and gets the same
                            ' removal note and cut at "Doorgestuurd door " as in the delete
                            ' command.
                            oldApproveInvoice.Comments = oldApproveInvoice.OriginalComments

                            If String.IsNullOrWhiteSpace(oldApproveInvoice.Comments) Then
                                oldApproveInvoice.Comments = $"Fiatteur verwijderd door {LoggedInUser.Instance.UserName}"
                            Else
                                Dim commentsSplit = {"Doorgestuurd door "}
                                oldApproveInvoice.Comments = oldApproveInvoice.Comments?.Split(commentsSplit, StringSplitOptions.None)(0).TrimEnd
                                oldApproveInvoice.Comments = $"Fiatteur verwijderd door {LoggedInUser.Instance.UserName} - Origineel commentaar: {oldApproveInvoice.Comments}"
                            End If

                            oldApproveInvoice.SyncToPortal = True
                            ' The archived old row is marked for portal sync and stored with the
                            ' current time.
                            WorkflowApproveInvoice.UpdateApproveInvoice(oldApproveInvoice, DateTime.Now)
                        End If

                        ' The portal is only updated when the version type is MU and the portal
                        ' license is enabled. The same condition is used in ChangeApprovalStatus
                        ' and the delete command.
                        If SELVINIAVersion.Instance.Type = SELVINIAType.MU AndAlso SELVINIALicense.Instance.InvoicePortalLicense Then
                            Await PrepareAndSendUpdatedApproveInvoiceToPortalAsync(form.InvoiceID, form.ApproveInvoiceGUID)
                        End If

                        WorkflowService.UpdateApprovalCommentsInKingPost(form, Me.SelectedConfiguration, Me.MessageBoxService, Me.SplashScreenService)

                        ' The view is refreshed so that the grid shows the new ID and the changed
                        ' rows.
                        ApproveInvoiceCollectionView.View.Refresh()
                    End If
                End If
            End If
        End Sub

    End Class

End Namespace
