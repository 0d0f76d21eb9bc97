' Handles backward navigation through the batch of invoices shown by the view, and the duplicate
' checks run against that batch. Moving back happens only when the split-row totals, the warehouse
' totals and the warehouse window checks all pass. The invoice being left is then saved, its split
' rows are cleared and the cursor moves one step back, staying on the first item at the start. The
' newly current invoice is processed or saved according to its status and the import process type,
' and then loaded. The three batch checks each look up a value of the current invoice in
' InvoiceCollection, set a flag on that invoice and restore its UserIsEditing state, while
' GetDefaultCurrencyCode picks a currency code from CurrencyCollection with a fixed fallback.
Imports System.Collections.ObjectModel
Imports System.Linq
Imports SELVINIA.Common.Model
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers

Namespace ViewModel
Partial Public Class CheckInvoiceViewModel
    Inherits DevExpress.Mvvm.NavigationViewModelBase

#Region "Methods"

#Region "NavigationCommands"

    ''' <summary>
    ''' LoadingFinished stays False for the whole run and is set back to True at the end, even when
    ''' a check blocks the move; in that case nothing is saved and the cursor stays where it is.
    ''' </summary>
    Public Sub PreviousInvoiceCommand_Execute(arg As Object)

        If SELVINIA.Helpers.Logging.IsLoggingEnabled Then _logger.Info("NAVIGATE TO PREVIOUS INVOICE")

        LoadingFinished = False

        If SELVINIA.Helpers.Logging.IsLoggingEnabled Then _logger.Info("     Check if there is an invoicetotal difference with splitrows")

        If SplitRowTotalIsEqualToInvoiceTotal() AndAlso WarehouseTotalsAreEqual() AndAlso IsWarehouseWindowClosed() Then

            ' Workflow display mode skips saving the invoice being left; every other mode saves it
            ' before the cursor moves, so the edits are written for the old current item.
            If _processType <> ImportProcessType.ShowWorkflowInvoice Then

                If SELVINIA.Helpers.Logging.IsLoggingEnabled Then

                    _logger.Info("     Save changes")
                    WriteInvoiceDataToLog(TryCast(InvoiceCollectionView.View.CurrentItem, Invoice))

                End If

                SaveChanges(True)

            End If

            'remove all collection
            If SELVINIA.Helpers.Logging.IsLoggingEnabled Then _logger.Info("     Clear splitrows")
            ' Split rows belong to the invoice being left, so they are emptied before the move and
            ' are not carried over to the next invoice.
            SplitInvoiceCollection.Clear()

            If SELVINIA.Helpers.Logging.IsLoggingEnabled Then _logger.Info("     Move to previous invoice")
            InvoiceCollectionView.View.MoveCurrentToPrevious()

            ' MoveCurrentToPrevious on the first item places the cursor before the first item, for
            ' example from position 0 to -1; moving back to 0 keeps CurrentItem non-null for the
            ' casts below.
            If InvoiceCollectionView.View.IsCurrentBeforeFirst Then
                InvoiceCollectionView.View.MoveCurrentToFirst()
            End If

            ' An invoice that is still imported is processed now, unless the batch is a UBL
            ' purchase import or a UBL sales import.
            If TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).FactuurStatus = InvoiceStatus.Geimporteerd AndAlso
                Not _processType = ImportProcessType.ImportUBLInvoice AndAlso
                Not _processType = ImportProcessType.ImportUBLSalesInvoice Then
                ProcessNewInvoice(_processType)
            End If

            ' For a UBL purchase import, an imported invoice instead has its workflow values
            ' refreshed and is saved with False, unlike the save with True of the invoice being
            ' left.
            If TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).FactuurStatus = InvoiceStatus.Geimporteerd AndAlso
                _processType = ImportProcessType.ImportUBLInvoice Then
                ValueOfInterestToWorkflowChanged()
                If SELVINIA.Helpers.Logging.IsLoggingEnabled Then _logger.Info("     Save changes")
                SaveChanges(False)
            End If

            ' UserIsEditing is cleared before LoadInvoice(True), so the loaded invoice starts out
            ' as not being edited.
            TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = False
            LoadInvoice(True)

        End If

        LoadingFinished = True

    End Sub

    ''' <summary>
    ''' Flags the current invoice when another invoice in the batch has the same external ID and the
    ''' same creditor. When the ID is blank, or the lookup throws, the flags are left as they were.
    ''' </summary>
    Private Sub ExternalInvoiceIDInCurrentBatchCheck()

        Dim wasEditing As Boolean = False

        If TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing Then wasEditing = True

        If Not String.IsNullOrWhiteSpace(TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).ExternalInvoiceID) Then
            Try
                ' Matches case-insensitively and compares only the first match in the batch. A hit
                ' counts only for the same creditor and a different ID. An invoice in the batch
                ' with a Nothing ExternalInvoiceID is skipped.
                Dim currentInvoice = InvoiceCollection.FirstOrDefault(Function(s) s.ExternalInvoiceID IsNot Nothing AndAlso s.ExternalInvoiceID.ToLower() = TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).ExternalInvoiceID.ToLower())
                If currentInvoice IsNot Nothing Then
                    ' Example: invoices A (ID 1) and B (ID 2) share an external ID and a creditor.
                    ' Checking B finds A first and flags B, but checking A finds A itself and
                    ' clears A's flag.
                    If currentInvoice.CreditorNumber = TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber AndAlso Not currentInvoice.ID = TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).ID Then
                        TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).isInvoiceAlreadyUsed = False
                        TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).isInvoiceAlreadyUsedCurrentBatch = True

                    Else
                        TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).isInvoiceAlreadyUsedCurrentBatch = False
                    End If
                Else
                    TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).isInvoiceAlreadyUsedCurrentBatch = False
                End If


            Catch ex As Exception
            End Try
        End If
        ' If the invoice was not being edited on entry, UserIsEditing is set to False again; an
        ' invoice that was being edited is left unchanged.
        If Not wasEditing Then
            TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = False
        End If
    End Sub

    ''' <summary>
    ''' Flags a journal-row reference that another invoice of the same creditor in the batch already
    ''' uses. Unlike the other checks, a blank reference clears the flag.
    ''' </summary>
    Private Sub JournalRowReferenceDInCurrentBatchCheck()
        Dim wasEditing As Boolean = False

        If TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing Then wasEditing = True


        If Not String.IsNullOrWhiteSpace(DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).JournalrowReferenceNumber) Then
            Try
                Dim currentInvoice = InvoiceCollection.FirstOrDefault(Function(s) s.JournalrowReferenceNumber = DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).JournalrowReferenceNumber AndAlso s.CreditorNumber = DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber)
                If currentInvoice IsNot Nothing Then
                    ' A duplicate counts only when HideReferenceWhenBookingMade is on. With it
                    ' off, the flag is always cleared, and a first match that is the invoice
                    ' itself also clears it.
                    If KingConfiguration.HideReferenceWhenBookingMade AndAlso Not currentInvoice.ID = DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).ID Then
                        TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).isJournalRowReferenceAlreadyUsedCurrentBatch = True
                    Else
                        TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).isJournalRowReferenceAlreadyUsedCurrentBatch = False
                    End If
                Else
                    TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).isJournalRowReferenceAlreadyUsedCurrentBatch = False
                End If


            Catch ex As Exception
            End Try
        Else
            TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).isJournalRowReferenceAlreadyUsedCurrentBatch = False
        End If
        If Not wasEditing Then
            TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = False
        End If
    End Sub

    ''' <summary>
    ''' Flags an item number used by another invoice in the batch, matched exactly and without
    ''' regard to the creditor; when the flag is set, isItemNumberAlreadyUsed is cleared. A blank
    ''' number or a lookup that throws leaves the flags unchanged.
    ''' </summary>
    Private Sub ItemNumberInCurrentBatchCheck()
        Dim wasEditing As Boolean = False

        If TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing Then wasEditing = True

        If Not String.IsNullOrWhiteSpace(DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).ItemNumber) Then
            Try
                Dim currentInvoice = InvoiceCollection.FirstOrDefault(Function(s) s.ItemNumber = DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).ItemNumber)
                If currentInvoice IsNot Nothing Then
                    If Not currentInvoice.ID = DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).ID Then
                        TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).isItemNumberAlreadyUsed = False
                        TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).isItemNumberAlreadyUsedCurrentBatch = True
                    Else
                        TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).isItemNumberAlreadyUsedCurrentBatch = False
                    End If
                Else
                    TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).isItemNumberAlreadyUsedCurrentBatch = False
                End If
            Catch ex As Exception
            End Try
        End If
        If Not wasEditing Then
            TryCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the code as stored in CurrencyCollection for a case-insensitive match on eur, so an
    ''' entry EUR returns EUR; an empty collection or no match returns Eur.
    ''' </summary>
    Private Function GetDefaultCurrencyCode() As String
        If CurrencyCollection.Count > 0 Then
            Dim eur = CurrencyCollection.Where(Function(v) v.currencycode.ToLower = "eur").FirstOrDefault()
            If eur IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(eur.currencycode) Then
                Return eur.currencycode
            End If
        End If
        Return "Eur"
    End Function

#End Region

#End Region


End Class
End Namespace
