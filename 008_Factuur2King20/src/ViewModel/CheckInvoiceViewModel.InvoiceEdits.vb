' Keeps an invoice's split rows, ledger, VAT code, totals and export mark in step with edits made
' to the invoices in InvoiceCollection. The item-changed handler swaps the sender for the changed
' invoice, then branches on the property name. A creditor change re-runs the invoice rules, fills
' VAT defaults, runs keyword corrections and removes the warehouse split rows. Reference and date
' changes are copied into the matching split rows. The handler shares SplitInvoiceCollection,
' SplitInvoiceLines, _processType and the view-model totals with the rest of the class. Keyword
' corrections are skipped when the current invoice belongs to the first bulk action's invoice
' list.
Imports System.IO
Imports System.Timers
Imports System.Windows
Imports SELVINIA.AnalyzePDF
Imports SELVINIA.Common.KingDatabase
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Settings
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.ViewModel
Imports SELVINIA.Workflow
Imports iTextSharp.extensions
Imports log4net
Imports DevExpress.Mvvm
Imports SELVINIA.MatchWarehouse

Namespace ViewModel
Partial Public Class CheckInvoiceViewModel
    Inherits NavigationViewModelBase

#Region "Fields"

#End Region

#Region "Public Fields"

#End Region

#Region "Private Fields"

