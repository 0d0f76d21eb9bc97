' Refills the journal-row list offered for invoice matching. It picks the matching ledger from the
' current import process type, shows a placeholder row while the King database is queried, and
' then replaces the placeholder with the returned open rows.
Imports DevExpress.Mvvm
Imports DevExpress.Xpo
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.ViewModel.CheckInvoiceActions
Imports SELVINIA.ViewModel.WorkflowActions
Imports SELVINIA.Enums
Imports DevExpress.Mvvm.POCO
Imports System.Windows
Imports DevExpress.Xpf.Grid
Imports DevExpress.Docs
Imports SELVINIA.Helpers
Imports System.Deployment.Application
Imports SELVINIA.Common.PortalDatabase
Imports SELVINIA.Common.Enums
Imports Microsoft.ApplicationInsights
Imports Microsoft.ApplicationInsights.Channel
Imports Microsoft.ApplicationInsights.Extensibility
Imports Microsoft.ApplicationInsights.DataContracts
Imports SELVINIA.Common.PortalEnums
Imports System.Net.Http
Imports Infralution.Licensing
Imports SELVINIA.AnalyzePDF
Imports SELVINIA.ViewModel.AccessAD
Imports SELVINIA.MatchWarehouse
Imports System.Windows.Controls
Imports SELVINIA.Common.Helpers

Namespace ViewModel
    Partial Public Class CheckInvoiceViewModel
        Inherits NavigationViewModelBase

        ''' <summary>
        ''' HideReferenceWhenBookingMade is passed unchanged to the database query, which decides
        ''' how it filters rows.
        ''' </summary>
        Async Sub ReloadJournalRowCollection(HideReferenceWhenBookingMade As Boolean)
            Dim LedgerForMatching As String = ""
            ' Purchase flows, including workflow edits, match against the purchase ledger setting,
            ' and sales flows match against the sales ledger setting. Any other process type keeps
            ' the initial value.
            If _processType = SELVINIA.Enums.Enums.ImportProcessType.ImportInvoice OrElse _processType = SELVINIA.Enums.Enums.ImportProcessType.ImportUBLInvoice OrElse Me._processType = SELVINIA.Enums.Enums.ImportProcessType.EditWorkflowInvoice Then
                LedgerForMatching = KingConfiguration.LedgerMatchingLedgernumber
            ElseIf _processType = SELVINIA.Enums.Enums.ImportProcessType.ImportSalesInvoice OrElse _processType = SELVINIA.Enums.Enums.ImportProcessType.ImportUBLSalesInvoice Then
                LedgerForMatching = KingConfiguration.LedgerMatchingLedgernumberSalesInvoice
            End If

            Me.JournalRowCollection.Clear()

            ' Clearing first and then adding this single row means the user sees only the progress
            ' text until the query returns.
            Me.JournalRowCollection.Add(New JournalRow() With {.combined = "Bezig met ophalen..."})

            Dim JournalRows As List(Of JournalRow)
            Try
                JournalRows = SELVINIA.Common.KingDatabase.LoadOpenJournalRowList(LedgerForMatching, _processType, HideReferenceWhenBookingMade)
            Catch ex As Exception
                ' The exception is dropped with no message, and the placeholder is removed.
                Me.JournalRowCollection.Clear()
                Return
            End Try

            ' Drops the loading row before the results are added. If the query throws, the list
            ' is left empty.
            Me.JournalRowCollection.Clear()
            ' Rows are added one by one in the order the query returned them.
            For Each JR In JournalRows
                Me.JournalRowCollection.Add(JR)
            Next

        End Sub
    End Class


End Namespace
