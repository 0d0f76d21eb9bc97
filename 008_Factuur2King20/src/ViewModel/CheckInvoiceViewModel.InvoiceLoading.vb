' LoadInvoice prepares the invoice that is current in InvoiceCollectionView for checking and
' editing. It resets screen state and runs duplicate and creditor checks. It then fills missing
' values, reads UBL or Excel data, and can turn matching VAT rows into split rows. It rebuilds
' SplitInvoiceCollection and derives the invoice's applied-flags from the line types. Finally it
' loads the workflow and approval data that the current _processType calls for. Every step reads
' the same current item again, so nothing in the method may move the view's position, and the
' invoice's UserIsEditing is only switched on after all loading writes are done.
Imports Factuur2King20.Model
Imports DevExpress.Mvvm
Imports DevExpress.Xpo
Imports System.Data.Odbc
Imports System.IO
Imports DevExpress.Xpf.Spreadsheet
Imports SELVINIA
Imports SELVINIA.Common.Model
Imports SELVINIA.Common
Imports System.Windows.Forms
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Common.Tools
Imports System.Windows
Imports DevExpress.Utils
Imports SELVINIA.Enums

Namespace ViewModel
Partial Public Class CheckInvoiceViewModel
    Inherits NavigationViewModelBase

#Region "Methods"
    ''' <summary>
    ''' Always returns True on the shown paths. Exceptions outside the two Try blocks propagate to
    ''' the caller, and the splash screen and wait cursor are then left as they were.
    ''' ProcessInvoices only decides whether VAT split rows are generated from FoundInvoiceVATRows.
    ''' </summary>
    Public Function LoadInvoice(ProcessInvoices As Boolean) As Boolean

        ' The method expects the view to have a current item that is an Invoice. Every CType below
        ' casts that same item, so a Nothing or non-Invoice current item fails at the first
        ' property access.
        If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("LOAD INVOICE " & CType(InvoiceCollectionView.View.CurrentItem, Invoice).ID)
        If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Reset required values")

        'Reset some values
        SplitInvoiceLines = Nothing
        ' Paired with SetMouseNormalCursor near the end of the method, which is only reached when
        ' no exception escapes.
        SetMouseWaitCursor()
        WarehouseReceiptsToProcess = False
        MatchWarehouseReceiptLoadingTitle = "Koppelen"

        ' Shows the splash screen if needed before setting its text, so the state text always has
        ' a visible screen. The same pattern repeats after the ODBC check, because that check's
        ' error handler hides the screen.
        If SplashScreenService.IsSplashScreenActive Then
            SplashScreenService.SetSplashScreenState("Laden factuur...")
        Else
            SplashScreenService.ShowSplashScreen()
            SplashScreenService.SetSplashScreenState("Laden factuur...")
        End If

        If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Check for ODBC VrijeRubriek error")
        ' The ODBC check is skipped for approving and showing workflow invoices. Only invoices
        ' flagged DoNotPerformKingChecks are retried.
        If Not _processType = enums.ImportProcessType.ApproveInvoice AndAlso Not _processType = enums.ImportProcessType.ShowWorkflowInvoice Then
            If CType(InvoiceCollectionView.View.CurrentItem, Invoice).DoNotPerformKingChecks Then
                Try
                    ' Both assignments go through property setters; reassigning SkipInvoice to its
                    ' own value still runs its setter. An OdbcException from either setter is
                    ' caught below, the user is told to recreate the ODBC access, and loading
                    ' continues.
                    CType(InvoiceCollectionView.View.CurrentItem, Invoice).DoNotPerformKingChecks = False
                    CType(InvoiceCollectionView.View.CurrentItem, Invoice).SkipInvoice = CType(InvoiceCollectionView.View.CurrentItem, Invoice).SkipInvoice
                Catch ex As OdbcException
                    SplashScreenService.HideSplashScreen()
                    MessageBoxService.ShowMessage("Er was een fout bij het ophalen van de vrije rubriek. Dit kan vaak worden" & Environment.NewLine & "opgelost door de Externe Toegang (ODBC) opnieuw aan te maken in King.",
                                                  "Fout bij ophalen vrije rubriek", MessageButton.OK, MessageIcon.Error, MessageResult.OK)
                    ' The splash screen was hidden for the message box and is not shown again
                    ' here; the next block re-shows it.
                    SplashScreenService.SetSplashScreenState("Laden factuur...")
                End Try
            End If
        End If

        If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Load invoice data")

        If SplashScreenService.IsSplashScreenActive Then
            SplashScreenService.SetSplashScreenState("Laden factuur...")
        Else
            SplashScreenService.ShowSplashScreen()
            SplashScreenService.SetSplashScreenState("Laden factuur...")
        End If

        If InvoiceCorrection Then
            ' CurrentPosition is zero-based and the total counts every Invoice in the view. For
            ' the third of ten invoices this gives "3 van 10", or "Correctie 3 van 10" when
            ' correcting.
            CurrentPosition = String.Format("Correctie {0} van {1}", InvoiceCollectionView.View.CurrentPosition + 1, (From inv As Invoice In InvoiceCollectionView.View).Count)
        Else
            CurrentPosition = String.Format("{0} van {1}", InvoiceCollectionView.View.CurrentPosition + 1, (From inv As Invoice In InvoiceCollectionView.View).Count)
        End If

        If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Check if number exists in current batch")
        ' The three batch checks run first, followed by the invoice's own checks for reuse,
        ' payment condition and general-ledger account.
        ExternalInvoiceIDInCurrentBatchCheck()
        JournalRowReferenceDInCurrentBatchCheck()
        ItemNumberInCurrentBatchCheck()
        CType(InvoiceCollectionView.View.CurrentItem, Invoice).CheckInvoiceAlreadyUsed()
        CType(InvoiceCollectionView.View.CurrentItem, Invoice).CheckPaymentCondition()
        CType(InvoiceCollectionView.View.CurrentItem, Invoice).CheckGAAccountForCreditor()

        ' The customer name and short code are looked up by creditor number only when they are
        ' blank, so values that are already set are never overwritten.
        If String.IsNullOrWhiteSpace(CType(InvoiceCollectionView.View.CurrentItem, Invoice).CustomerName) Then
            CType(InvoiceCollectionView.View.CurrentItem, Invoice).CustomerName = KingDatabase.GetCompanyName(CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber)
        End If

        If String.IsNullOrWhiteSpace(CType(InvoiceCollectionView.View.CurrentItem, Invoice).CompanyShortCode) Then
            CType(InvoiceCollectionView.View.CurrentItem, Invoice).CompanyShortCode = KingDatabase.GetCompanyShortCode(CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber)
        End If

        If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Check for UBL or Excel files")
        ' UBL data is read only for the two UBL import types with a UBLLocation. The next block is
        ' the exact complement and reads Excel data for every other type, so one load never reads
        ' both sources.
        If _processType = enums.ImportProcessType.ImportUBLInvoice OrElse _processType = enums.ImportProcessType.ImportUBLSalesInvoice = True Then
            If String.IsNullOrWhiteSpace(CType(InvoiceCollectionView.View.CurrentItem, Invoice).UBLLocation) = False Then
                If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Load UBL data")
                LoadUBLData(CType(InvoiceCollectionView.View.CurrentItem, Invoice).UBLLocation, CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber)
                If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Finished loading UBL data")
            End If
        End If
        If (_processType = enums.ImportProcessType.ImportUBLInvoice OrElse _processType = enums.ImportProcessType.ImportUBLSalesInvoice) = False Then
            If String.IsNullOrWhiteSpace(CType(InvoiceCollectionView.View.CurrentItem, Invoice).ExcelLocation) = False Then
                If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Load Excel data")
                LoadExcelSheetData(CType(InvoiceCollectionView.View.CurrentItem, Invoice).ExcelLocation, CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber)
                If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Finished loading Excel data")
            End If
        End If

        'Correct eventual invoiceTotal errors
        If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Correct any invoicetotal errors")
        ' Missing totals on the invoice become 0 in the view model rather than staying empty.
        InvoiceTotal = If(CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal, 0)
        InvoiceVATTotal = If(CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceVATTotal, 0)
        ' Publishes the journal row reference through the shared singleton, where other code can
        ' read it without access to this view model.
        CurrentInvoiceSingleton.Instance.JournalrowReferenceNumber = CType(InvoiceCollectionView.View.CurrentItem, Invoice).JournalrowReferenceNumber

        If ProcessInvoices = True Then
            'Create splitrows for different VAT
            If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Generate splitrows for different VAT")
            If CType(InvoiceCollectionView.View.CurrentItem, Invoice).FoundInvoiceVATRows IsNot Nothing Then
                If CType(InvoiceCollectionView.View.CurrentItem, Invoice).FoundInvoiceVATRows.Count > 0 Then
                    ' Split rows are generated only when the found rows add up exactly to the
                    ' invoice total. A row with VATIncluded False adds line total plus VAT, and a
                    ' row with VATIncluded True adds only its line total. Example: rows (100 + 21,
                    ' not included) and (50, included) give 171, so the rows are used only if
                    ' InvoiceTotal is 171.
                    If CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal = CType(InvoiceCollectionView.View.CurrentItem, Invoice).FoundInvoiceVATRows.Sum(Function(x) If(x.VATIncluded = False, x.InvoiceLineTotal + x.InvoiceVATTotal, x.InvoiceLineTotal)) Then

                        GenerateVATSplitRows(CType(InvoiceCollectionView.View.CurrentItem, Invoice).FoundInvoiceVATRows)
                    End If

                    ' The found rows are cleared whether or not they matched, so they are used at
                    ' most once.
                    CType(InvoiceCollectionView.View.CurrentItem, Invoice).FoundInvoiceVATRows.Clear()
                End If
            End If
        End If

        'Set default currency code when empty
        If String.IsNullOrWhiteSpace(CType(InvoiceCollectionView.View.CurrentItem, Invoice).CurrencyCode) Then
            If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Set currency code to default if empty")
            CType(InvoiceCollectionView.View.CurrentItem, Invoice).CurrencyCode = GetDefaultCurrencyCode()
        End If

        ' For a company without VAT the invoice is forced to code "NVT" with a VAT total of 0. The
        ' same code is set on every split row in the loop below.
        If KingConfigSingleton.Instance.NoneVATCompany = True Then
            If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Set values for non-VAT company")
            CType(InvoiceCollectionView.View.CurrentItem, Invoice).KingVATCode = "NVT"
            CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceVATTotal = 0
        End If

        ' The general-ledger account list is reloaded when this creditor has one set up, and
        ' always when showing a workflow invoice.
        If CType(InvoiceCollectionView.View.CurrentItem, Invoice).GAccountSetupForThisCreditor = True OrElse _processType = enums.ImportProcessType.ShowWorkflowInvoice Then
            If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Create list of GAccount creditors")
            ReloadLedgerCollection_GAccount()
        End If

        ' VAT-dependent inputs are disabled only when the invoice code is exactly "NVT".
        If CType(InvoiceCollectionView.View.CurrentItem, Invoice).KingVATCode = "NVT" = True Then
            EnabledBecauseVATSet = False
        Else
            EnabledBecauseVATSet = True
        End If

        If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Load splitrows")
        ' The collection is cleared and refilled from the stored split rows of this invoice ID, so
        ' rows from the previously loaded invoice never remain.
        SplitInvoiceCollection.Clear()
        Dim Row As SplitInvoiceRow
        For Each Row In _SplitInvoiceRow.GetSplitInvoicesByInvoiceID(CType(InvoiceCollectionView.View.CurrentItem, Invoice).ID, False, False, False)

            ' Each row starts with UserIsEditing False, so the loading writes below are not
            ' treated as user edits. The process-type block at the end of the loop decides the
            ' final value.
            Row.UserIsEditing = False
            ' When a workflow invoice is shown, a row with no reference and no connected project
            ' takes the invoice's external invoice ID as its reference.
            If _processType = enums.ImportProcessType.ShowWorkflowInvoice AndAlso String.IsNullOrWhiteSpace(Row.LineInvoiceReference) AndAlso Row.ProjectConnected = False Then
                Row.LineInvoiceReference = CType(InvoiceCollectionView.View.CurrentItem, Invoice).ExternalInvoiceID
            End If
            If KingConfigSingleton.Instance.NoneVATCompany = True Then
                ' UserIsEditing is switched on only around the VAT-code write and off again
                ' straight after.
                Row.UserIsEditing = True
                Row.LineKingVATCode = "NVT"
                Row.UserIsEditing = False
            End If
            ' The row currency falls back first to the invoice currency and then to the default.
            ' That default has already filled a blank invoice currency above.
            If String.IsNullOrWhiteSpace(Row.LineCurrencyCode) Then
                If String.IsNullOrWhiteSpace(CType(InvoiceCollectionView.View.CurrentItem, Invoice).CurrencyCode) = False Then
                    Row.LineCurrencyCode = CType(InvoiceCollectionView.View.CurrentItem, Invoice).CurrencyCode
                Else
                    Row.LineCurrencyCode = GetDefaultCurrencyCode()
                End If
            End If

            ' Final editing state per row: other process types always get True.
            ' ShowWorkflowInvoice, and ApproveInvoice without the enterprise license and custom
            ' development, get False. ApproveInvoice with both gets True only when the approver
            ' has field rights, and otherwise keeps the False set earlier.
            If _processType = enums.ImportProcessType.ApproveInvoice OrElse _processType = enums.ImportProcessType.ShowWorkflowInvoice = True Then
                If _processType = enums.ImportProcessType.ApproveInvoice AndAlso SELVINIALicense.Instance.EnterpriseLicense AndAlso CustomDevSingleton.Instance.IsDalvotorCustomDevActive Then
                    If WorkflowApproverFieldRightsCollection.Any Then
                        Row.UserIsEditing = True
                    End If
                Else
                    Row.UserIsEditing = False
                End If

            Else
                Row.UserIsEditing = True
            End If
            SplitInvoiceCollection.Add(Row)
        Next

        ' With split rows, the header controls are hidden and each applied-flag is derived from
        ' the row line types: "KOR" sets the payment discount, "KRD" the credit reduction, "GREK"
        ' the G-account, and any of "MAGFAC", "MAGTUS" or "MAGGRP" the warehouse receipt match.
        ' Example: rows of type "KOR" and "MAGTUS" set PaymentDiscountApplied and
        ' WarehouseReceiptMatched and clear the other two flags.
        If SplitInvoiceCollection.Count > 0 = True Then

            If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Hide controls not needed when we have splitrows")
            ShowControls = False
            CType(InvoiceCollectionView.View.CurrentItem, Invoice).NotSureAboutVATCode = False

            If SplitInvoiceCollection.Where(Function(x) x.LineType = "KOR").Count > 0 Then
                CType(InvoiceCollectionView.View.CurrentItem, Invoice).PaymentDiscountApplied = True
            Else
                CType(InvoiceCollectionView.View.CurrentItem, Invoice).PaymentDiscountApplied = False
            End If

            If SplitInvoiceCollection.Where(Function(x) x.LineType = "KRD").Count > 0 Then
                CType(InvoiceCollectionView.View.CurrentItem, Invoice).PaymentCreditReductionApplied = True
            Else
                CType(InvoiceCollectionView.View.CurrentItem, Invoice).PaymentCreditReductionApplied = False
            End If

            If SplitInvoiceCollection.Where(Function(x) x.LineType = "GREK").Count > 0 Then
                CType(InvoiceCollectionView.View.CurrentItem, Invoice).GAccountApplied = True
            Else
                CType(InvoiceCollectionView.View.CurrentItem, Invoice).GAccountApplied = False
            End If

            If SplitInvoiceCollection.Where(Function(x) x.LineType = "MAGFAC" OrElse x.LineType = "MAGTUS" OrElse x.LineType = "MAGGRP").Any Then
                CType(InvoiceCollectionView.View.CurrentItem, Invoice).WarehouseReceiptMatched = True
            Else
                CType(InvoiceCollectionView.View.CurrentItem, Invoice).WarehouseReceiptMatched = False
            End If

            ' The total is recalculated in both branches, after the flags that depend on the split
            ' rows have been set.
            RecalculateInvoiceTotal()
        Else

            If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Show all controls when we have no splitrows")
            ' Without split rows, the discount, credit-reduction and G-account flags are cleared.
            ' The journal row dropdown is shown only when ledger matching is enabled, and this
            ' code never hides it again.
            If KingConfiguration.EnableLedgerMatching = True Then
                MatchJournalRowDropdownVisible = Visibility.Visible
            End If
            CType(InvoiceCollectionView.View.CurrentItem, Invoice).PaymentDiscountApplied = False
            CType(InvoiceCollectionView.View.CurrentItem, Invoice).PaymentCreditReductionApplied = False
            CType(InvoiceCollectionView.View.CurrentItem, Invoice).GAccountApplied = False

            RecalculateInvoiceTotal()
            ShowControls = True
        End If

        ' For ValidateZENNEDEXInvoice only PDFLocation counts. The import and edit types below also
        ' accept KingPDFLocation. All other types show the viewer without checking for a file.
        If _processType = enums.ImportProcessType.ValidateZENNEDEXInvoice Then
            If File.Exists(CType(InvoiceCollectionView.View.CurrentItem, Invoice).PDFLocation) = False Then
                SelectInvoiceFileVisible = Visibility.Visible
                WebbrowserVisible = Visibility.Hidden
            Else
                SelectInvoiceFileVisible = Visibility.Hidden
                WebbrowserVisible = Visibility.Visible
            End If
        ElseIf _processType = enums.ImportProcessType.ImportInvoice OrElse _processType = enums.ImportProcessType.ImportSalesInvoice OrElse
                    _processType = enums.ImportProcessType.ImportUBLInvoice OrElse _processType = enums.ImportProcessType.ImportUBLSalesInvoice OrElse
                    _processType = enums.ImportProcessType.EditWorkflowInvoice Then
            ' For these types the viewer is shown when either the PDFLocation file or the
            ' KingPDFLocation file exists. Only when both are missing is the user asked to select
            ' a file.
            If File.Exists(CType(InvoiceCollectionView.View.CurrentItem, Invoice).PDFLocation) = False AndAlso File.Exists(CType(InvoiceCollectionView.View.CurrentItem, Invoice).KingPDFLocation) = False Then
                SelectInvoiceFileVisible = Visibility.Visible
                WebbrowserVisible = Visibility.Hidden
            Else
                SelectInvoiceFileVisible = Visibility.Hidden
                WebbrowserVisible = Visibility.Visible
            End If
        Else
            SelectInvoiceFileVisible = Visibility.Hidden
            WebbrowserVisible = Visibility.Visible
        End If

        If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     DOES THE INVOICE MATCH ANY WORKFLOW RULES??")

        ' Workflow data is prepared only for importing purchase invoices, both plain and UBL, and
        ' for editing workflow invoices, and only when workflow is enabled.
        If _processType = enums.ImportProcessType.ImportInvoice OrElse _processType = enums.ImportProcessType.ImportUBLInvoice OrElse _processType = enums.ImportProcessType.EditWorkflowInvoice Then
            If KingConfiguration.EnableWorkflow = True Then

                ProcessorQuestion = CType(InvoiceCollectionView.View.CurrentItem, Invoice).ProcessorQuestion
                ' The approver list is matched from the workflow rules only when the invoice has
                ' none yet, so approvers already on the invoice are kept.
                If CType(InvoiceCollectionView.View.CurrentItem, Invoice).ApproveInvoiceCollection.Count = 0 Then CType(InvoiceCollectionView.View.CurrentItem, Invoice).ApproveInvoiceCollection = SELVINIA.Workflow.MatchApproversToInvoice.LoadApproversList(CType(InvoiceCollectionView.View.CurrentItem, Invoice).ID, CInt(KingConfiguration.ID))
                ApproveOrderCollection.Clear()
                ' ApproveOrderCollection holds the choosable approval positions from 0 up to the
                ' number of approvers. Example: three approvers give 0, 1, 2 and 3.
                Dim ApproveOrder As Integer = 0
                ApproveOrderCollection.Add(ApproveOrder)
                For Each item In CType(InvoiceCollectionView.View.CurrentItem, Invoice).ApproveInvoiceCollection
                    ApproveOrder = ApproveOrder + 1
                    ApproveOrderCollection.Add(ApproveOrder)
                Next
                SetBlockInKingValuesWhenApproveInvoiceCollectionChanged(True)
            End If
        End If

        If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Set is ready for export status")
        ' Copies the invoice's ready-for-export status into the view model after all the values
        ' above have been set.
        InvoiceReadyForExport = CType(InvoiceCollectionView.View.CurrentItem, Invoice).isReadyForExport

        If _processType = enums.ImportProcessType.ApproveInvoice Then
            ' Any exception while loading approval data is reported to the user, and loading the
            ' invoice continues.
            Try

                If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Load approval data")
                Dim FoundApproveInvoice = WorkflowApproveInvoice.GetApproveInvoiceByApproveInvoiceID(CType(InvoiceCollectionView.View.CurrentItem, Invoice).ApproveInvoiceID)
                If FoundApproveInvoice IsNot Nothing Then
                    ApproverComments = FoundApproveInvoice.Comments
                    ApprovalStatus = FoundApproveInvoice.ApprovalStatus
                    ProcessorQuestion = CType(InvoiceCollectionView.View.CurrentItem, Invoice).ProcessorQuestion
                    ForwardToApproverID = FoundApproveInvoice.ForwardToApproverID
                    CreatedByApproverComment = FoundApproveInvoice.CreatedByApproverComment
                    ApproverCommentForNextApprover = FoundApproveInvoice.ApproverCommentForNextApprover
                    ' Forwarding is allowed exactly when the approval record does not lock it.
                    AllowForwarding = Not FoundApproveInvoice.LockForwarding
                    If Not String.IsNullOrWhiteSpace(CreatedByApproverComment) Then
                        ' The null-conditional leaves the name Nothing when no approver with that
                        ' ID is found.
                        CreatedByApproverName = WorkflowApprover.GetWorkflowApproverByID(FoundApproveInvoice.CreatedByApproverID)?.WorkflowApproverName
                    End If
                End If
            Catch ex As Exception
                If Helpers.Logging.IsErrorLoggingEnabled() Then _logger.Error("     Error loading approval data", ex)
                SplashScreenService.HideSplashScreen()
                MessageBoxService.ShowMessage("Er was een fout bij het ophalen van de goedkeuringsgegevens:" & Environment.NewLine & ex.Message,
                                              "Fout bij ophalen goedkeuringsgegevens", MessageButton.OK, MessageIcon.Error, MessageResult.OK)
                ' After the error message the splash screen is shown again, so the remaining steps
                ' run under it as before.
                If Not SplashScreenService.IsSplashScreenActive Then SplashScreenService.ShowSplashScreen()
                SplashScreenService.SetSplashScreenState("Laden factuur...")
            End Try
        End If

        If _processType = enums.ImportProcessType.ShowWorkflowInvoice Then
            If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Set processor question and approvalstatus")
            ProcessorQuestion = CType(InvoiceCollectionView.View.CurrentItem, Invoice).ProcessorQuestion
            ShowInvoiceApprovalStatus = CType(InvoiceCollectionView.View.CurrentItem, Invoice).ApprovalStatus
        End If

        ' Approver changes are shown only after the window content has rendered, and only for the
        ' licensed custom development when showing a workflow invoice.
        If _processType = enums.ImportProcessType.ShowWorkflowInvoice AndAlso SELVINIALicense.Instance.EnterpriseLicense AndAlso CustomDevSingleton.Instance.IsDalvotorCustomDevActive Then
            If CType(InvoiceCollectionView.View.CurrentItem, Invoice).ApproverEdited = True AndAlso ContentRendered = True Then
                ShowChangesMadeByApprover(CType(InvoiceCollectionView.View.CurrentItem, Invoice))
            End If
        End If

        If _processType = enums.ImportProcessType.ShowWorkflowInvoice OrElse _processType = enums.ImportProcessType.ApproveInvoice = True Then
            If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     Load approver collection")
            ApproversInvoiceCollection.Clear()
            ' The approver list is rebuilt from the stored approval records, with cancelled
            ' ("Geannuleerd") records left out.
            Dim Approvers As List(Of WorkflowApproveInvoice) = WorkflowApproveInvoice.GetApproveInvoicesByInvoiceID(CType(InvoiceCollectionView.View.CurrentItem, Invoice).ID, True, True, SELVINIA.Workflow.WorkflowService.GetSELVINIAAdminID(KingConfiguration.ID), False)
            For Each Approver In Approvers.Where(Function(x) x.ApprovalStatus <> enums.ApproveInvoiceStatus.Geannuleerd)
                ApproversInvoiceCollection.Add(Approver)
            Next
        End If

        'Check if all required fields are filled
        ValidateRequiredFieldsOnInvoice(CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber, CType(InvoiceCollectionView.View.CurrentItem, Invoice).PDFLocation)

        'CHECK FOR WAREHOUSE RECEIPTS
        CheckWarehouseReceipts(CType(InvoiceCollectionView.View.CurrentItem, Invoice))

        If Helpers.Logging.IsLoggingEnabled() Then _logger.Info("     From now on the user is editing this invoice")
        ' Set last, after validation and the warehouse receipt check, so every value written
        ' during loading happened while the invoice's UserIsEditing was still off.
        CType(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing = True
        SetMouseNormalCursor()

        ' On the normal path the splash screen is hidden only here, after all loading steps.
        SplashScreenService.HideSplashScreen()
        If Helpers.Logging.IsLoggingEnabled() Then
            ' The full invoice data is written to the log only when logging is enabled.
            WriteInvoiceDataToLog(CType(InvoiceCollectionView.View.CurrentItem, Invoice))
            _logger.Info("FINISHED LOADING INVOICE " & CType(InvoiceCollectionView.View.CurrentItem, Invoice).ExternalInvoiceID & " FROM " & CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber)
        End If

        ' No path in this method returns False.
        Return True

    End Function

#End Region


End Class
End Namespace
