' Builds split rows for the invoice that is current in InvoiceCollectionView, from item lines read
' from an Excel sheet or a UBL file. Each line becomes a new Invoice that copies header fields
' from the current invoice and gets its ledger and VAT code from keyword matching and VAT-code
' lookups. _SplitInvoiceRow.AddNewSplitInvoiceRow turns that Invoice into a row, which is appended
' to SplitInvoiceCollection. The split-row settings held in the SplitRowConfig_* properties are
' saved per creditor and file type, together with the valid row keywords. The lookup collections
' are reloaded by clearing them and refilling them from the database, and several of these methods
' read the current invoice, so one must be selected first.
Imports System.IO
Imports System.Windows
Imports System.Windows.Media.Effects
Imports System.Collections.ObjectModel
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.DataAnnotations

Imports DevExpress.Mvvm.POCO


Imports SELVINIA.Common.Model
Imports SELVINIA.Enums
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Common
Imports SELVINIA.Helpers
Imports SELVINIA.Licensing
Imports SELVINIA.King
Imports SELVINIA.ViewModel
Imports SELVINIA.AnalyzePDF
Imports PortalModel
Imports itext.kernel
Imports itext.kernel.pdf
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Formatting
Imports log4net



Namespace ViewModel
Partial Public Class CheckInvoiceViewModel
    Inherits NavigationViewModelBase
#Region "Fields"

#End Region

