' Refills the workflow status screen's invoice list for one King configuration and approver. It
' can narrow the list to one approval status and add UBL invoices. It then reloads the creditor,
' ledger and approver lists, loads the approval rows of the selected invoice and updates the
' status counters. Each collection view is created once around its collection, so later refills
' reach the screen through the same view.
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.POCO
Imports SELVINIA.Common.Model
Imports SELVINIA.Enums
Imports SELVINIA.Workflow
Imports System.Windows.Forms
Imports SELVINIA.Common.Classes
Imports SELVINIA.Helpers
Imports Factuur2King20.Classes
Imports SELVINIA.Common
Imports System.Windows.Data

Namespace ViewModel
    Partial Public Class WorkflowStatusViewModel
        Inherits NavigationViewModelBase

        Public Sub GetInvoicesByKingConfigID(KingConfigID As Long, InvoiceType As String, ApprovalStatus As String, AlsoIncludeUBL As Boolean, ApproverID As Long)
            ' A non-empty status filters both the main query and the UBL query, while an empty or
            ' null status loads every invoice still to approve.
            If Not String.IsNullOrEmpty(ApprovalStatus) Then
                InvoiceCollection.Clear()
                For Each inv In WorkflowApproveInvoice.GetToApproveInvoicesByKingConfigID(KingConfigID, InvoiceType, ApproverID).Where(Function(x) x.ApprovalStatus = ApprovalStatus).OrderBy(Function(x) x.ID)
                    InvoiceCollection.Add(inv)
                Next
                ' UBL invoices are appended after the requested type, and each batch is sorted by
                ' ID on its own, so main IDs 5 and 9 followed by UBL ID 3 give 5, 9, 3.
                If AlsoIncludeUBL Then
                    For Each inv In WorkflowApproveInvoice.GetToApproveInvoicesByKingConfigID(KingConfigID, "UBL", ApproverID).Where(Function(x) x.ApprovalStatus = ApprovalStatus).OrderBy(Function(x) x.ID)
                        InvoiceCollection.Add(inv)
                    Next
                End If
            Else
                InvoiceCollection.Clear()
                For Each inv In WorkflowApproveInvoice.GetToApproveInvoicesByKingConfigID(KingConfigID, InvoiceType, ApproverID).OrderBy(Function(x) x.ID)
                    InvoiceCollection.Add(inv)
                Next
                If AlsoIncludeUBL Then
                    For Each inv In WorkflowApproveInvoice.GetToApproveInvoicesByKingConfigID(KingConfigID, "UBL", ApproverID).OrderBy(Function(x) x.ID)
                        InvoiceCollection.Add(inv)
                    Next
                End If
            End If

            ReloadCreditorCollection()
            ReloadLedgerCollection()
            ReloadApproverCollection()

            ' The view is built only on the first call, and later calls reuse it because the same
            ' collection instance is cleared and refilled.
            If InvoiceCollectionView Is Nothing Then
                InvoiceCollectionView = New CollectionViewSource() With {.Source = InvoiceCollection}
            End If

            ApproveInvoiceCollection.Clear()
            ' Approval rows are loaded only when an invoice is selected, and cancelled rows are
            ' skipped.
            If SelectedItem IsNot Nothing Then
                ' CInt throws OverflowException if the configuration ID exceeds the Integer range.
                Dim SELVINIAAdminID As Long = WorkflowService.GetSELVINIAAdminID(CInt(SelectedConfiguration.ID))
                Dim approveInvoices As List(Of WorkflowApproveInvoice) = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(SelectedItem.ID, True, True, SELVINIAAdminID, False)
                For Each appr In approveInvoices.Where(Function(x) x.ApprovalStatus <> Enums.ApproveInvoiceStatus.Geannuleerd)
                    ApproveInvoiceCollection.Add(appr)
                Next
            End If
            If ApproveInvoiceCollectionView Is Nothing Then
                ApproveInvoiceCollectionView = New CollectionViewSource() With {.Source = ApproveInvoiceCollection}
            End If
            SplashScreenService.HideSplashScreen()

            ' Counters are refreshed only on unfiltered loads, so with a status filter they keep
            ' the totals from the last unfiltered call.
            If String.IsNullOrEmpty(ApprovalStatus) Then
                CountAllInvoices = InvoiceCollection.Count
                CountNotStarted = InvoiceCollection.Where(Function(x) x.ApprovalStatus = "Nieuw").Count
                CountApproved = InvoiceCollection.Where(Function(x) x.ApprovalStatus = "Goedgekeurd").Count
                CountDisapproved = InvoiceCollection.Where(Function(x) x.ApprovalStatus = "Afgekeurd").Count
                CountInProgress = InvoiceCollection.Where(Function(x) x.ApprovalStatus = "In proces").Count
                CountDatePassed = InvoiceCollection.Where(Function(x) x.ApprovalStatus = "Verlopen").Count
            End If
        End Sub

    End Class
End Namespace
