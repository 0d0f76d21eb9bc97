' Ribbon and menu commands for invoice review that delete invoices one at a time or in bulk, move
' invoices to another administration, and edit flags on the current invoice and its split rows. A
' bulk action confirms with the user, then calls DeleteInvoiceFromTable once per invoice. That
' method removes the related records and the database row, then hands over to
' NavigateToPreviousInvoice, which deletes the local PDF if asked and reloads the view only after
' the last invoice. The commands act on InvoiceCollectionView.View.CurrentItem and
' SplitInvoiceCollection, which these methods share.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports DevExpress.Mvvm
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Enums
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.King
Imports SELVINIA.MatchWarehouse
Imports SELVINIA.ViewModel
Imports Newtonsoft.Json
Imports log4net
Imports DevExpress.Mvvm.UI

Namespace ViewModel
Partial Public Class CheckInvoiceViewModel
    Inherits NavigationViewModelBase

#Region "Commands"

#Region "Ribbon Commands"

    ''' <summary>
    ''' Handles two bulk actions chosen by the type string: "delete" and "move". Any other value
    ''' does nothing. Each invoice is passed with a flag that is True only when its ID equals the ID
    ''' of the last item in the collection, so the expensive reload of the next invoice runs once,
    ''' at the end.
    ''' </summary>
    Public Sub DeleteInvoicesInBulk(actions As InvoiceBulkAction)
        If actions.type = "delete" Then
            Dim res As MessageBoxResult
            res = MessageBoxService.Show("Weet u zeker dat u de " & actions.InvoicesCollection.Count & " geselecteerde facturen wilt verwijderen?", "Geselecteerde facturen verwijderen?", System.Windows.MessageBoxButton.YesNo)
            If res = MessageBoxResult.No Then
                Return
            End If

            ' The PDF question is asked once for the whole batch, and the answer is passed to
            ' every invoice below, with per-invoice prompting turned off.
            Dim AskToDeletePdfDefaultAnswer As MessageBoxResult = MessageBoxService.Show("Wilt u ook alle bijbehorende PDF bestanden verwijderen?", "Alle PDF bestanden verwijderen?", System.Windows.MessageBoxButton.YesNo)

            SplashScreenService.ShowSplashScreen()
            SplashScreenService.SetSplashScreenState("Facturen verwijderen...")

            Dim processedfiles = 0

            For Each invoice In actions.InvoicesCollection
                If actions.InvoicesCollection.Last.ID = invoice.ID Then
                    DeleteInvoiceFromTable(invoice, False, AskToDeletePdfDefaultAnswer, True)
                Else
                    DeleteInvoiceFromTable(invoice, False, AskToDeletePdfDefaultAnswer, False)
                End If
                processedfiles += 1
                SplashScreenService.SetSplashScreenProgress(processedfiles, actions.InvoicesCollection.Count)
            Next

            SplashScreenService.HideSplashScreen()
        ElseIf actions.type = "move" Then
            Dim res As MessageBoxResult
            res = MessageBoxService.Show("Weet u zeker dat u deze " & actions.InvoicesCollection.Count & " facturen wilt verplaatsen naar administratie " & actions.AdministratieCode & "?", "Geselecteerde facturen verplaatsen?", System.Windows.MessageBoxButton.YesNo)
            If res = MessageBoxResult.No Then
                Return
            End If

            SplashScreenService.ShowSplashScreen()
            SplashScreenService.SetSplashScreenState("Facturen verplaatsen...")

            Dim processedfiles = 0

            ' Any copy failure hides the splash screen and returns before the delete pass starts,
            ' so no invoice is deleted when copying fails partway.
            Try
                For Each invoice In actions.InvoicesCollection
                    ExportToKingService.CopyInvoicesForProcessingWorkflowTemporaryLocation(invoice.PDFLocation, actions.FileLocation, MessageBoxService)
                    ExportToKingService.CopyInvoicesForProcessingWorkflowTemporaryLocation(invoice.UBLLocation, actions.FileLocation, MessageBoxService)
                    ExportToKingService.CopyInvoicesForProcessingWorkflowTemporaryLocation(invoice.ExcelLocation, actions.FileLocation, MessageBoxService)
                    processedfiles += 1
                    SplashScreenService.SetSplashScreenProgress(processedfiles, actions.InvoicesCollection.Count * 2)
                Next
            Catch ex As Exception
                SplashScreenService.HideSplashScreen()
                MessageBoxService.Show("Het kopiëren van het factuurbestand naar de administratie PDF scanbestanden map is mislukt: " & ex.Message, "", MessageBoxButton.OK, MessageBoxImage.Error)
                Return
            End Try

            ' Deletion after a move passes MessageBoxResult.No, so this step never deletes the
            ' source PDF.
            For Each invoice In actions.InvoicesCollection
                If actions.InvoicesCollection.Last.ID = invoice.ID Then
                    DeleteInvoiceFromTable(invoice, False, MessageBoxResult.No, True)
                Else
                    DeleteInvoiceFromTable(invoice, False, MessageBoxResult.No, False)
                End If
                processedfiles += 1
                SplashScreenService.SetSplashScreenProgress(processedfiles, actions.InvoicesCollection.Count * 2)
            Next

            SplashScreenService.HideSplashScreen()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Deletes one invoice. When AskToDeletePDF is False, the caller's default answer decides
    ''' whether the PDF is removed. The PDF path is captured up front and is deleted only after the
    ''' database delete succeeds, in NavigateToPreviousInvoice. LastInvoiceDeleted controls whether
    ''' the next invoice is loaded.
    ''' </summary>
    Public Sub DeleteInvoiceFromTable(invoice As Invoice, AskToDeletePDF As Boolean, AskToDeletePDFDefaultAnswer As MessageBoxResult, LastInvoiceDeleted As Boolean)
        If Logging.IsLoggingEnabled() Then _logger.Info("  DeleteInvoiceFromTable - DELETE INVOICE " & invoice.PDFLocation & " number " & invoice.ExternalInvoiceID & " from " & invoice.CreditorNumber & " (ID: " & invoice.ID & ")")

        Dim deletefile As Boolean = False
        Dim file As String = invoice.PDFLocation
        Dim Result As MessageBoxResult

        If AskToDeletePDF Then
            If Logging.IsLoggingEnabled() Then _logger.Info("  AskToDeletePDF")

            'Ask if the user wants to delete the local PDF file
            Result = MessageBoxService.Show("Wilt u ook het PDF bestand verwijderen?", "PDF bestand verwijderen?", System.Windows.MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes)
        Else
            Result = AskToDeletePDFDefaultAnswer
        End If


        If Result = MessageBoxResult.Yes Then
            deletefile = True
        End If

        'Close any MatchWarehouseWindow
        If (Application.Current.Windows.OfType(Of Factuur2King2._0.CreateNewMatchingScreen).Any) Then
            ' Every open matching window is closed before the records it may show are deleted.
            For Each matchWarehouseWindow As Factuur2King2._0.CreateNewMatchingScreen In Application.Current.Windows.OfType(Of Factuur2King2._0.CreateNewMatchingScreen)()
                matchWarehouseWindow.Close()
            Next
        End If

        'Delete from ProcessedWarehouseReceipt
        ProcessedWarehouseReceipt.DeleteProcessedWarehouseReceiptByScannedInvoiceID(invoice.ID)

        If Logging.IsLoggingEnabled() Then _logger.Info("  Clear collections")

        'Clear collections
        SplitInvoiceCollection.Clear()

        'Delete invoice from database (and InvoiceCollection)
        If Logging.IsLoggingEnabled() Then _logger.Info("  Remove invoice ID " & invoice.ID & " from database")
        ' On success the invoice also leaves InvoiceCollection, which empties the view when it was
        ' the last one. On failure the PDF is kept, and the user sees an error with no further
        ' navigation.
        If invoice.DeleteInvoiceByID(invoice.ID) Then
            If Logging.IsLoggingEnabled() Then _logger.Info("  Remove invoice ID " & invoice.ID & " from collection")

            InvoiceCollection.Remove(invoice)

            NavigateToPreviousInvoice(deletefile, file, LastInvoiceDeleted)
        Else
            'Invoice could not be deleted.
            MessageBoxService.Show("Door een onbekende fout was het niet mogelijk deze factuur te verwijderen.", "Onbekende fout", System.Windows.MessageBoxButton.OK, MessageBoxImage.Error)

            If Logging.IsErrorLoggingEnabled() Then _logger.Error("DeleteInvoiceFromTable - Unknown error messagebox shown")
        End If
    End Sub

    ''' <summary>
    ''' Despite the name, this method deletes the captured file and then either reloads the current
    ''' invoice of the view or, when the view is empty, replaces the main window content with the
    ''' start screen. LoadingFinished is False for the whole run and set back to True at the end.
    ''' </summary>
    Public Sub NavigateToPreviousInvoice(deletefile As Boolean, filelocation As String, LastInvoiceDeleted As Boolean)
        LoadingFinished = False
        If Logging.IsLoggingEnabled() Then _logger.Info("  NAVIGATE TO PREVIOUS INVOICE")

        'Now we go to the next invoice
        If Not InvoiceCollectionView.View.IsEmpty Then
            If Logging.IsLoggingEnabled() Then _logger.Info("    Go to next invoice")

            'We still have invoices left. Load the first invoice for the user.
            DeleteInvoice(deletefile, filelocation)

            ' In a bulk run every invoice except the last skips this block, so only the file is
            ' deleted for them.
            If LastInvoiceDeleted Then
                ' After removal the view can sit before its first item. Moving to the first item
                ' gives CurrentItem a value before it is cast below.
                If InvoiceCollectionView.View.IsCurrentBeforeFirst Then
                    InvoiceCollectionView.View.MoveCurrentToFirst()
                End If

                If Logging.IsLoggingEnabled() Then _logger.Info("START LOADING INVOICE " & DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).ExternalInvoiceID & " FROM " & DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber)

                ' A still-imported current invoice is processed first, except for the two UBL
                ' import types.
                If (DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).FactuurStatus = InvoiceStatus.Geimporteerd) And (_processType <> ImportProcessType.ImportUBLInvoice) And (_processType <> ImportProcessType.ImportUBLSalesInvoice) Then
                    'Process unprocessed invoice
                    If Logging.IsLoggingEnabled() Then _logger.Info("    Process unprocessed invoice")
                    ProcessNewInvoice(_processType)
                End If

                ' For an imported invoice under the UBL purchase import type, the workflow rules
                ' are re-applied instead of ProcessNewInvoice.
                If (DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).FactuurStatus = InvoiceStatus.Geimporteerd) And (_processType = ImportProcessType.ImportUBLInvoice) Then
                    If LastInvoiceDeleted Then
                        If Logging.IsLoggingEnabled() Then _logger.Info("    Apply workflow rules")
                        ValueOfInterestToWorkflowChanged()
                    End If
                End If

                If Logging.IsLoggingEnabled() Then _logger.Info("    Save changes")

                ' Changes are saved before LoadInvoice(True) reloads the current invoice into the
                ' screen.
                SaveChanges(False)

                If Logging.IsLoggingEnabled() Then _logger.Info("    Load invoice")

                'Load invoice
                LoadInvoice(True)
            End If
        Else
            If Logging.IsLoggingEnabled() Then _logger.Info("    No more invoices")

            'We're all out of invoices. Show general dashboard.
            DeleteInvoice(deletefile, filelocation)

            If Logging.IsLoggingEnabled() Then _logger.Info("  LOAD STARTSCREEN")

            'Load Startscreen
            DirectCast(Application.Current.MainWindow, Factuur2King2._0.MainWindow).MainWindowViewNavigation.Content = New StartScreen
        End If

        LoadingFinished = True
    End Sub

    ''' <summary>
    ''' Deletes the file only when deletefile is True and the file exists. Any exception from
    ''' cleanup or deletion is logged and swallowed, so a locked PDF never stops the invoice delete
    ''' that has already happened.
    ''' </summary>
    Private Sub DeleteInvoice(deletefile As Boolean, filelocation As String)
        'Delete the file from local disk
        If deletefile Then
            If Logging.IsLoggingEnabled() Then _logger.Info("    Delete file " & filelocation)

            If File.Exists(filelocation) Then
                Try
                    'Clean up any usage of the file
                    SELVINIA.Helpers.CleanUp.ReleaseFromAdobe()

                    'Try to delete file for 5 seconds
                    DeleteFileWithRetries(filelocation)
                Catch ex As Exception
                    If Logging.IsErrorLoggingEnabled() Then _logger.Error("DeleteInvoiceFromTable - Deleting file " & filelocation, ex)

                    Return
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Retries File.Delete on IOException with a 100 ms sleep each time. retry starts at 5000 and
    ''' drops by 100 per failure while it is still &gt;= 0, which gives 51 retries, about 5.1
    ''' seconds, before the exception is rethrown. Other exception types are not caught here and go
    ''' straight to the caller.
    ''' </summary>
    Private Sub DeleteFileWithRetries(filelocation As String)
        If File.Exists(filelocation) Then
            Dim retry As Integer = 5000
            Dim finished As Boolean = False

            While finished = False
                Try
                    File.Delete(filelocation)
                Catch e As IOException
                    ' Trace: failures at retry 5000, 4900, ..., 0 each sleep. After the check at
                    ' 0, retry becomes -100, so the next failure throws.
                    If retry >= 0 Then
                        retry -= 100
                        System.Threading.Thread.Sleep(100)

                        Continue While
                    Else
                        Throw e
                    End If
                End Try

                finished = True
            End While
        End If
    End Sub