#Region "Split Invoice Things"
    ''' <summary>
    ''' Creates one split row per item line found in the Excel sheet for this creditor with match
    ''' type "INV". An empty path returns at once, and a sheet that gives no lines only shows a
    ''' warning.
    ''' </summary>
    Public Sub GenerateSplitRowsFromExcel(ExcelLocation As String, CreditorNumber As String)
        If String.IsNullOrWhiteSpace(ExcelLocation) Then
            Exit Sub
        End If
        Dim tempsplitinvoiceitemlines As List(Of InvoiceItemLine) = SELVINIA.AnalyzePDF.MatchExcelTableData.GetItemLinesfromExcel(ExcelLocation, CreditorNumber, "INV")
        Dim tempinvoice As Invoice
        If tempsplitinvoiceitemlines.Count > 0 Then
            For Each il As InvoiceItemLine In tempsplitinvoiceitemlines
                tempinvoice = New Invoice
                ' Each row takes its ID, reference number, booking date, external ID and currency
                ' from the current invoice, so all generated rows belong to the same invoice.
                tempinvoice.ID = CType(InvoiceCollectionView.View.CurrentItem, Invoice).ID
                tempinvoice.JournalrowReferenceNumber = CType(InvoiceCollectionView.View.CurrentItem, Invoice).JournalrowReferenceNumber
                ' With trimming on, a 55-character description keeps only its first 40 characters.
                ' Descriptions of 40 characters or fewer are used unchanged.
                If SplitRowConfig_TrimDescription AndAlso Not String.IsNullOrWhiteSpace(il.SellersItemDescription) AndAlso il.SellersItemDescription.Length > 40 Then
                    tempinvoice.JournalRowDescription = Left(il.SellersItemDescription, 40)
                Else
                    tempinvoice.JournalRowDescription = il.SellersItemDescription
                End If

                tempinvoice.InvoiceBookingDate = CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceBookingDate
                tempinvoice.ExternalInvoiceID = CType(InvoiceCollectionView.View.CurrentItem, Invoice).ExternalInvoiceID
                tempinvoice.CurrencyCode = CType(InvoiceCollectionView.View.CurrentItem, Invoice).CurrencyCode
                ' Runs before the VAT fallback below. The ledger is always set, either from the
                ' keyword or from the current invoice, and a VAT code is set only if the keyword
                ' asks for one. A code set here makes the percentage-based fallback at the next If
                ' skip.
                SetLedgerAndVATValuesBasedOnKeywords(tempinvoice, il.SellersItemDescription, CreditorNumber)


                ' The "EXL" settings do not depend on the line but are fetched again on every
                ' pass. When they are found, LineIncludesVAT is written to Invoice.VATIncluded and
                ' not to tempinvoice.
                Dim tempsplitrowconfig As SELVINIA.Common.Model.SplitRowConfig = SELVINIA.Common.Model.SplitRowConfig.GetSplitRowConfigByCreditorAndAdministratieCode(SELVINIA.Common.Singletons.KingConfigSingleton.Instance.AdministratieCode, CreditorNumber, "INV", "EXL")
                If tempsplitrowconfig IsNot Nothing Then
                    Invoice.VATIncluded = tempsplitrowconfig.LineIncludesVAT

                End If

                ' Runs only when no keyword supplied a VAT code. A zero line percentage takes the
                ' code and tariff of the current invoice, and any other percentage looks up a King
                ' VAT code.
                If String.IsNullOrWhiteSpace(tempinvoice.KingVATCode) Then
                    If il.ItemTaxPercentage = 0 Then
                        tempinvoice.KingVATCode = CType(InvoiceCollectionView.View.CurrentItem, Invoice).KingVATCode
                        tempinvoice.InvoiceVATTarriff = CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceVATTarriff
                    Else

                        ' Values below 1 are read as fractions: 0.21 becomes 21, while 21 stays
                        ' 21. The scaled value is written back into the item line itself.
                        If il.ItemTaxPercentage < 1 Then il.ItemTaxPercentage = il.ItemTaxPercentage * 100
                        tempinvoice.KingVATCode = _kingdatabase.GetKingVATCodeRow(il.ItemTaxPercentage, CreditorNumber, Convert.ToBoolean(KingConfiguration.NoneVATCompany))
                        tempinvoice.InvoiceVATTarriff = il.ItemTaxPercentage

                    End If
                End If

                ' A second VAT pass based on the line amounts. If both amounts are zero, the
                ' current invoice's code is used only when the code is still empty. Otherwise a
                ' rate is derived, for example tax 21 on 100 taxable gives 21.00. A nonzero rate
                ' replaces any code set earlier, including a keyword's code, while
                ' InvoiceVATTarriff keeps its earlier value.
                If il.TaxAmount = 0 AndAlso il.TaxableAmount = 0 Then
                    If String.IsNullOrWhiteSpace(tempinvoice.KingVATCode) Then
                        tempinvoice.KingVATCode = CType(InvoiceCollectionView.View.CurrentItem, Invoice).KingVATCode
                        tempinvoice.InvoiceVATTarriff = CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceVATTarriff
                    End If
                Else
                    Dim tempvatpercentage As Decimal = CalculateTaxPercentage(il.TaxAmount, il.TaxableAmount)
                    If tempvatpercentage <> 0 Then tempinvoice.KingVATCode = _kingdatabase.GetKingVATCodeRow(tempvatpercentage, CreditorNumber, Convert.ToBoolean(KingConfiguration.NoneVATCompany))
                    ' Set whenever either amount is nonzero. A line with taxable 100 and tax 0
                    ' therefore stores a VAT total of 0 and keeps its VAT code.
                    tempinvoice.InvoiceVATTotal = il.TaxAmount
                End If
                ' UserIsEditing is True only while InvoiceTotal is assigned from the line's
                ' LineExtensionAmount.
                tempinvoice.UserIsEditing = True
                tempinvoice.InvoiceTotal = il.LineExtensionAmount
                tempinvoice.UserIsEditing = False
                ' Rows are appended to what is already in the collection. Nothing is cleared here.
                ' SavedInvoiceRow True: the row is built from this line's own amount and description,
                ' not as the remainder of the rows before it.
                SplitInvoiceCollection.Add(_SplitInvoiceRow.AddNewSplitInvoiceRow(tempinvoice, SplitInvoiceCollection, True, SplitRowConfig_LineIncludesVAT, "FAC", False, 0L, False, False))
            Next
        Else
            ' No rows are added in this branch. The Dutch text tells the user to check the
            ' line-recognition settings and that the default remembered split row is shown
            ' instead.
            MessageBoxService.Show(String.Format("Geen bruikbare gegevens gevonden in het gekoppelde Excel sheet, controleer de regelherkenning instellingen.{0}{1}De standaard (onthouden) verdeelregel wordt getoond.", Environment.NewLine, Environment.NewLine), " Geen Excel gegevens gevonden", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK)
        End If

    End Sub
    ''' <summary>
    ''' Creates split rows from a UBL file. This needs saved "UBL" settings for this creditor,
    ''' because each of those settings names which InvoiceItemLine field supplies the description,
    ''' the amount, the VAT percentage and the VAT total.
    ''' </summary>
    Public Sub GenerateSplitRowsFromUBL(UBLLocation As String, CreditorNumber As String)
        If String.IsNullOrWhiteSpace(UBLLocation) Then
            Exit Sub
        End If
        Dim tempsplitinvoiceitemlines As List(Of InvoiceItemLine) = SELVINIA.AnalyzePDF.Analyze.GetItemLinesFromUBL(UBLLocation)
        Dim tempinvoice As Invoice
        Dim tempsplitrowconfig As SELVINIA.Common.Model.SplitRowConfig = SELVINIA.Common.Model.SplitRowConfig.GetSplitRowConfigByCreditorAndAdministratieCode(SELVINIA.Common.Singletons.KingConfigSingleton.Instance.AdministratieCode, CreditorNumber, "INV", "UBL")
        ' An empty UBL result, or no saved UBL settings, adds nothing and shows no message.
        If tempsplitrowconfig IsNot Nothing AndAlso tempsplitinvoiceitemlines.Count > 0 Then
            For Each il As InvoiceItemLine In tempsplitinvoiceitemlines
                Dim tempLineDescription As String = ""


                ' The setting holds a field name. Numeric fields are turned into text with CStr,
                ' which follows the current culture. A name that matches no Case leaves the
                ' description as an empty string.
                Select Case tempsplitrowconfig.LineDescription
                    Case "SellersItemDescription"

                        tempLineDescription = il.SellersItemDescription

                    Case "SellersItemName"

                        tempLineDescription = il.SellersItemName

                    Case "LineExtensionAmount"

                        tempLineDescription = CStr(il.LineExtensionAmount)

                    Case "ItemTaxPercentage"

                        tempLineDescription = CStr(il.ItemTaxPercentage)

                    Case "TaxAmount"

                        tempLineDescription = CStr(il.TaxAmount)

                    Case "TaxableAmount"

                        tempLineDescription = CStr(il.TaxableAmount)


                End Select


                'Get Linetotal
                Dim tempTotal As Decimal
                ' Text fields are parsed with Decimal.TryParse under the current culture, and a
                ' failed parse gives 0. tempTotal has no initializer, so in VB a name that matches
                ' no Case keeps the value from the previous item line, and 0 on the first line.
                ' The same holds for the two selections that follow.
                Select Case tempsplitrowconfig.LineAmount
                    Case "SellersItemDescription"

                        Decimal.TryParse(il.SellersItemDescription, tempTotal)

                    Case "SellersItemName"

                        Decimal.TryParse(il.SellersItemName, tempTotal)

                    Case "LineExtensionAmount"

                        tempTotal = il.LineExtensionAmount

                    Case "ItemTaxPercentage"

                        tempTotal = il.ItemTaxPercentage

                    Case "TaxAmount"

                        tempTotal = il.TaxAmount

                    Case "TaxableAmount"

                        tempTotal = il.TaxableAmount

                End Select


                'Get TaxPercentage
                Dim tempTaxPercentage As Decimal
                ' Gives the percentage used for the VAT-code lookup further on. A fraction such as
                ' 0.09 is scaled to 9 there, as on the Excel path.
                Select Case tempsplitrowconfig.VATPercentage
                    Case "SellersItemDescription"

                        Decimal.TryParse(il.SellersItemDescription, tempTaxPercentage)

                    Case "SellersItemName"

                        Decimal.TryParse(il.SellersItemName, tempTaxPercentage)

                    Case "LineExtensionAmount"

                        tempTaxPercentage = il.LineExtensionAmount

                    Case "ItemTaxPercentage"

                        tempTaxPercentage = il.ItemTaxPercentage

                    Case "TaxAmount"

                        tempTaxPercentage = il.TaxAmount

                    Case "TaxableAmount"

                        tempTaxPercentage = il.TaxableAmount

                End Select


                'Get VatTotal
                Dim tempVatTotal As Decimal
                ' Gives the VAT total, which is stored as it is with no check against the amount
                ' or the percentage.
                Select Case tempsplitrowconfig.VATTotal
                    Case "SellersItemDescription"

                        Decimal.TryParse(il.SellersItemDescription, tempVatTotal)

                    Case "SellersItemName"

                        Decimal.TryParse(il.SellersItemName, tempVatTotal)

                    Case "LineExtensionAmount"

                        tempVatTotal = il.LineExtensionAmount

                    Case "ItemTaxPercentage"

                        tempVatTotal = il.ItemTaxPercentage

                    Case "TaxAmount"

                        tempVatTotal = il.TaxAmount

                    Case "TaxableAmount"

                        tempVatTotal = il.TaxableAmount

                End Select


                ' Built like the Excel row. This path neither sets VATIncluded nor derives a rate
                ' from the tax amounts, so its VAT code comes only from a keyword, the configured
                ' percentage or the current invoice.
                tempinvoice = New Invoice
                tempinvoice.ID = CType(InvoiceCollectionView.View.CurrentItem, Invoice).ID
                If SplitRowConfig_TrimDescription AndAlso Not String.IsNullOrWhiteSpace(tempLineDescription) AndAlso tempLineDescription.Length > 40 Then
                    tempinvoice.JournalRowDescription = Left(tempLineDescription, 40)
                Else
                    tempinvoice.JournalRowDescription = tempLineDescription
                End If

                tempinvoice.InvoiceBookingDate = CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceBookingDate
                tempinvoice.ExternalInvoiceID = CType(InvoiceCollectionView.View.CurrentItem, Invoice).ExternalInvoiceID
                tempinvoice.CurrencyCode = CType(InvoiceCollectionView.View.CurrentItem, Invoice).CurrencyCode
                ' The keyword match uses the configured description and not always
                ' SellersItemDescription, so a changed LineDescription setting changes which
                ' keywords can match.
                SetLedgerAndVATValuesBasedOnKeywords(tempinvoice, tempLineDescription, CreditorNumber)

                If String.IsNullOrWhiteSpace(tempinvoice.KingVATCode) Then
                    If tempTaxPercentage = 0 Then
                        tempinvoice.KingVATCode = CType(InvoiceCollectionView.View.CurrentItem, Invoice).KingVATCode
                        tempinvoice.InvoiceVATTarriff = CType(InvoiceCollectionView.View.CurrentItem, Invoice).InvoiceVATTarriff
                    Else

                        If tempTaxPercentage < 1 Then tempTaxPercentage = tempTaxPercentage * 100
                        tempinvoice.KingVATCode = _kingdatabase.GetKingVATCodeRow(tempTaxPercentage, CreditorNumber, Convert.ToBoolean(KingConfiguration.NoneVATCompany))
                        tempinvoice.InvoiceVATTarriff = tempTaxPercentage

                    End If
                End If
                ' Unlike the Excel path, both the line total and the VAT total come straight from
                ' the configured fields, inside the same UserIsEditing window.
                tempinvoice.UserIsEditing = True
                tempinvoice.InvoiceTotal = tempTotal
                tempinvoice.InvoiceVATTotal = tempVatTotal
                tempinvoice.UserIsEditing = False
                ' As on the Excel path, each line gives its own row (SavedInvoiceRow True).
                SplitInvoiceCollection.Add(_SplitInvoiceRow.AddNewSplitInvoiceRow(tempinvoice, SplitInvoiceCollection, True, SplitRowConfig_LineIncludesVAT, "FAC", False, 0L, False, False))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Finds a row keyword for the line text, searching "CRED" keywords for purchase-invoice
    ''' imports and "DEB" keywords for sales-invoice imports. For any other process type the empty
    ''' New Keyword is kept, so the ledger falls back to the current invoice's and no VAT code is
    ''' set.
    ''' </summary>
    Private Sub SetLedgerAndVATValuesBasedOnKeywords(ByRef tempinvoice As Invoice, line_sellersitemdescription As String, CreditorNumber As String)

        Dim tempKeyword As New Keyword
        If _processType = ImportProcessType.ImportInvoice OrElse _processType = ImportProcessType.ImportUBLInvoice Then
            tempKeyword = _KeywordService.CheckRowMatchingKeywordsForCorrections(line_sellersitemdescription, KingAdministratieCode, CreditorNumber, "CRED")
        ElseIf _processType = ImportProcessType.ImportSalesInvoice OrElse _processType = ImportProcessType.ImportUBLSalesInvoice Then
            tempKeyword = _KeywordService.CheckRowMatchingKeywordsForCorrections(line_sellersitemdescription, KingAdministratieCode, CreditorNumber, "DEB")
        End If

        ' A keyword with an empty LedgerNumber does not clear the ledger. The row takes the
        ' current invoice's ledger instead.
        If Not String.IsNullOrWhiteSpace(tempKeyword.LedgerNumber) Then tempinvoice.LedgerNumber = tempKeyword.LedgerNumber Else tempinvoice.LedgerNumber = CType(InvoiceCollectionView.View.CurrentItem, Invoice).LedgerNumber
        If tempKeyword.SetVATCode Then
            ' The tariff comes from KingVATCodeCollection, so that collection has to be loaded,
            ' for example by ReloadKingVATCodeCollection, before rows are generated.
            tempinvoice.KingVATCode = tempKeyword.KingVATCode
            ' The tariff comes from the first VAT code that is the keyword's code. If none
            ' matches, the tariff is set to Nothing.
            tempinvoice.InvoiceVATTarriff = KingVATCodeCollection.FirstOrDefault(Function(x) x.vatcode = tempKeyword.KingVATCode)?.vatpercentage
        End If
    End Sub
    ''' <summary>
    ''' Returns the tax rate as a percentage rounded to 2 decimals away from zero. For example, 8.50
    ''' tax on 40.00 taxable gives 21.25. If either amount is zero it returns 0, since Nothing is 0
    ''' for a Decimal, and this also avoids dividing by zero.
    ''' </summary>
    Private Function CalculateTaxPercentage(TaxAmount As Decimal, TaxableAmount As Decimal) As Decimal
        If TaxAmount <> 0 AndAlso TaxableAmount <> 0 Then
            Return Math.Round((TaxAmount / TaxableAmount) * 100, 2, MidpointRounding.AwayFromZero)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Saves the split-row settings for this administration, creditor, match type "INV" and file
    ''' type. An existing record is updated, otherwise a new one is inserted, and the valid row
    ''' keywords are saved after that. A blank creditor number saves nothing, keywords included.
    ''' </summary>
    Public Sub SaveSplitRowConfig(CreditorNumber As String, FileType As String)
        If String.IsNullOrWhiteSpace(CreditorNumber) Then Exit Sub
        Dim temprowConfig As SELVINIA.Common.Model.SplitRowConfig = SELVINIA.Common.Model.SplitRowConfig.GetSplitRowConfigByCreditorAndAdministratieCode(SELVINIA.Common.Singletons.KingConfigSingleton.Instance.AdministratieCode, CreditorNumber, "INV", FileType)
        If temprowConfig IsNot Nothing Then

            Try
                ' UseColumnId is forced to True for "UBL". For other file types an existing record
                ' keeps its stored value.
                If FileType = "UBL" Then
                    temprowConfig.UseColumnId = True
                End If
                temprowConfig.LineAmount = SplitRowConfig_LineTotal
                temprowConfig.LineDescription = SplitRowConfig_LineDescription
                temprowConfig.VATTotal = SplitRowConfig_VATTotal
                temprowConfig.VATPercentage = SplitRowConfig_VATPercentage
                temprowConfig.Enabled = SplitRowConfig_Enabled
                temprowConfig.LineIncludesVAT = SplitRowConfig_LineIncludesVAT
                temprowConfig.FirstLineAreValues = SplitRowConfig_FirstLineAreValues
                temprowConfig.TrimDescription = SplitRowConfig_TrimDescription
                ' A failed update is logged only when error logging is on and is not rethrown, so
                ' the keyword save below still runs.
                SELVINIA.Common.Model.SplitRowConfig.UpdateSplitRowConfig(temprowConfig, splitrowColumns)
            Catch ex As Exception
                If Logging.IsErrorLoggingEnabled() Then
                    _logger.Error("SaveSplitRowConfig - Update current", ex)
                End If
            End Try


        Else
            'save new
            Try
                Dim newrowConfig As New SELVINIA.Common.Model.SplitRowConfig
                If FileType = "UBL" Then
                    newrowConfig.UseColumnId = True
                End If
                newrowConfig.AdministratieCode = SELVINIA.Common.Singletons.KingConfigSingleton.Instance.AdministratieCode
                newrowConfig.CreditorNumber = CreditorNumber
                newrowConfig.MatchType = "INV"
                newrowConfig.FileType = FileType
                newrowConfig.LineAmount = SplitRowConfig_LineTotal
                newrowConfig.LineDescription = SplitRowConfig_LineDescription
                newrowConfig.VATTotal = SplitRowConfig_VATTotal
                newrowConfig.VATPercentage = SplitRowConfig_VATPercentage
                newrowConfig.Enabled = SplitRowConfig_Enabled
                newrowConfig.LineIncludesVAT = SplitRowConfig_LineIncludesVAT
                newrowConfig.FirstLineAreValues = SplitRowConfig_FirstLineAreValues
                newrowConfig.TrimDescription = SplitRowConfig_TrimDescription
                ' A failed insert is handled like a failed update: it is logged and then the
                ' keywords are saved anyway.
                SELVINIA.Common.Model.SplitRowConfig.SaveSplitRowConfig(newrowConfig, splitrowColumns)
            Catch ex As Exception
                If Logging.IsErrorLoggingEnabled() Then
                    _logger.Error("SaveSplitRowConfig - Save new", ex)
                End If
            End Try

        End If
        ' Only valid keywords are stored, each stamped with the administration code, "CRED" or
        ' "DEB" by process type, and type "ROW". New keywords get their generated ID written back,
        ' so a second save updates them instead of inserting duplicates. Errors in this loop are
        ' not caught.
        For Each rowKeyword As Keyword In KeywordCollection
            If rowKeyword.IsKeywordValid Then
                rowKeyword.AdministratieCode = KingConfiguration.AdministratieCode
                If _processType = ImportProcessType.ImportInvoice OrElse _processType = ImportProcessType.ImportUBLInvoice Then
                    rowKeyword.CreditorType = "CRED"
                ElseIf _processType = ImportProcessType.ImportSalesInvoice OrElse _processType = ImportProcessType.ImportUBLSalesInvoice Then
                    rowKeyword.CreditorType = "DEB"
                End If
                rowKeyword.KeywordType = "ROW"
                If rowKeyword.ID > 0 Then
                    Keyword.UpdateKeyword(rowKeyword)
                Else
                    rowKeyword.ID = Keyword.SaveKeyword(rowKeyword)
                End If
            End If
        Next

    End Sub