#End Region

    ''' <summary>
    ''' Handles the ItemPropertyChanged event of the Invoicecollection control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="ItemPropertyChangedEventArgs"/> instance containing the event data.</param>
    Private Sub Invoicecollection_ItemPropertyChanged(sender As Object, e As ItemPropertyChangedEventArgs) _
        Handles InvoiceCollection.ItemPropertyChanged
        'does not have to be the same like the current index. Current item contains the complete object

        sender = CType(sender, FullyObservableCollection(Of Invoice))(e.CollectionIndex)


        ' Any exception in the edit handling is logged here rather than raised, so the total sync
        ' after this block still runs.
        Try
            ' Guard tests and reads use the view's current item, while writes go to the sender
            ' invoice, which was resolved from e.CollectionIndex above.
            If Not CType(InvoiceCollectionView.View.CurrentItem, Invoice) Is Nothing Then
                ' Changes made while UserIsEditing is false skip this whole block, so for them
                ' only the warehouse receipt check and the total sync run.
                If CType(InvoiceCollectionView.View.CurrentItem, Invoice).UserIsEditing Then
                    ' Both names enter here and each inner branch tests again.
                    ' ExternalInvoiceIDInCurrentBatchCheck runs after either one.
                    If e.PropertyName = "ExternalInvoiceID" OrElse
                       e.PropertyName = "CreditorNumber" Then
                        If e.PropertyName = "CreditorNumber" Then

                            'Unset the warehouse creditor number
                            CType(sender, Invoice).WarehouseCreditorNumber = ""


                            ' Keeps the new creditor number in the view model for the split row
                            ' configuration.
                            SplitRowConfig_CreditorNumber = CType(sender, Invoice).CreditorNumber


                            ' The G-account ledger list is reloaded only when the current invoice
                            ' has a G-account setup for this creditor.
                            If CType(InvoiceCollectionView.View.CurrentItem, Invoice).GAccountSetupForThisCreditor Then
                                ReloadLedgerCollection_GAccount()
                            End If


                            ' The rule checks below read the document, so they run only when at
                            ' least one of the two PDF paths exists on disk. Warehouse row removal
                            ' further down does not depend on this.
                            If (File.Exists(CType(sender, Invoice).KingPDFLocation) OrElse
                                File.Exists(CType(sender, Invoice).PDFLocation)) Then
                                ' Exceptions inside this block are swallowed without logging, so a
                                ' failure can leave the invoice partly updated (for example rules
                                ' applied but no VAT default set).
                                Try
                                    'UBL has already the correct conversion rate
                                    If Not _processType = ImportProcessType.ImportUBLInvoice AndAlso Not _
                                    _processtype = ImportProcessType.ImportUBLSalesInvoice Then
                                        ' A blank creditor skips the rules and the VAT defaults,
                                        ' but the ExternalCustomerID lookup below still runs.
                                        If Not String.IsNullOrWhiteSpace(CType(sender, Invoice).CreditorNumber) Then
                                            'Only do rules, excange rates etc. check if we are not in misc debiteur
                                            If Not CType(sender, Invoice).CreditorNumber = KingConfiguration.SetMiscCreditor AndAlso
                                                Not CType(sender, Invoice).CreditorNumber =
                                                KingConfiguration.DefaultMiscCreditorSalesInvoice Then
                                                ' If the redirect lookup throws, the error is logged
                                                ' and _CustomerID stays Nothing. Nothing is then
                                                ' passed to CheckInvoiceRules and the payment
                                                ' condition is not copied.
                                                Dim _CustomerID As ScanDataRedirect = Nothing
                                                Try
                                                    _CustomerID =
                                                        ScanDataRedirect.CheckExternalIDRedirect(
                                                            CType(sender, Invoice).CreditorNumber,
                                                            KingAdministratieCode)
                                                Catch ex As Exception
                                                    If Logging.IsErrorLoggingEnabled() Then _logger.Error("Invoicecollection_ItemPropertyChanged", ex)
                                                End Try

                                                ' In the edit workflow the lines come from
                                                ' KingPDFLocation. Every other process type reads
                                                ' from PDFLocation. The result replaces
                                                ' SplitInvoiceLines, which the keyword corrections
                                                ' use later.
                                                If _processType = ImportProcessType.EditWorkflowInvoice Then
                                                    SplitInvoiceLines =
                                                        _InvoiceService.GetInvoiceLines(SplitInvoiceLines,
                                                                                        CType(sender, Invoice) _
                                                                                            .KingPDFLocation)
                                                Else

                                                    SplitInvoiceLines =
                                                        _InvoiceService.GetInvoiceLines(SplitInvoiceLines,
                                                                                        CType(sender, Invoice) _
                                                                                            .PDFLocation)

                                                End If
                                                ' A non-blank number returned by the rule check
                                                ' overwrites ExternalInvoiceID. A blank one leaves
                                                ' the typed value in place.
                                                Dim ReturnInvoiceNumber As String =
                                                        Analyze.CheckInvoiceRules(CType(sender, Invoice),
                                                                                  SplitInvoiceLines,
                                                                                  KingConfiguration.OwnVATID,
                                                                                  _CustomerID)
                                                If Not String.IsNullOrWhiteSpace(ReturnInvoiceNumber) Then _
                                                    CType(sender, Invoice).ExternalInvoiceID = ReturnInvoiceNumber

                                                ' The payment condition is copied only when all
                                                ' three hold: an enterprise license, the custom
                                                ' development flag, and a redirect record that was
                                                ' found.
                                                If SelviniaLicense.Instance.EnterpriseLicense Then
                                                    'If everything went ok we can set the default payment condition
                                                    If CustomDevSingleton.Instance.IsDalvotorCustomDevActive Then
                                                        If _CustomerID IsNot Nothing Then
                                                            CType(sender, Invoice).CustomPaymentConditionType =
                                                                _CustomerID.CustomPaymentConditionType
                                                        End If
                                                    End If
                                                End If

                                            End If
                                            'Check if default VAT is set and use that one
                                            If String.IsNullOrWhiteSpace(CType(sender, Invoice).KingVATCode) Then
                                                ' A default VAT code is filled in only when the
                                                ' invoice has none. Purchase and sales imports use
                                                ' separate lookups. Other process types, such as the
                                                ' edit workflow, get no default. Blank results and
                                                ' the "notset" marker are ignored.
                                                If _processType = ImportProcessType.ImportInvoice Then
                                                    Dim kingvatcode As String =
                                                            GetDefaultKingVATCode(CType(sender, Invoice).CreditorNumber)
                                                    'strange situation.....
                                                    If Not String.IsNullOrWhiteSpace(kingvatcode) AndAlso
                                                       kingvatcode <> "notset" Then
                                                        CType(sender, Invoice).KingVATCode = kingvatcode
                                                    End If
                                                End If

                                                If _processType = ImportProcessType.ImportSalesInvoice Then
                                                    Dim kingvatcode As String =
                                                            GetDefaultKingVATCodeSalesInvoice(CType(sender, Invoice).
                                                                                                  CreditorNumber)
                                                    'strange situation.....
                                                    If Not String.IsNullOrWhiteSpace(kingvatcode) AndAlso
                                                       kingvatcode <> "notset" Then
                                                        CType(sender, Invoice).KingVATCode = kingvatcode
                                                    End If
                                                End If
                                            End If
                                        End If


                                        'Not for a miscreditor
                                        If Not CType(sender, Invoice).CreditorNumber = KingConfiguration.SetMiscCreditor AndAlso
                                           Not CType(sender, Invoice).CreditorNumber =
                                           KingConfiguration.DefaultMiscCreditorSalesInvoice Then
                                            ' A second, string-returning redirect lookup fills
                                            ' ExternalCustomerID when it gives a non-blank value.
                                            ' Misc creditors for purchases and sales are excluded.
                                            Dim _CustomerID As String =
                                                    Analyze.CheckExternalIDRedirect(CType(sender, Invoice).CreditorNumber,
                                                                                    KingAdministratieCode)
                                            If Not String.IsNullOrWhiteSpace(_CustomerID) Then _
                                                CType(sender, Invoice).ExternalCustomerID = _CustomerID
                                        End If

                                    End If

                                    ' Required-field validation runs for every process type,
                                    ' including UBL, whenever one of the PDFs exists.
                                    ValidateRequiredFieldsOnInvoice(CType(sender, Invoice).CreditorNumber, CType(sender, Invoice).PDFLocation)

                                    'For match warehouse change warehouse creditor number
                                    If Not String.IsNullOrWhiteSpace(CType(sender, Invoice).CreditorNumber) Then
                                        ' Purchase process types check keywords as "CRED" and
                                        ' sales types as "DEB". Any other process type skips the
                                        ' keyword check.
                                        If _processType = ImportProcessType.ImportInvoice OrElse
                                           _processType = ImportProcessType.ImportUBLInvoice OrElse
                                           _processType = ImportProcessType.EditWorkflowInvoice Then
                                            CheckKeywordsForCorrections(CType(sender, Invoice), KingAdministratieCode,
                                                                        True, "CRED")
                                        ElseIf _processType = ImportProcessType.ImportSalesInvoice OrElse
                                           _processType = ImportProcessType.ImportUBLSalesInvoice Then
                                            CheckKeywordsForCorrections(CType(sender, Invoice), KingAdministratieCode,
                                                                        True, "DEB")
                                        End If

                                    End If
                                Catch ex As Exception
                                    'These messages affect the user negatively. Let it go and try it later in the invoice
                                End Try
                            End If


                            ' After any creditor change, split rows of type MAGFAC, MAGTUS or
                            ' MAGGRP are removed. These are the rows tied to the previous
                            ' creditor's warehouse match.
                            Dim _splitRows =
                                    (From x In SplitInvoiceCollection
                                     Where ((x.LineType = "MAGFAC" OrElse x.LineType = "MAGTUS") OrElse
                                            x.LineType = "MAGGRP")).ToList()
                            If _splitRows.Count > 0 Then
                                'if correction/credit is returned to creditor just delete the correction rows!
                                Dim _deleteSplitRows As New FullyObservableCollection(Of SplitInvoiceRow)
                                ' Targets are copied into a separate collection first, because
                                ' deleting from SplitInvoiceCollection while a query over it is
                                ' being enumerated would break the enumeration.
                                For Each _x As SplitInvoiceRow In _
                                    (From x In SplitInvoiceCollection
                                     Where ((x.LineType = "MAGFAC" OrElse x.LineType = "MAGTUS") OrElse
                                            x.LineType = "MAGGRP"))
                                    _deleteSplitRows.Add(_x)
                                Next

                                ' The flag is raised around the deletes so that
                                ' DeleteSplitRowCommand_Execute can tell these are automatic
                                ' removals. It is lowered again afterwards.
                                IgnoreWorkflowOnDelete = True
                                For Each _del In _deleteSplitRows
                                    DeleteSplitRowCommand_Execute(_del)
                                Next
                                IgnoreWorkflowOnDelete = False
                            End If

                        End If

                        ' The new invoice number is copied into the split rows only while no
                        ' journal row reference is set. A set reference takes precedence as the
                        ' line reference.
                        If e.PropertyName = "ExternalInvoiceID" Then
                            If SplitInvoiceCollection.Count > 0 AndAlso String.IsNullOrWhiteSpace(CType(sender, Invoice).JournalrowReferenceNumber) Then

                                ' Rows of type MAGTUS or MAGGRP and project-connected rows keep
                                ' their own LineInvoiceReference.
                                Dim _splitRows =
                                        (From x In SplitInvoiceCollection
                                         Where (Not x.LineType = "MAGTUS" AndAlso Not x.LineType = "MAGGRP" AndAlso Not _
                                            x.ProjectConnected)).ToList()
                                For Each i In _splitRows
                                    i.LineInvoiceReference = CType(sender, Invoice).ExternalInvoiceID

                                Next

                            End If
                        End If

                        ' Checks the batch for another invoice with the same external invoice ID
                        ' after either a creditor or an invoice number change.
                        ExternalInvoiceIDInCurrentBatchCheck()
                    ElseIf e.PropertyName = "ItemNumber" Then
                        ItemNumberInCurrentBatchCheck()
                    ElseIf e.PropertyName = "JournalrowReferenceNumber" Then

                        ' Clearing the reference sets FAC and MAGFAC rows back to
                        ' ExternalInvoiceID. Setting it gives every row except MAGTUS, MAGGRP and
                        ' project-connected rows the reference. For example, reference "J12" on
                        ' rows FAC, MAGTUS and FAC sets the two FAC rows to "J12".
                        If SplitInvoiceCollection.Count > 0 Then
                            If String.IsNullOrWhiteSpace(CType(sender, Invoice).JournalrowReferenceNumber) Then
                                'for the single creditor match we need save ExternalInvoice in same way the multi creditor does!
                                Dim _splitRows =
                                        (From x In SplitInvoiceCollection
                                         Where (((x.LineType = "FAC") OrElse (x.LineType = "MAGFAC")) AndAlso Not _
                                            x.ProjectConnected)).ToList()
                                For Each i In _splitRows
                                    i.LineInvoiceReference = CType(sender, Invoice).ExternalInvoiceID
                                Next
                            Else
                                Dim _splitRows =
                                        (From x In SplitInvoiceCollection
                                         Where (Not x.LineType = "MAGTUS" AndAlso Not x.LineType = "MAGGRP" AndAlso
                                                Not x.ProjectConnected)).ToList()
                                For Each i In _splitRows
                                    i.LineInvoiceReference = CType(sender, Invoice).JournalrowReferenceNumber
                                Next
                            End If

                        End If

                        'set ledgernumber
                        If Not String.IsNullOrWhiteSpace(CType(sender, Invoice).JournalrowReferenceNumber) Then

                            ' With a journal reference, the header ledger becomes the configured
                            ' ledger-matching account: the purchase one for purchase types and the
                            ' sales one for sales types.
                            If _processType = ImportProcessType.ImportInvoice OrElse
                               _processType = ImportProcessType.ImportUBLInvoice OrElse
                               _processType = ImportProcessType.EditWorkflowInvoice Then

                                CType(sender, Invoice).LedgerNumber =
                                    KingConfiguration.LedgerMatchingLedgernumber

                            ElseIf _processType = ImportProcessType.ImportSalesInvoice OrElse
                               _processType = ImportProcessType.ImportUBLSalesInvoice Then

                                CType(sender, Invoice).LedgerNumber =
                                    KingConfiguration.LedgerMatchingLedgernumberSalesInvoice
                            End If


                            ' The batch duplicate check for the journal reference runs only when
                            ' the reference is non-blank.
                            JournalRowReferenceDInCurrentBatchCheck()
                        End If

                    ElseIf e.PropertyName = "InvoiceTotal" Then
                        ' Raising InvoiceTotal lets the split grid rescale its amounts
                        ' proportionally to the new total. Without split rows nothing is raised
                        ' here.
                        If CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal.HasValue Then
                            If SplitInvoiceCollection.Count > 0 Then
                                'if the value is changed by hand all lines should be recalculated proportional (split operation). We handeld it partialy in the view, but
                                'when the user changes the invoice total he must be be able to change the individual lines. If we do not recalculate the individual lines
                                'the total would not add up! We give the user the possibilty to change one of the values and the rest in proper proportion split operation
                                'is performed.

                                'de ingevulde bedragen in het split grid moeten worden aangepast
                                RaisePropertyChanged("InvoiceTotal")
                            End If
                        Else
                            If SplitInvoiceCollection.Count > 0 Then
                                ' When the total is cleared while split rows exist, the view-model
                                ' total is reset to 0.
                                InvoiceTotal = 0
                            End If
                            'SplitAmount has to be 0 since vat code must be back NVT!!!!!!
                        End If
                    ElseIf e.PropertyName = "KingVATCode" Then
                        ' The VAT code "NVT" disables the VAT-dependent controls. Any other value,
                        ' including blank, enables them.
                        If CType(InvoiceCollectionView.View.CurrentItem, Invoice).KingVATCode = "NVT" Then
                            EnabledBecauseVATSet = False
                        Else

                            EnabledBecauseVATSet = True
                        End If
                    End If

                    If e.PropertyName = "InvoiceCostBookingDate" Then
                        If SplitInvoiceCollection.Count > 0 Then
                            ' Only rows whose date still equals the default DateTime get the new
                            ' cost booking date. Rows already dated keep theirs. For example, rows
                            ' dated empty and 5 March change only the first one.
                            Dim _splitRows =
                                    (From x In SplitInvoiceCollection Where (x.RowBookingDate = New DateTime())).
                                        ToList()
                            For Each i In _splitRows
                                i.RowBookingDate = CType(sender, Invoice).InvoiceCostBookingDate
                            Next
                        End If
                    End If

                    If e.PropertyName = "InvoiceBookingDate" Then
                        If SplitInvoiceCollection.Count > 0 Then
                            For Each i In SplitInvoiceCollection
                                ' Each row's date is assigned to itself, so whatever the
                                ' RowBookingDate setter does runs again for every row while the
                                ' value stays unchanged.
                                i.RowBookingDate = i.RowBookingDate
                            Next
                        End If
                    End If

                    ' Any edit other than to isReadyForExport itself removes the ready-for-export
                    ' mark from the current invoice and the view model, so the user has to select
                    ' it again.
                    If Not e.PropertyName = "isReadyForExport" Then
                        'reset the marking for re-selecting
                        If CType(InvoiceCollectionView.View.CurrentItem, Invoice).isReadyForExport Then
                            CType(InvoiceCollectionView.View.CurrentItem, Invoice).isReadyForExport = False
                            InvoiceReadyForExport = False
                        End If
                    End If

                    ' Every property change made while the user is editing marks the sender
                    ' invoice dirty.
                    CType(sender, Invoice).isDirty = True

                End If

                ' Warehouse receipts are rechecked on a creditor or warehouse creditor change even
                ' when the user is not editing.
                If e.PropertyName = "CreditorNumber" OrElse
                   e.PropertyName = "WarehouseCreditorNumber" Then
                    CheckWarehouseReceipts(CType(sender, Invoice))
                End If

            End If
        Catch ex2 As Exception
            If Logging.IsErrorLoggingEnabled() Then _logger.Error("Invoicecollection_ItemPropertyChanged", ex2)
        End Try

        ' Without split rows, the view-model totals mirror the current invoice's totals, with null
        ' taken as 0. This runs after every item change, even if the block above failed.
        If Not SplitInvoiceCollection.Count > 0 Then
            'Split amount and invoicetotal does not always go in sync! Account for possible errors here with total
            Try
                If Not CType(InvoiceCollectionView.View.CurrentItem, Invoice) Is Nothing Then
                    InvoiceTotal = CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceTotal.GetValueOrDefault(0)
                    InvoiceVATTotal =
                        CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceVATTotal.GetValueOrDefault(0)
                    ' The subtotal is only raised, not assigned, so its value is derived from the
                    ' two totals set just above.
                    RaisePropertyChanged("InvoiceSubTotal")

                End If
            Catch ex As Exception
                'if conversion fails do nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns False only when the first bulk action's invoice list contains the current invoice.
    ''' An empty collection, a Nothing first entry or a Nothing list all give True. Entries after
    ''' the first are never inspected.
    ''' </summary>
    Private Function InvoiceBulkActionCollectionDoesNotContainCurrentInvoice() As Boolean
        If Not InvoiceBulkActionCollection.Any Then Return True
        If InvoiceBulkActionCollection(0) IsNot Nothing Then
            If Not InvoiceBulkActionCollection(0).InvoicesCollection Is Nothing Then
                If InvoiceBulkActionCollection(0).InvoicesCollection.Contains(CType(InvoiceCollectionView.View.CurrentItem, Invoice)) Then
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Hands the invoice, split lines, split rows and G-account ledger list to the keyword service,
    ''' then adjusts the visible controls depending on whether split rows resulted.
    ''' </summary>
    Private Sub CheckKeywordsForCorrections(ByRef invoice As Invoice, ByVal AdministratieCode As String,
                                      ByVal CancelChangingCreditor As Boolean, ByVal CreditorType As String)

        'maybe invoice is not initiated yet save to stop
        If invoice Is Nothing Then Exit Sub
        ' Keyword corrections are not applied to an invoice that is part of the first bulk action.
        If InvoiceBulkActionCollectionDoesNotContainCurrentInvoice() Then
            _KeywordService.CheckKeywordsForCorrections(invoice, SplitInvoiceLines, SplitInvoiceCollection, CancelChangingCreditor, _
                            AdministratieCode, CreditorType, SplashScreenService, LedgerCollection_GAccount)
            ' When the service produced split rows, the single-line controls are hidden, the VAT
            ' uncertainty flag on the current item is cleared and the total is recalculated from
            ' the rows.
            If SplitInvoiceCollection.Count > 0 Then
                ShowControls = False
                CType(InvoiceCollectionView.View.CurrentItem, Invoice).NotSureAboutVATCode = False
                RecalculateInvoiceTotal()
            Else
                ShowControls = True

                ' A Nothing configuration makes the null-conditional result Nothing, which the If
                ' treats as False. This branch only ever shows the dropdown and never hides it.
                If KingConfiguration?.EnableLedgerMatching Then MatchJournalRowDropdownVisible = Visibility.Visible


            End If

            ' The splash screen is hidden after the service call in both branches. The service
            ' received the same SplashScreenService.
            SplashScreenService.HideSplashScreen()
        End If


    End Sub



End Class
End Namespace