#Region "Menu Ribbon"

    Public ReadOnly Property ApproveInvoiceCommand As Global.Factuur2King20.Commands.DelegateCommand(Of Object)

    ''' <summary>
    ''' Marks the current invoice as approved by the logged-in user. There is no check that an item
    ''' is selected.
    ''' </summary>
    Public Sub ApproveInvoiceCommand_Execute(arg As Object)
        DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).isApproved = True
        DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).ApproveUserID = Singletons.LoggedInUser.Instance.UserID
    End Sub

    Public ReadOnly Property ReadyForExportCommand As Global.Factuur2King20.Commands.DelegateCommand(Of Object)

    ''' <summary>
    ''' Toggles the export-ready flag on the current invoice and mirrors it in
    ''' InvoiceReadyForExport. Clearing the flag is unconditional. Setting it requires three checks
    ''' in order, and each later check runs only when the earlier one passed.
    ''' </summary>
    Public Sub ReadyForExportCommand_Execute(arg As Object)
        If InvoiceCollectionView.View.CurrentItem IsNot Nothing Then
            If DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).isReadyForExport = True Then
                DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).isReadyForExport = False

                InvoiceReadyForExport = False
            Else
                ' Order of gates: the zero-value check, then equal warehouse totals, then full
                ' invoice validation, which is given the splash and message services so it can
                ' report to the user.
                If ZeroValueInvoiceCheck() Then
                    If WarehouseTotalsAreEqual() Then
                        If InvoiceService.isCurrentInvoiceValid(_processType, DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice), KingConfiguration, SplitInvoiceCollection, True, SplashScreenService, MessageBoxService) Then
                            DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).isReadyForExport = True

                            InvoiceReadyForExport = True
                        End If
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region "Menu Factuur"

    Public ReadOnly Property UnpinInvoiceCommand As Global.Factuur2King20.Commands.DelegateCommand(Of Object)

    ''' <summary>
    ''' After confirmation, PDFLocation is set to the marker "Onbekend" instead of being cleared.
    ''' The file selector is shown and the browser is hidden so a new file can be attached.
    ''' </summary>
    Public Sub UnpinInvoiceCommand_Execute(arg As Object)
        Dim Result As MessageBoxResult
        Result = MessageBoxService.Show("Weet u zeker dat u deze factuur wilt loskoppelen?" & vbCrLf & vbCrLf & "Indien u hem opnieuw wilt toewijzen kunt u hem hier vinden: " & vbCrLf & DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).PDFLocation, "Factuur loskoppelen?", System.Windows.MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes)
        If Result = MessageBoxResult.Yes Then
            DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).PDFLocation = "Onbekend"

            SelectInvoiceFileVisible = Visibility.Visible
            WebbrowserVisible = Visibility.Collapsed
        End If
    End Sub


    ''' <summary>
    ''' Enabled only when the current invoice has a PDFLocation that is not the marker "Onbekend".
    ''' With no current item, the cast yields Nothing, the property access throws, and the empty
    ''' Catch turns that into False.
    ''' </summary>
    Public Function UnpinInvoiceCommand_CanExecute(arg As Object) As Boolean
        Try
            If Not DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).PDFLocation Is Nothing Then
                If DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).PDFLocation = "Onbekend" Then Return False
                Return True
            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

