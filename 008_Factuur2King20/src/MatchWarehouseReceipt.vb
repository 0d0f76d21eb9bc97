' Decides which warehouse receipt an invoice belongs to, and fills each receipt line with what was
' invoiced. FindBestMatchingWarehouseReceipt splits the candidate lines by receipt ID and passes
' each group to CompareInvoiceWithReceipt. That method flags the lines that match invoice items,
' spreads the invoiced quantity over them, and appends a line for each invoice item that no
' receipt line matches. The caller then counts matched and unmatched lines and asks
' ReferenceNumberOnInvoice whether the receipt's reference numbers appear in the PDF text; both
' results decide which receipt gets WorkWithThisReceipt. Receipt line objects are changed in
' place, and the ProcessWarehouseReceipt and KingConfigSingleton singletons decide whether an
' invoice is compared at all.
Imports System.IO
Imports System.Text.RegularExpressions
Imports SELVINIA.AnalyzePDF
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Enums
Imports SELVINIA.Helpers
Imports log4net

Public Class MatchWarehouseReceipt
    ''' <summary>
    ''' Every log call in this class is guarded by Logging.IsLoggingEnabled or
    ''' IsErrorLoggingEnabled, so switching logging off changes no results.
    ''' </summary>
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(MatchWarehouseReceipt).ToString)
    ''' <summary>
    ''' Builds one result per distinct receipt ID and keeps a running best choice in
    ''' workwithreceipt, maxfoundmatchesbefore and missingmatchesbefore; a later receipt replaces
    ''' the best one only under the rules below, so earlier receipts win ties unless stated
    ''' otherwise.
    ''' </summary>
    Public Shared Function FindBestMatchingWarehouseReceipt(PDFLocation As String, tempwarehouselist As List(Of WarehouseReceipt), invoicelines As List(Of InvoiceItemLine)) As List(Of WarehouseReceiptResult)
        Dim warehousereceiptresult As New List(Of WarehouseReceiptResult)
        Dim totallines As Integer = 0
        Dim maxfoundmatchesbefore As Integer = 0
        Dim foundmatches As Integer = 0
        Dim missingmatchesbefore As Integer = 0
        Dim missingmatches As Integer = 0
        Dim firstreference As Boolean = True
        Dim workwithreceipt As New List(Of WarehouseReceipt)

        For Each receiptnumber As String In (tempwarehouselist.Select(Function(x) x.WareHouseReceiptID)).Distinct
            If Logging.IsLoggingEnabled Then _logger.Info($"   COMPARE UBL INVOICE WITH RECEIPT {receiptnumber} OR SET KING VALUES")
            ' ToList gives each receipt its own list, so lines appended for invoice-only items
            ' stay out of tempwarehouselist, but the line objects themselves are shared and
            ' changed in place.
            Dim tempreceiptlines = CompareInvoiceWithReceipt(invoicelines, (tempwarehouselist.Where(Function(x) x.WareHouseReceiptID = receiptnumber).ToList))
            'Totallines is number of lines warehouse receipt
            totallines = tempreceiptlines.Count
            ' The counts include the lines CompareInvoiceWithReceipt appended for invoice items
            ' missing from the receipt, because those are added to the same list; they are not
            ' given FoundOnInvoice there.
            foundmatches = tempreceiptlines.Where(Function(x) x.FoundOnInvoice).Count
            missingmatches = tempreceiptlines.Where(Function(x) Not x.FoundOnInvoice).Count
            If Logging.IsLoggingEnabled Then
                _logger.Info("   Total lines: " & totallines)
                _logger.Info("   Found matching items: " & foundmatches)
                _logger.Info("   Missing matches: " & missingmatches)
            End If
            ' ReceivedDate comes from the first line, which is always an original receipt line
            ' because appended lines go to the end of the list.
            warehousereceiptresult.Add(New WarehouseReceiptResult With {.Created = tempreceiptlines.FirstOrDefault.ReceivedDate,
                                                                            .FoundMatches = foundmatches,
                                                                            .MissingMatches = missingmatches,
                                                                            .TotalRows = totallines,
                                                                            .ReceiptNumber = receiptnumber,
                                                                            .InvoiceReferenceNumber = tempwarehouselist.FirstOrDefault(Function(x) x.WareHouseReceiptID = receiptnumber)?.InvoiceReferenceNumber,
                                                                            .ExternalWarehouseReceiptNumber = tempwarehouselist.FirstOrDefault(Function(x) x.WareHouseReceiptID = receiptnumber)?.DeliveryNoteNumber,
                                                                            .WarehouseReceipt = tempreceiptlines,
                                                                            .WorkWithThisReceipt = False,
                                                                            .StillToProcess = tempwarehouselist.FirstOrDefault(Function(x) x.WareHouseReceiptID = receiptnumber)?.StillToProcess,
                                                                            .AlreadyBooked = tempwarehouselist.FirstOrDefault(Function(x) x.WareHouseReceiptID = receiptnumber)?.AlreadyBooked})
            'Check if one of the receipts has a reference in the invoice
            If Logging.IsLoggingEnabled Then _logger.Info("   Check if invoicereferencenumber or externalwarehousereceiptnumber exist on invoice")
            ' ReferenceNumberOnInvoice searches both numbers in the same way, so a hit on either
            ' one counts as a reference match.
            If ReferenceNumberOnInvoice(PDFLocation, warehousereceiptresult.Last.InvoiceReferenceNumber, warehousereceiptresult.Last.ExternalWarehouseReceiptNumber) Then
                If Logging.IsLoggingEnabled Then _logger.Info("  Reference match found on invoice")
                'Copy warehousereceiptnumber
                Dim tempWarehouseReceiptID As String = tempreceiptlines.First(Function(x) Not String.IsNullOrWhiteSpace(x.WareHouseReceiptID)).WareHouseReceiptID
                For Each receipt In tempreceiptlines
                    receipt.WareHouseReceiptID = tempWarehouseReceiptID
                Next
                ' Example: receipt A has no reference and 3 found, 1 missing, so it is chosen
                ' because 3 > 0. Receipt B has a reference, 3 found and 2 missing. 2 <= 1 fails,
                ' but firstreference is True, so B replaces A.
                If foundmatches = maxfoundmatchesbefore Then
                    If Logging.IsLoggingEnabled Then
                        _logger.Info($"  Foundmatches ({foundmatches}) equals matchesbefore ({maxfoundmatchesbefore})")
                        _logger.Info("   Missing matches: " & missingmatches)
                        _logger.Info("   Missing matches before: " & missingmatchesbefore)
                        _logger.Info("   First referencenumber: " & firstreference)
                    End If
                    ' Within the reference branch a tie on found matches is settled by fewer or
                    ' equal missing lines. The first receipt with a reference always wins a tie,
                    ' even with zero found matches.
                    If missingmatches <= missingmatchesbefore OrElse firstreference Then
                        If Logging.IsLoggingEnabled Then _logger.Info("  Missing matches lower than or equal missing before or First Reference is True")
                        workwithreceipt = tempreceiptlines
                        maxfoundmatchesbefore = foundmatches
                        missingmatchesbefore = missingmatches
                    End If
                ElseIf (foundmatches > maxfoundmatchesbefore) Then
                    If Logging.IsLoggingEnabled Then _logger.Info($"  Foundmatches ({foundmatches}) higher than matchesbefore ({maxfoundmatchesbefore})")
                    workwithreceipt = tempreceiptlines
                    maxfoundmatchesbefore = foundmatches
                    missingmatchesbefore = missingmatches
                End If
                ' Cleared after any receipt whose reference matched, chosen or not, so only the
                ' first such receipt gets the tie advantage.
                firstreference = False
            Else
                If Logging.IsLoggingEnabled Then _logger.Info("  No reference match found on invoice")
                ' Without a reference match a receipt needs at least one matched line. A later
                ' receipt with more found matches replaces even a reference-matched choice.
                If foundmatches > 0 Then
                    If Logging.IsLoggingEnabled Then _logger.Info($"  Did find {foundmatches} matching lines")
                    If foundmatches = maxfoundmatchesbefore Then
                        If Logging.IsLoggingEnabled Then
                            _logger.Info($"  Foundmatches ({foundmatches}) equals matchesbefore ({maxfoundmatchesbefore})")
                            _logger.Info("   Missing matches: " & missingmatches)
                            _logger.Info("   Missing matches before: " & missingmatchesbefore)
                        End If
                        ' Unlike the reference branch, a tie here needs strictly fewer missing
                        ' lines, so an earlier choice with an equal score is kept.
                        If missingmatches < missingmatchesbefore Then
                            If Logging.IsLoggingEnabled Then _logger.Info("  Missing matches lower than or equal missing before")
                            workwithreceipt = tempreceiptlines
                            maxfoundmatchesbefore = foundmatches
                            missingmatchesbefore = missingmatches
                        End If
                    ElseIf (foundmatches > maxfoundmatchesbefore) Then
                        If Logging.IsLoggingEnabled Then _logger.Info($"  Foundmatches ({foundmatches}) higher than matchesbefore ({maxfoundmatchesbefore})")
                        workwithreceipt = tempreceiptlines
                        maxfoundmatchesbefore = foundmatches
                        missingmatchesbefore = missingmatches
                    End If
                Else
                    If Logging.IsLoggingEnabled Then _logger.Info($"  Did not find matching lines")
                End If

            End If
        Next
        'Get receipt with most matches
        If Logging.IsLoggingEnabled Then
            _logger.Info("   Resultset count: " & warehousereceiptresult.Count)
            _logger.Info("   Workwiththisreceipt count: " & workwithreceipt.Count)
        End If
        ' An empty workwithreceipt means no receipt passed the rules above, so the fallback
        ' receipt is used instead.
        If warehousereceiptresult.Count > 0 AndAlso workwithreceipt.Count > 0 Then
            If Logging.IsLoggingEnabled Then _logger.Info($"  Work with receipt {warehousereceiptresult.FirstOrDefault(Function(x) x.WarehouseReceipt Is workwithreceipt).ReceiptNumber}")
            ' The chosen result is found by reference identity (Is) on its line list, which is why
            ' workwithreceipt holds the very list stored in the result and not a copy.
            warehousereceiptresult.FirstOrDefault(Function(x) x.WarehouseReceipt Is workwithreceipt).WorkWithThisReceipt = True
            If Logging.IsLoggingEnabled Then _logger.Info($"  We found a match, so remove the no match receipt")
            ' If no GEENMATCH result exists, FirstOrDefault yields Nothing and List.Remove just
            ' returns False, so this step is harmless then.
            warehousereceiptresult.Remove(warehousereceiptresult.Where(Function(x) x.ReceiptNumber = "GEENMATCH").FirstOrDefault)
        Else
            If Logging.IsLoggingEnabled Then _logger.Info($"  Set GEENMATCH")
            ' This path needs a result with ReceiptNumber "GEENMATCH"; without one, FirstOrDefault
            ' returns Nothing and setting the property throws a NullReferenceException.
            warehousereceiptresult.Where(Function(x) x.ReceiptNumber = "GEENMATCH").FirstOrDefault.WorkWithThisReceipt = True
            If Logging.IsLoggingEnabled Then _logger.Info($"  Remove extra GEENMATCH line")
            ' Drops the receipt line with RowNumber "-1" from the fallback receipt, keeping its
            ' other lines and any appended invoice-only lines.
            warehousereceiptresult.Where(Function(x) x.WorkWithThisReceipt).FirstOrDefault.WarehouseReceipt.Remove(warehousereceiptresult.Where(Function(x) x.WorkWithThisReceipt).FirstOrDefault.WarehouseReceipt.Where(Function(x) x.RowNumber = "-1").FirstOrDefault)
        End If

        Return warehousereceiptresult
    End Function
    ''' <summary>
    ''' Returns the same list it was given, with lines updated in place and invoice-only items
    ''' appended. Appended lines get RowNumber "xxx", which every later filter in this loop skips,
    ''' so they are never matched again.
    ''' </summary>
    Public Shared Function CompareInvoiceWithReceipt(invoicelines As List(Of InvoiceItemLine), warehousereceiptlines As List(Of WarehouseReceipt)) As List(Of WarehouseReceipt)
        'Copy quantity from Warehouse receipt to invoice lines
        If String.IsNullOrWhiteSpace(Singletons.ProcessWarehouseReceipt.Instance.UBLLocation) Then
            ' Without a UBL invoice there is nothing to compare: received stock and buying price
            ' are copied as invoiced values unless WarehouseEnterQuantities says the user enters
            ' them. FoundOnInvoice is left as it was.
            If Logging.IsLoggingEnabled Then _logger.Info("   No UBL invoice attached, set default values")
            For Each warehousereceiptline In warehousereceiptlines
                If Not Singletons.KingConfigSingleton.Instance.WarehouseEnterQuantities Then
                    If Logging.IsLoggingEnabled Then _logger.Info("   Stock and price copied from King warehousereceipt")
                    warehousereceiptline.InvoicedStock = warehousereceiptline.ReceivedStock
                    warehousereceiptline.InvoicedPrice = warehousereceiptline.BuyingPrice
                Else
                    If Logging.IsLoggingEnabled Then _logger.Info("   User has to fill in stock and price")
                End If
            Next
            Return warehousereceiptlines
        End If
        If Logging.IsLoggingEnabled Then _logger.Info("  UBL invoice attached, get invoicelines")
        For Each invoiceline As InvoiceItemLine In invoicelines
            Dim sellersitemidentification As String = invoiceline.SellersItemIdentification
            Dim buyersitemidentification As String = invoiceline.BuyersItemIdentification
            ' A receipt line matches when its supplier item code or the supplier info's code
            ' equals the seller's ID, or its own item code equals the buyer's ID; blank codes
            ' never match. Or (not OrElse) evaluates every part, so SupplierInformation is read
            ' for every line.
            If warehousereceiptlines.Where(Function(x) x.RowNumber <> "xxx").Where(Function(x) (Not String.IsNullOrWhiteSpace(x.ItemCodeWithSupplier) AndAlso x.ItemCodeWithSupplier = sellersitemidentification) Or
                                                                                                (Not String.IsNullOrWhiteSpace(x.SupplierInformation.ItemCodeAtSupplier) AndAlso x.SupplierInformation.ItemCodeAtSupplier = sellersitemidentification) Or
                                                                                                (Not String.IsNullOrWhiteSpace(x.ItemCode) AndAlso x.ItemCode = buyersitemidentification)).Count > 0 Then
                ' foundstock is the total received over all matching receipt lines, since one item
                ' can be spread over several rows.
                invoiceline.FoundOnOrder = True
                'See if we have enough quantity, first get ordersquantity of ALL lines where this product is found
                Dim foundstock As Decimal = warehousereceiptlines.Where(Function(x) x.RowNumber <> "xxx").Where(Function(x) (Not String.IsNullOrWhiteSpace(x.ItemCodeWithSupplier) AndAlso x.ItemCodeWithSupplier = sellersitemidentification) Or
                                                                                                (Not String.IsNullOrWhiteSpace(x.SupplierInformation.ItemCodeAtSupplier) AndAlso x.SupplierInformation.ItemCodeAtSupplier = sellersitemidentification) Or
                                                                                                (Not String.IsNullOrWhiteSpace(x.ItemCode) AndAlso x.ItemCode = buyersitemidentification)).Sum(Function(x) x.ReceivedStock)
                'Get invoicedstock
                Dim invoicedstock As Decimal = 0
                ' The early return above already ensures UBLLocation is set, so ExcelLocation
                ' decides here. In that case invoicedstock adds up every invoice line with the
                ' same seller or buyer ID; otherwise it equals foundstock, which forces a zero
                ' difference.
                If Not String.IsNullOrWhiteSpace(Singletons.ProcessWarehouseReceipt.Instance.UBLLocation) AndAlso Not String.IsNullOrWhiteSpace(Singletons.ProcessWarehouseReceipt.Instance.ExcelLocation) Then
                    invoicedstock = invoicelines.Where(Function(x) (Not String.IsNullOrWhiteSpace(x.SellersItemIdentification) AndAlso x.SellersItemIdentification = sellersitemidentification) Or
                                                                        (Not String.IsNullOrWhiteSpace(x.BuyersItemIdentification) AndAlso x.BuyersItemIdentification = buyersitemidentification)).Sum(Function(x) x.InvoicedQuantity)
                Else
                    invoicedstock = foundstock
                End If
                ' Positive means more received than invoiced, negative means more invoiced than
                ' received.
                invoiceline.StockDifference = foundstock - invoicedstock
                'If I skip this then I have to test to prevent any stock difference. Make sure that we try to find a match on received and expected stock
                If invoiceline.StockDifference = 0 Then
                    ' On an exact match every matching line is marked as invoiced at its full
                    ' received stock and the invoice price. A blank item code is filled with the
                    ' buyer's ID first, then the seller's.
                    For Each w In warehousereceiptlines.Where(Function(x) x.RowNumber <> "xxx").Where(Function(x) (Not String.IsNullOrWhiteSpace(x.ItemCodeWithSupplier) AndAlso x.ItemCodeWithSupplier = sellersitemidentification) Or
                                                                                                (Not String.IsNullOrWhiteSpace(x.SupplierInformation.ItemCodeAtSupplier) AndAlso x.SupplierInformation.ItemCodeAtSupplier = sellersitemidentification) Or
                                                                                                (Not String.IsNullOrWhiteSpace(x.ItemCode) AndAlso x.ItemCode = buyersitemidentification))
                        w.FoundOnInvoice = True
                        w.InvoicedStock = w.ReceivedStock
                        w.InvoicedPrice = invoiceline.PriceAmount
                        If String.IsNullOrWhiteSpace(w.ItemCode) And Not String.IsNullOrWhiteSpace(invoiceline.BuyersItemIdentification) Then w.ItemCode = invoiceline.BuyersItemIdentification
                        If String.IsNullOrWhiteSpace(w.ItemCode) And Not String.IsNullOrWhiteSpace(invoiceline.SellersItemIdentification) Then w.ItemCode = invoiceline.SellersItemIdentification
                    Next
                Else
                    Dim quantity As Decimal = invoicedstock
                    ' Spreads the invoiced total over the matching lines in list order. Example:
                    ' invoiced 7, lines receiving 5 and 4 get 5 and 2. Invoiced 3 gives 3 and 0.
                    ' Invoiced 12 gives 5 and 4, and the remaining 3 is left on no line.
                    For Each w In warehousereceiptlines.Where(Function(x) x.RowNumber <> "xxx").Where(Function(x) (Not String.IsNullOrWhiteSpace(x.ItemCodeWithSupplier) AndAlso x.ItemCodeWithSupplier = sellersitemidentification) Or
                                                                                                (Not String.IsNullOrWhiteSpace(x.SupplierInformation.ItemCodeAtSupplier) AndAlso x.SupplierInformation.ItemCodeAtSupplier = sellersitemidentification) Or
                                                                                                (Not String.IsNullOrWhiteSpace(x.ItemCode) AndAlso x.ItemCode = buyersitemidentification))
                        w.FoundOnInvoice = True
                        'See if we can use the receivedstock
                        If quantity - w.ReceivedStock > 0 Then
                            w.InvoicedStock = w.ReceivedStock
                            w.InvoicedPrice = invoiceline.PriceAmount
                            quantity -= w.ReceivedStock
                        Else
                            ' Reached when the remainder is at most this line's stock. The line
                            ' takes the remainder, so every later matching line gets 0 but is
                            ' still marked found and priced.
                            w.InvoicedStock = quantity
                            'If quantity = 0 then this code was added for the situation where more code with a different tarrif Code are added on the invoice line
                            w.InvoicedPrice = invoiceline.PriceAmount
                            quantity = 0
                        End If
                        ' In this branch the seller's ID is tried before the buyer's, the reverse
                        ' of the exact-match branch.
                        If String.IsNullOrWhiteSpace(w.ItemCode) And Not String.IsNullOrWhiteSpace(sellersitemidentification) Then w.ItemCode = sellersitemidentification
                        If String.IsNullOrWhiteSpace(w.ItemCode) And Not String.IsNullOrWhiteSpace(buyersitemidentification) Then w.ItemCode = buyersitemidentification
                    Next
                End If
                ' A price difference is only meaningful when exactly one receipt line matches.
                ' With several lines none is chosen, and PriceDifference is left unset.
                Dim itemcount = warehousereceiptlines.Where(Function(x) x.RowNumber <> "xxx").Where(Function(x) (Not String.IsNullOrWhiteSpace(x.ItemCodeWithSupplier) AndAlso x.ItemCodeWithSupplier = sellersitemidentification) Or
                                                                                                (Not String.IsNullOrWhiteSpace(x.SupplierInformation.ItemCodeAtSupplier) AndAlso x.SupplierInformation.ItemCodeAtSupplier = sellersitemidentification) Or
                                                                                                (Not String.IsNullOrWhiteSpace(x.ItemCode) AndAlso x.ItemCode = buyersitemidentification)).Distinct.Count
                ' Example: invoice price 10.50 against buying price 10.00 gives a PriceDifference
                ' of 0.50.
                If itemcount = 1 Then invoiceline.PriceDifference = invoiceline.PriceAmount - warehousereceiptlines.Where(Function(x) x.RowNumber <> "xxx").FirstOrDefault(Function(x) (Not String.IsNullOrWhiteSpace(x.ItemCodeWithSupplier) AndAlso x.ItemCodeWithSupplier = sellersitemidentification) Or
                                                                                                (Not String.IsNullOrWhiteSpace(x.SupplierInformation.ItemCodeAtSupplier) AndAlso x.SupplierInformation.ItemCodeAtSupplier = sellersitemidentification) Or
                                                                                                (Not String.IsNullOrWhiteSpace(x.ItemCode) AndAlso x.ItemCode = buyersitemidentification)).BuyingPrice
            Else
                ' An invoice item with no matching receipt line becomes a new line carrying the
                ' invoice's quantity, price and codes. The VAT code is looked up by tax
                ' percentage, and a percentage with no King VAT code makes FirstOrDefault return
                ' Nothing and throws.
                warehousereceiptlines.Add(New WarehouseReceipt With {.MissingOnReceipt = True,
                              .ItemCodeWithSupplier = invoiceline.SellersItemIdentification,
                              .InvoicedStock = invoiceline.InvoicedQuantity,
                              .InvoicedPrice = invoiceline.PriceAmount,
                              .ItemCode = invoiceline.BuyersItemIdentification,
                              .KingVATCode = KingDatabase.LoadKingVATCodes(Enums.ImportProcessType.ImportInvoice).FirstOrDefault(Function(x) x.vatpercentage = invoiceline.ItemTaxPercentage).vatcode,
                              .KingTarriff = invoiceline.ItemTaxPercentage,
                              .RowNumber = "xxx"})
            End If
        Next
        Return warehousereceiptlines
    End Function
    ''' <summary>
    ''' Returns True as soon as either number appears as a whole word, ignoring case, in any text
    ''' line of the PDF. Any failure while reading or searching is logged and ends in False.
    ''' </summary>
    Public Shared Function ReferenceNumberOnInvoice(PDFLocation As String, ExternalWarehouseReceiptNumber As String, InvoiceReferenceNumber As String) As Boolean
        If Logging.IsLoggingEnabled Then
            _logger.Info("   PDFLocation: " & PDFLocation)
            _logger.Info("   ExternalWarehouseReceiptNumber: " & ExternalWarehouseReceiptNumber)
            _logger.Info("   InvoiceReferenceNumber: " & InvoiceReferenceNumber)
        End If
        ' The GEENMATCH marker in either argument rules out a search. At least one value must be
        ' longer than three characters (Len of Nothing is 0), but once that holds, a shorter value
        ' is still searched.
        If ExternalWarehouseReceiptNumber <> "GEENMATCH" AndAlso InvoiceReferenceNumber <> "GEENMATCH" AndAlso (Len(ExternalWarehouseReceiptNumber) > 3 OrElse Len(InvoiceReferenceNumber) > 3) Then
            ' A missing PDF file returns False without reading anything.
            If File.Exists(PDFLocation) AndAlso (Not String.IsNullOrWhiteSpace(ExternalWarehouseReceiptNumber) OrElse
                                                                        Not String.IsNullOrWhiteSpace(InvoiceReferenceNumber)) Then
                Try
                    If Logging.IsLoggingEnabled Then _logger.Info("  Get invoicelines")
                    ' Line text comes from Analyze.GetInvoiceLines; each line is checked for both
                    ' numbers before moving on to the next line.
                    Dim invoicelines() As String = Analyze.GetInvoiceLines(PDFLocation)
                    For Each line As String In invoicelines
                        If Not String.IsNullOrWhiteSpace(ExternalWarehouseReceiptNumber) Then
                            ' The value is escaped and wrapped in word boundaries. "PO1234"
                            ' therefore matches "Ref: po1234." but not "PO12345", and regex
                            ' characters in the number are taken literally.
                            Dim r As New Regex($"\b{Regex.Escape(ExternalWarehouseReceiptNumber)}\b", RegexOptions.IgnoreCase)
                            Dim m As Match = r.Match(line)
                            If m.Success Then
                                If Logging.IsLoggingEnabled Then _logger.Info($"  Found ""{ExternalWarehouseReceiptNumber}"" on line ""{line}""")
                                Return True
                            Else
                                If Logging.IsLoggingEnabled Then _logger.Info($"  Did not find ""{ExternalWarehouseReceiptNumber}"" on line ""{line}""")
                            End If
                        End If
                        If Not String.IsNullOrWhiteSpace(InvoiceReferenceNumber) Then
                            Dim r As New Regex($"\b{Regex.Escape(InvoiceReferenceNumber)}\b", RegexOptions.IgnoreCase)
                            Dim m As Match = r.Match(line)
                            If m.Success Then
                                If Logging.IsLoggingEnabled Then _logger.Info($"  Found ""{InvoiceReferenceNumber}"" on line ""{line}""")
                                Return True
                            Else
                                If Logging.IsLoggingEnabled Then _logger.Info($"  Did not find ""{InvoiceReferenceNumber}"" on line ""{line}""")
                            End If
                        End If
                    Next
                Catch ex As Exception
                    ' Exceptions are swallowed after logging, so the caller sees a failed read as
                    ' a simple absence of the reference.
                    If Logging.IsErrorLoggingEnabled Then _logger.Error(NameOf(ReferenceNumberOnInvoice), ex)
                End Try
            End If
        End If
        If Logging.IsLoggingEnabled Then _logger.Info("  No matches found")
        ' Also reached when the arguments or the file fail the checks above, so False does not
        ' tell the caller which case occurred.
        Return False
    End Function

End Class
