' Pushes invoice statuses that the portal is missing for the approve-invoice workflow records of
' the selected configuration. Each sender loads its records with a WorkflowApproveInvoice query
' keyed by SelectedConfiguration.ID, shows the splash screen, and steps through the records with a
' progress counter. It awaits one portal call per record, so requests go out one at a time.
' Finished and deleted records go through ChangePortalInvoiceStatus with a fixed status, and
' updated records go through PrepareAndSendUpdatedApproveInvoiceToPortalAsync. Each sender returns
' True once its loop ends.
Imports DevExpress.Mvvm
Imports DevExpress.Xpf.Grid
Imports SELVINIA.Common.Constants
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Utils
Imports SELVINIA.ViewModel
Imports System.Windows
Imports SELVINIA.Common
Imports SELVINIA.Enums.PortalSyncActionTypes
Imports PortalModel
Imports Newtonsoft.Json

Namespace ViewModel
Partial Public Class WorkflowStatusViewModel
    Inherits NavigationViewModelBase

    ''' <summary>
    ''' Only delegates to SendMissingDeletedStatusSetToPortal, so its result and side effects are
    ''' the same as that method's.
    ''' </summary>
    Public Async Function MissingDeletedStatusSetOnPortal(ByVal AppAzureAccount As String, ByVal AppAzurePassword As String) As Task(Of Boolean)

        Return Await SendMissingDeletedStatusSetToPortal(AppAzureAccount, AppAzurePassword)

    End Function

    Public Async Function SendMissingFinishedStatusSetToPortal(ByVal AppAzureAccount As String, ByVal AppAzurePassword As String) As Task(Of Boolean)

        Dim was = New WorkflowApproveInvoice()
        Dim cnt = 0
        Dim Ex As Exception
        SplashScreenService.ShowSplashScreen()

        SplashScreenService.SetSplashScreenState("Bijwerken afgerond status factuur op factuurportal...")
        Dim LWAPortals = was.GetNotFinishedConfirmedForPortalByKingConfigID(SelectedConfiguration.ID)
        For Each wap As WorkflowApproveInvoice In LWAPortals

            ' Any exception from one record is caught and discarded, so the loop moves on to the
            ' next record and the method still returns True.
            Try
                If Not String.IsNullOrWhiteSpace(wap.ApproveInvoiceGUID) Then
                    ' Records with a blank ApproveInvoiceGUID are skipped without advancing the
                    ' counter, so progress can stop short of the total; for example, 5 records
                    ' with one blank GUID ends at 4 of 5.
                    cnt = cnt + 1
                    SplashScreenService.SetSplashScreenProgress(cnt, LWAPortals.Count)
                    ' Sends the status Verwerkt for each record that the not-finished query
                    ' returned, passing True as the final argument.
                    Await ChangePortalInvoiceStatus(wap, AppAzureAccount, AppAzurePassword, SELVINIA.Enums.Enums.ApproveInvoiceStatus.Verwerkt, True)
                End If
            Catch Ex
            End Try

        Next

        Return True
    End Function

    Public Async Function SendMissingDeletedStatusSetToPortal(ByVal AppAzureAccount As String, ByVal AppAzurePassword As String) As Task(Of Boolean)

        Dim wad = New WorkflowApproveInvoice()
        Dim cnt = 0
        Dim Ex As Exception

        SplashScreenService.ShowSplashScreen()
        SplashScreenService.SetSplashScreenState("Bijwerken verwijderd status factuur op factuurportal...")
        Dim LWAPortals = wad.GetNotDeletedConfirmedForPortalByKingConfigID(SelectedConfiguration.ID)
        For Each wap As WorkflowApproveInvoice In LWAPortals

            Try
                If Not String.IsNullOrWhiteSpace(wap.ApproveInvoiceGUID) Then
                    cnt = cnt + 1
                    SplashScreenService.SetSplashScreenProgress(cnt, LWAPortals.Count)
                    ' This follows the same flow as the finished sender, but sends Geannuleerd for
                    ' each record that the not-deleted query returned.
                    Await ChangePortalInvoiceStatus(wap, AppAzureAccount, AppAzurePassword, SELVINIA.Enums.Enums.ApproveInvoiceStatus.Geannuleerd, True)
                End If
            Catch Ex
            End Try

        Next

        Return True
    End Function


#Region "Sent updates to Portal of Updated Workflow Approve Invoices"

    ''' <summary>
    ''' Load all updated invoice and prepare update and send to portal
    ''' </summary>
    Public Async Function SendMissingUpdatedStatusSetToPortal(ByVal AppAzureAccount As String, ByVal AppAzurePassword As String) As Task(Of Boolean)

        Dim wau = New WorkflowApproveInvoice()
        Dim cnt = 0
        Dim Ex As Exception

        SplashScreenService.ShowSplashScreen()
        SplashScreenService.SetSplashScreenState("Bijwerken verwijderd status factuur op factuurportal...")
        Dim LWAUpdates = wau.GetUpdatedInvoiceIDsByKingConfigID(SelectedConfiguration.ID)
        For Each wap As WorkflowApproveInvoice In LWAUpdates

            Try
                ' Unlike the other two senders, this one has no GUID check, so every record
                ' advances the counter and its ApproveInvoiceGUID is passed on as it is.
                cnt = cnt + 1
                SplashScreenService.SetSplashScreenProgress(cnt, LWAUpdates.Count)
                Await PrepareAndSendUpdatedApproveInvoiceToPortalAsync(wap.InvoiceID, wap.ApproveInvoiceGUID)
            Catch Ex
                ' On a failure the splash screen is hidden and an error box shows the exception
                ' message; the loop then carries on with the next record.
                SplashScreenService.HideSplashScreen()
                MessageBoxService.Show(String.Format("Het bijwerken van de factuurstatus is mislukt met de volgende reden: {1}.{0}{0}Probeert u het nog een keer of neem contact op met de King helpdesk.", Environment.NewLine, Ex.Message), "Bijwerken status mislukt", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

        Next

        Return True
    End Function

#End Region

End Class
End Namespace