#End Region

#End Region

#Region "(Un)handled module methods"

    Public ReadOnly Property DeleteSplitRowCommand As Global.Factuur2King20.Commands.DelegateCommand(Of Object)

    ''' <summary>
    ''' Removes a split row from the database by its ID and from SplitInvoiceCollection. The invoice
    ''' flags below are then recomputed from the rows that remain, so the deleted row is no longer
    ''' counted.
    ''' </summary>
    Public Sub DeleteSplitRowCommand_Execute(arg As Object)
        Dim row As SplitInvoiceRow = CType(arg, SplitInvoiceRow)
        If Not row Is Nothing Then
            _SplitInvoiceRow.DeleteSplitInvoiceRow(row.ID)

            SplitInvoiceCollection.Remove(row)

            ' Each line-type block below sets the invoice flags with UserIsEditing set to False
            ' and sets it back to True afterwards.
            If row.LineType = "KOR" Then
                DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = False
                ' Example: with two KOR rows, deleting one leaves one, so PaymentDiscountApplied
                ' stays True. Deleting the last one clears it and restores the due date from the
                ' creditor's payment condition for the invoice date.
                If SplitInvoiceCollection.Where(Function(x) x.LineType = "KOR").Count > 0 Then
                    DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).PaymentDiscountApplied = True
                Else
                    DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).PaymentDiscountApplied = False

                    'Set original invoiceduedate
                    Dim paymentcondition = SELVINIA.Common.KingDatabase.GetCreditorPaymentCondition(DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber, DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceDate)
                    DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceDueDate = paymentcondition.PaymentDue
                End If
                DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = True
            End If

            ' Same rule as the KOR block, for KRD rows and PaymentCreditReductionApplied,
            ' including the due-date reset when none remain.
            If row.LineType = "KRD" Then
                DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = False
                If SplitInvoiceCollection.Where(Function(x) x.LineType = "KRD").Count > 0 Then
                    DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).PaymentCreditReductionApplied = True
                Else
                    DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).PaymentCreditReductionApplied = False

                    'Set original invoiceduedate
                    Dim paymentcondition = SELVINIA.Common.KingDatabase.GetCreditorPaymentCondition(DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber, DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceDate)
                    DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceDueDate = paymentcondition.PaymentDue
                End If
                DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = True
            End If

            ' Same rule for GREK rows and GAccountApplied, but with no due-date reset.
            If row.LineType = "GREK" Then
                DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = False
                If SplitInvoiceCollection.Where(Function(x) x.LineType = "GREK").Count > 0 Then
                    DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).GAccountApplied = True
                Else
                    DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).GAccountApplied = False
                End If
                DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = True
            End If

            ' The three warehouse line types count as one group. WarehouseReceiptMatched stays
            ' True while a row of any of them remains.
            If row.LineType = "MAGFAC" Or row.LineType = "MAGTUS" Or row.LineType = "MAGGRP" Then
                DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = False
                If SplitInvoiceCollection.Any(Function(x) x.LineType = "MAGFAC" Or x.LineType = "MAGTUS" Or x.LineType = "MAGGRP") Then
                    DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).WarehouseReceiptMatched = True
                Else
                    DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).WarehouseReceiptMatched = False
                End If
                DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = True
            End If

            ' Callers that delete many rows can set IgnoreWorkflowOnDelete to skip re-applying the
            ' workflow for each row.
            If IgnoreWorkflowOnDelete = False Then
                'Apply invoice workflow when a splitinvoicerow is deleted.
                ValueOfInterestToWorkflowChanged()
            End If

            ' With no rows left, the invoice-level controls return, and the ledger-matching
            ' dropdown is shown only if the configuration enables it. Otherwise the
            ' VAT-uncertainty flag is cleared.
            If SplitInvoiceCollection.Count = 0 Then
                ShowControls = True
                If KingConfiguration.EnableLedgerMatching = True Then
                    MatchJournalRowDropdownVisible = Visibility.Visible
                End If
            Else
                DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = False
                DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).NotSureAboutVATCode = False
                DirectCast(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = True
            End If

            ' The invoice total is recalculated last, after the rows and flags have been updated.
            RecalculateInvoiceTotal()
        End If
    End Sub

    Public ReadOnly Property ConnectProjectRowCommand As Global.Factuur2King20.Commands.DelegateCommand(Of Object)

    ''' <summary>
    ''' Always True, so the command is enabled regardless of its argument.
    ''' </summary>
    Public Function ConnectProjectRowCommand_CanExecute(arg As Object) As Boolean
        Return True
    End Function

#End Region

End Class
End Namespace