#End Region


    ''' <summary>
    ''' Refills the creditor list and then runs the "CRED" keyword corrections again on the current
    ''' invoice, so a current invoice must exist.
    ''' </summary>
    Public Sub ReloadCreditorCollection()
        CreditorCollection.Clear()
        Dim templist = SELVINIA.Common.KingDatabase.LoadCreditors(False)
        For Each itm As SELVINIA.Common.Model.Creditor In templist
            CreditorCollection.Add(itm)
        Next
        CheckKeywordsForCorrections(CType(InvoiceCollectionView.View.CurrentItem, Invoice), KingAdministratieCode, False, "CRED")
    End Sub
    ''' <summary>
    ''' Does the same as the creditor reload but for debtors, loading them through the _kingdatabase
    ''' instance and running the "DEB" corrections.
    ''' </summary>
    Public Sub ReloadDebtorCollection()
        DebtorCollection.Clear()
        Dim templist = _kingdatabase.LoadDebtors(False)
        For Each itm As SELVINIA.Common.Model.Debtor In templist
            DebtorCollection.Add(itm)
        Next
        CheckKeywordsForCorrections(CType(InvoiceCollectionView.View.CurrentItem, Invoice), KingAdministratieCode, False, "DEB")
    End Sub
    ''' <summary>
    ''' The VAT codes loaded depend on the import process type, and they are the codes searched when
    ''' a keyword's VAT tariff is resolved.
    ''' </summary>
    Public Sub ReloadKingVATCodeCollection(process As ImportProcessType)
        KingVATCodeCollection.Clear()
        Dim templist = SELVINIA.Common.KingDatabase.LoadKingVATCodes(process)
        For Each itm As SELVINIA.Common.Model.KingVATCode In templist
            KingVATCodeCollection.Add(itm)
        Next
    End Sub
    Public Sub ReloadLedgerCollection()
        LedgerCollection.Clear()
        ' Loads the ledgers of type "FAC", with both filters left as Nothing.
        Dim templist = SELVINIA.Common.KingDatabase.LoadLedgerNumbers("FAC", Nothing, Nothing)
        For Each itm As SELVINIA.Common.Model.Ledger In templist
            LedgerCollection.Add(itm)
        Next
    End Sub
    ''' <summary>
    ''' Clears the list first, so a current invoice without a creditor number leaves it empty.
    ''' Otherwise it loads the "GREK" ledgers for that creditor and logs each one when logging is
    ''' on.
    ''' </summary>
    Private Sub ReloadLedgerCollection_GAccount()
        If Logging.IsLoggingEnabled() Then _logger.Info("  RELOAD GACCOUNT LEDGER COLLECTION")
        LedgerCollection_GAccount.Clear()
        Dim _creditornumber As String = CType(InvoiceCollectionView.View.CurrentItem, Invoice).CreditorNumber
        If Not String.IsNullOrWhiteSpace(_creditornumber) Then
            If Logging.IsLoggingEnabled() Then _logger.Info("  Get GAccount number of creditor " & _creditornumber)
            Dim templist = SELVINIA.Common.KingDatabase.LoadLedgerNumbers("GREK", Nothing, _creditornumber)
            For Each itm As SELVINIA.Common.Model.Ledger In templist
                If Logging.IsLoggingEnabled() Then _logger.Info("  Added GAccount creditor " & itm.rksnummer & " to list")
                LedgerCollection_GAccount.Add(itm)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Holds one fixed placeholder ledger, "XXXX - NVT", and never reads the database.
    ''' </summary>
    Private Sub ReloadLedgerCollection_NVT()
        LedgerCollection_NVT.Clear()
        LedgerCollection_NVT.Add(New SELVINIA.Common.Model.Ledger With {.rksnummer = "XXXX", .rksomschrijving = "NVT", .combined = "XXXX - NVT"})
    End Sub
    Public Sub ReloadCurrencyCollection()
        CurrencyCollection.Clear()
        Dim templist = SELVINIA.Common.KingDatabase.LoadCurrencies()
        For Each itm As SELVINIA.Common.Model.Currency In templist
            CurrencyCollection.Add(itm)
        Next
    End Sub
    ''' <summary>
    ''' Lists the approvers for this King configuration but leaves out the logged-in user. The list
    ''' is fetched before the collection is cleared.
    ''' </summary>
    Public Sub ReloadWorkflowApproverCollection(KingConfigID As Integer)
        Dim templist = SELVINIA.Common.Model.WorkflowApprover.GetWorkflowApproversByKingConfigID(KingConfigID)
        WorkflowApproverCollection.Clear()
        For Each itm As SELVINIA.Common.Model.WorkflowApprover In (From x As SELVINIA.Common.Model.WorkflowApprover In templist
                                                               Where x.UserID <> SELVINIA.Common.Singletons.LoggedInUser.Instance.UserID)
            WorkflowApproverCollection.Add(itm)
        Next
    End Sub

End Class

End Namespace
