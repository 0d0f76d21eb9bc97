' Turns approval records from the invoice portal into local WorkflowApproveInvoice rows for this
' partial InvoicePortalSync class. CreateNewApprovalStatus builds and saves a row for a portal
' approval that has no local row yet. UpdateApprovalStatus applies a portal status to rows that
' already exist. Both map the numeric portal status the same way, convert portal UTC times into
' the class's tz zone while keeping the raw portal values, and then call
' WorkflowService.UpdateApprovalCommentsInKingPost. When a lookup fails, the user is told through
' the message box and splash screen services passed in, and the failure is logged.
Imports System.Data.SqlClient
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.ModuleInjection
Imports DevExpress.Utils
Imports DevExpress.Xpo.DB
Imports Factuur2King.Classes
Imports SELVINIA.AnalyzePDF.ClassFiles
Imports SELVINIA.AnalyzePDF.Classes
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.ModelBase
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers.ExtensionMethods
Imports SELVINIA.Helpers.Logging
Imports SELVINIAMapper
Imports SELVINIA.Workflow
Imports log4net
Imports System.Managed.Adb
Imports MoreLinq
Imports DevExpress.Xpf.LayoutControl.Native
Imports DevExpress.CodeParser
Imports System.Collections.Immutable
Imports PortalModel
Imports System.Web.Helpers
Imports System.Net.Http
Imports System.Net.Http.Formatting
Imports Newtonsoft.Json
Imports DevExpress.Mvvm.UI.ViewInjection
Imports System.Data.Entity
Imports Microsoft.Scripting.Hosting
Imports Microsoft.IdentityModel.Clients.ActiveDirectory
Imports DevExpress.XtraPdfViewer
Imports System.Threading.Tasks
Imports SELVINIA.Common
Imports SELVINIA.Views
Imports DevExpress.Xpf.Core
Imports SELVINIA.Licensing
Imports System.Management
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports Factuur2KingService
Imports Factuur2King20.factuur2kingService

Partial Public Class InvoicePortalSync



    ''' <summary>
    ''' Returns the saved record, or an empty WorkflowApproveInvoice when the approver or the
    ''' invoice cannot be resolved, so callers get a new object in every case and must not read it
    ''' as saved.
    ''' </summary>
    Private Function CreateNewApprovalStatus(apiresult As PortalModel.InvoiceStatus, Kingconfiguration As KingConfig, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService) As WorkflowApproveInvoice

        ' The portal identifies the invoice only by its GUID, so the local numeric invoice ID has
        ' to be looked up first.
        Dim InvoiceID As Integer = WorkflowApproveInvoice.GetApproveInvoiceIDByInvoiceGUID(apiresult.InvoiceGUID)
        Dim Approver As Integer = GetApproverIDFromAzureAccountName(apiresult.AzureAccountName, Kingconfiguration.AdministratieCode)

        ' A result of 0 from GetApproverIDFromAzureAccountName means the Azure account is not
        ' linked to any approver in this administration, and that is checked before the invoice.
        If Approver = 0 Then
            ' The splash screen is hidden so the modal error dialog is not covered by it, and it
            ' is shown again afterwards because the sync continues.
            SplashScreenService.HideSplashScreen()
            MessageBoxService.ShowMessage($"Fiatteringsportal fiatteur {apiresult.AzureAccountName} is niet gevonden in administratie {Kingconfiguration.AdministratieCode}{Environment.NewLine}voor de factuur met ID ""{apiresult.InvoiceGUID}"", controleer de toegewezen accounts aan de fiatteurs.", "Fiatteur niet gevonden", MessageButton.OK, MessageIcon.Error)
            If IsErrorLoggingEnabled() Then _logger.Error($"CreateNewApprovalStatus - Approver {apiresult.AzureAccountName} not found for invoice id {apiresult.InvoiceGUID}")
            SplashScreenService.ShowSplashScreen()
            Return New WorkflowApproveInvoice
        End If

        ' The Integer is read as a Boolean here, so any nonzero ID counts as found and 0 takes the
        ' not-found branch.
        If InvoiceID Then
            ' AddedDate and LastUpdated are stored converted from UTC into tz, and the unconverted
            ' portal values go to the InvoicePortal fields. Comments are cut to their first 4000
            ' characters. ApproveOrder, MinimumApprovers, ApproverGroup and ApproverGroupOrder are
            ' read with .Value, so the portal must supply them, or a nullable without a value
            ' throws. The forward-to and created-by accounts are resolved like the approver and
            ' become 0 when not found.
            Dim ws = New WorkflowApproveInvoice() With
               {
                   .PortalApprovalGUID = apiresult.ApprovalGUID,
                   .AddedDate = TimeZoneInfo.ConvertTimeFromUtc(apiresult.AddedDate, tz),
                   .ApproveBeforeDate = apiresult.ApproveBeforeDate,
                   .ApproverID = CType(GetApproverIDFromAzureAccountName(apiresult.AzureAccountName, Kingconfiguration.AdministratieCode), Long),
                   .Comments = apiresult.Comments?.Left(4000),
                   .InvoiceID = CType(InvoiceID, Long),
                   .LastUpdated = TimeZoneInfo.ConvertTimeFromUtc(apiresult.LastUpdated, tz),
                   .ApproveInvoiceGUID = apiresult.InvoiceGUID,
                   .ApproveOrder = CInt(apiresult.ApproveOrder.Value),
                   .MinimumApprovers = apiresult.MinimumApprovers.Value,
                   .InvoicePortalAddedDate = apiresult.AddedDate,
                   .InvoicePortalLastUpdated = apiresult.LastUpdated,
                   .SentDeletedToPortal = False,
                   .SentFinishedToPortal = False,
                   .ApproverGroup = CLng(apiresult.ApproverGroup.Value),
                   .ApproverGroupOrder = apiresult.ApproverGroupOrder.Value,
                   .Archived = apiresult.Archived,
                   .LockForwarding = apiresult.LockForwarding.GetValueOrDefault(False),
                   .ForwardToApproverID = CType(GetApproverIDFromAzureAccountName(apiresult.ForwardToAzureAccountName, Kingconfiguration.AdministratieCode), Long),
                   .CreatedByApproverID = CType(GetApproverIDFromAzureAccountName(apiresult.createdByApproverAccountName, Kingconfiguration.AdministratieCode), Long),
                   .CreatedByApproverComment = apiresult.CreatedByApproverComment,
                   .ApproverCommentForNextApprover = apiresult.ApproverCommentForNextApprover
               }

            ' The portal codes map as 0 to Nieuw, 1 to Goedgekeurd and 2 to Afgekeurd. Code 99
            ' only marks the record archived and leaves ApprovalStatus at its default. Any other
            ' code becomes Nieuw.
            Select Case apiresult.ApprovalStatus
                Case 0
                    ws.ApprovalStatus = ApproveInvoiceStatus.Nieuw
                Case 2
                    ws.ApprovalStatus = ApproveInvoiceStatus.Afgekeurd
                Case 1
                    ws.ApprovalStatus = ApproveInvoiceStatus.Goedgekeurd
                Case 99
                    ws.Archived = True
                Case Else
                    ws.ApprovalStatus = ApproveInvoiceStatus.Nieuw
            End Select

            ' The record is saved first, and only then are its comments pushed to King.
            WorkflowApproveInvoice.SaveApproveInvoice(ws, ws.LastUpdated)

            WorkflowService.UpdateApprovalCommentsInKingPost(ws, Kingconfiguration, MessageBoxService, SplashScreenService)

            Return ws
        Else
            ' Same hide, message and re-show sequence as for a missing approver, here for an
            ' invoice GUID that is not in this administration.
            SplashScreenService.HideSplashScreen()
            MessageBoxService.ShowMessage($"Portal factuur met ID ""{apiresult.InvoiceGUID}"" is niet gevonden in deze administratie,{Environment.NewLine}misschien is deze verwijderd uit de database of er is een backup teruggezet?", "Factuur GUID niet gevonden", MessageButton.OK, MessageIcon.Error)
            If IsErrorLoggingEnabled() Then _logger.Error($"CreateNewApprovalStatus - Invoice GUID {apiresult.InvoiceGUID} not found")
            SplashScreenService.ShowSplashScreen()
            Return New WorkflowApproveInvoice
        End If
    End Function



    ''' <summary>
    ''' Applies one portal status result to every local row in queryApproveInvoice, in ascending ID
    ''' order.
    ''' </summary>
    Private Sub UpdateApprovalStatus(queryApproveInvoice As List(Of WorkflowApproveInvoice), apiresult As PortalModel.InvoiceStatus, syncresult As PortalModel.SyncInvoiceResult, Kingconfiguration As KingConfig, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService)

        For Each wif As WorkflowApproveInvoice In (From x In queryApproveInvoice Order By x.ID)
            ' Rows are left untouched when their invoice has status Mislukt, when the approval is
            ' Geannuleerd, or when a delete or finish has already been sent to the portal.
            If Not (_invoice.GetInvoiceStatusByID(wif.InvoiceID) = Global.SELVINIA.Enums.Enums.InvoiceStatus.Mislukt OrElse wif.ApprovalStatus = ApproveInvoiceStatus.Geannuleerd) AndAlso Not wif.SentDeletedToPortal AndAlso Not wif.SentFinishedToPortal Then
                ' Archived is first copied from the portal, and a status code of 99 then forces it
                ' to True in the Select below.
                wif.Archived = apiresult.Archived
                Select Case apiresult.ApprovalStatus
                    Case 0
                        wif.ApprovalStatus = ApproveInvoiceStatus.Nieuw
                    Case 2
                        wif.ApprovalStatus = ApproveInvoiceStatus.Afgekeurd
                    Case 1
                        wif.ApprovalStatus = ApproveInvoiceStatus.Goedgekeurd
                    ' Code 99 archives the row but keeps its current ApprovalStatus, unlike the
                    ' other codes.
                    Case 99
                        wif.Archived = True
                    Case Else
                        wif.ApprovalStatus = ApproveInvoiceStatus.Nieuw
                End Select

                ' An archive-only update (code 99) keeps the existing comments, forwarding and
                ' creator details, and only the other codes overwrite them from the portal.
                If Not apiresult.ApprovalStatus = 99 Then
                    wif.Comments = apiresult.Comments?.Left(4000)
                    wif.LockForwarding = apiresult.LockForwarding.GetValueOrDefault(False)
                    wif.ForwardToApproverID = GetApproverIDFromAzureAccountName(apiresult.ForwardToAzureAccountName, Kingconfiguration.AdministratieCode)
                    wif.ApproverCommentForNextApprover = apiresult.ApproverCommentForNextApprover
                    wif.CreatedByApproverID = GetApproverIDFromAzureAccountName(apiresult.createdByApproverAccountName, Kingconfiguration.AdministratieCode)
                    wif.CreatedByApproverComment = apiresult.CreatedByApproverComment
                End If
                ' The approval GUID and both timestamps are refreshed for every row that passed
                ' the filter, including archive-only updates.
                wif.PortalApprovalGUID = apiresult.ApprovalGUID
                wif.LastUpdated = TimeZoneInfo.ConvertTimeFromUtc(apiresult.LastUpdated, tz)
                wif.InvoicePortalLastUpdated = apiresult.LastUpdated

                WorkflowApproveInvoice.UpdateApproveInvoice(wif, wif.LastUpdated)
            End If
            ' This call sits outside the If, so King comments are updated for every row in the
            ' list, including rows the filter skipped.
            WorkflowService.UpdateApprovalCommentsInKingPost(wif, Kingconfiguration, MessageBoxService, SplashScreenService)
        Next

    End Sub

    ''' <summary>
    ''' Returns the approver ID matching the Azure account within the administration code.
    ''' CreateNewApprovalStatus treats a result of 0 as not found.
    ''' </summary>
    Private Function GetApproverIDFromAzureAccountName(AzureAccountName As String, AdministratieCode As String) As Integer
        GetApproverIDFromAzureAccountName = WorkflowApprover.GetWorkflowApproverByUserIDAndKingConfigID(AzureAccountName, AdministratieCode)
    End Function

    ''' <summary>
    ''' Awaits GenerateInvoiceForPortalAsync with the same arguments and returns its sync result
    ''' unchanged.
    ''' </summary>
    Public Async Function SendInvoiceToPortalAsync(AppAzureAccount As String, AppAzurePassword As String, invoice As Invoice, KingConfiguration As KingConfig, MessageBoxService As IMessageBoxService, SplashScreenService As ISplashScreenService) As Task(Of PortalModel.SyncInvoiceResult)
        Dim syncresult As PortalModel.SyncInvoiceResult = Await GenerateInvoiceForPortalAsync(AppAzureAccount, AppAzurePassword, invoice, KingConfiguration, MessageBoxService, SplashScreenService)
        Return syncresult
    End Function

End Class
