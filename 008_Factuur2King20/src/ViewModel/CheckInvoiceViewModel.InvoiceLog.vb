' Writes a detailed snapshot of one invoice, and of the split rows the view model currently holds,
' to the log4net logger, one Info line per field. The single private method reads the invoice
' passed in together with the class's SplitInvoiceCollection and _logger, which the rest of the
' partial class declares. Nothing is written unless the invoice is not Nothing and
' Logging.IsLoggingEnabled() returns True, so callers can invoke it without checking first. The
' method assigns nothing.
Imports System.Data.SqlClient
Imports DevExpress
Imports Factuur2King20.My.Resources
Imports DevExpress.Data
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.POCO
Imports DevExpress.Mvvm.UI.Interactivity
Imports DevExpress.XtraPrinting.Native
Imports DevExpress.Xpf.Grid
Imports log4net
Imports SELVINIA.Common.Helpers
Imports SELVINIA.Enums
Imports SELVINIA.King
Imports DevExpress.Office.History
Imports System.ComponentModel
Imports System.Linq
Imports SELVINIA.Common.Model
Imports SELVINIA.Helpers

Namespace ViewModel
    Partial Public Class CheckInvoiceViewModel
        Inherits NavigationViewModelBase

        Private Sub WriteInvoiceDataToLog(ByVal invoice As Invoice)
            ' AndAlso short-circuits, so a Nothing invoice never reaches IsLoggingEnabled or any
            ' property read below. In that case the split rows are skipped as well, even if the
            ' collection holds some.
            If invoice IsNot Nothing AndAlso Logging.IsLoggingEnabled() Then
                ' Indentation sets up the log layout: the section header gets two spaces and each
                ' field gets six, so one invoice's values read as a block between other log lines.
                _logger.Info("  INVOICE VALUES: ")
                _logger.Info("      ID: " & invoice.ID)
                _logger.Info("      KingConfigID: " & invoice.KingConfigID)
                _logger.Info("      InvoiceType: " & invoice.InvoiceType)
                _logger.Info("      PDFLocation: " & invoice.PDFLocation)
                _logger.Info("      UBLLocation: " & invoice.UBLLocation)
                _logger.Info("      ExcelLocation: " & invoice.ExcelLocation)
                ' Casting to the enum makes ToString write the member name instead of the raw
                ' stored value. A value that matches no member still prints, but as its number.
                _logger.Info("      Match based on: " & CType(invoice.MatchNumberType, Enums.MatchNumberType).ToString())
                ' The label here differs from the property: "Match with number" prints VATNumber,
                ' shown next to the match type above. Search the log by label, not by property
                ' name.
                _logger.Info("      Match with number: " & invoice.VATNumber)
                _logger.Info("      UseMiscCreditor: " & invoice.UseMiscCreditor)
                _logger.Info("      CreditorNumber: " & invoice.CreditorNumber)
                _logger.Info("      Name: " & invoice.CustomerName)
                _logger.Info("      Customer number: " & invoice.ExternalCustomerID)
                _logger.Info("      ExternalInvoiceID: " & invoice.ExternalInvoiceID)
                _logger.Info("      Booking number: " & invoice.ItemNumber)
                _logger.Info("      Selected reference: " & invoice.JournalrowReferenceNumber)
                ' The & operator turns each value into text with Visual Basic's own conversion, so
                ' dates appear in the current culture's format. A value of Nothing becomes an
                ' empty string, leaving just the label.
                _logger.Info("      InvoiceDate: " & invoice.InvoiceDate)
                _logger.Info("      InvoiceBookingDate: " & invoice.InvoiceBookingDate)
                _logger.Info("      InvoiceCostBookingDate: " & invoice.InvoiceCostBookingDate)
                _logger.Info("      InvoiceDueDate: " & invoice.InvoiceDueDate)
                _logger.Info("      InvoiceDescription: " & invoice.InvoiceDescription)
                _logger.Info("      JournalRowDescription: " & invoice.JournalRowDescription)
                _logger.Info("      CurrencyCode: " & invoice.CurrencyCode)
                ' Amounts are written as converted, without rounding or a fixed format, so the
                ' decimal separator follows the machine's culture. For example, 1234.5 can show as
                ' "1234,5" on one machine and "1234.5" on another.
                _logger.Info("      InvoiceTotal: " & invoice.InvoiceTotal)
                _logger.Info("      KingVATCode: " & invoice.KingVATCode)
                _logger.Info("      NotSureAboutVATCode: " & invoice.NotSureAboutVATCode)
                _logger.Info("      InvoiceVATTarriff: " & invoice.InvoiceVATTarriff)
                _logger.Info("      InvoiceVATTotal: " & invoice.InvoiceVATTotal)
                _logger.Info("      LedgerNumber: " & invoice.LedgerNumber)
                _logger.Info("      DirectDebitInvoice: " & invoice.DirectDebitInvoice)
                _logger.Info("      Block in King: " & invoice.BlockInKing)
                _logger.Info("      Block in King comments: " & invoice.BlockInKingComments)
                _logger.Info("      GAccountApplied: " & invoice.GAccountApplied)
                _logger.Info("      GAccountCreditorNumber: " & invoice.GAccountCreditorNumber)
                _logger.Info("      GAccountPercentage: " & invoice.GAccountPercentage)
                _logger.Info("      PaymentDiscountSetupForThisCreditor: " & invoice.PaymentDiscountSetupForThisCreditor)
                _logger.Info("      PaymentDiscountApplied: " & invoice.PaymentDiscountApplied)
                _logger.Info("      PaymentDescription: " & invoice.PaymentDescription)
                _logger.Info("      PaymentDiscountDueDate: " & invoice.PaymentDiscountDueDate)
                _logger.Info("      PaymentDiscountLedgerName: " & invoice.PaymentDiscountLedgerName)
                _logger.Info("      PaymentDiscountLedgerNumber: " & invoice.PaymentDiscountLedgerNumber)
                _logger.Info("      PaymentDiscountPercentage: " & invoice.PaymentDiscountPercentage)
                _logger.Info("      PaymentCreditReductionApplied: " & invoice.PaymentCreditReductionApplied)
                _logger.Info("      PaymentCreditReductionDueDate: " & invoice.PaymentCreditReductionDueDate)
                _logger.Info("      PaymentCreditReductionLedgerName: " & invoice.PaymentCreditReductionLedgerName)
                _logger.Info("      PaymentCreditReductionLedgerNumber: " & invoice.PaymentCreditReductionLedgerNumber)
                _logger.Info("      PaymentCreditReductionPercentage: " & invoice.PaymentCreditReductionPercentage)
                _logger.Info("      PaymentCreditReductionSetupForThisCreditor: " & invoice.PaymentCreditReductionSetupForThisCreditor)
                _logger.Info("      WarehouseReceiptMatched: " & invoice.WarehouseReceiptMatched)
                _logger.Info("      ProcessorQuestion: " & invoice.ProcessorQuestion)
                _logger.Info("      isUsedByID: " & invoice.isUsedByID)
                _logger.Info("      ImportUserID: " & invoice.ImportUserID)
                _logger.Info("      EditUserID: " & invoice.EditUserID)
                _logger.Info("      ExportUserID: " & invoice.ExportUserID)
                _logger.Info("      isApproved: " & invoice.isApproved)
                _logger.Info("      isReadyForExport: " & invoice.isReadyForExport)
                _logger.Info("      SendToKing: " & invoice.SendToKing)
                _logger.Info("      GeneratedExternalID: " & invoice.GeneratedExternalID)
                ' These two labels also differ from their properties. "Archive" prints DAingelezen
                ' and "Journal" prints FAingelezen.
                _logger.Info("      Archive: " & invoice.DAingelezen)
                _logger.Info("      Journal: " & invoice.FAingelezen)
                _logger.Info("      KingPDFLocation: " & invoice.KingPDFLocation)

                ' The rows come from the view model's SplitInvoiceCollection, not from the invoice
                ' argument, so the rows the screen holds at call time are logged under this
                ' invoice. When the collection is empty, Any returns False and even the header is
                ' left out.
                If SplitInvoiceCollection.Any Then
                    _logger.Info("INVOICE SPLITROWS: ")
                    ' Each row opens with its ID at two-space indent and follows with its fields
                    ' at six. The section header above has no indent, marking where the invoice
                    ' block ends.
                    For Each splitrow As SplitInvoiceRow In SplitInvoiceCollection
                        _logger.Info("  SPLITROW ID: " & splitrow.ID)
                        _logger.Info("      Type: " & splitrow.LineType)
                        _logger.Info("      Currency: " & splitrow.LineCurrencyCode)
                        _logger.Info("      Total: " & splitrow.LineTotal)
                        _logger.Info("      VAT Included: " & splitrow.VATIncluded)
                        _logger.Info("      King VAT Code: " & splitrow.LineKingVATCode)
                        _logger.Info("      VAT Tarriff: " & splitrow.LineVATTarriff)
                        _logger.Info("      VAT Total: " & splitrow.LineVATTotal)
                        _logger.Info("      Booking Date: " & splitrow.RowBookingDate)
                        _logger.Info("      Ledger: " & splitrow.LineLedgerNumber)
                        _logger.Info("      Extra Ledger: " & splitrow.ExtraLineLedgerNumber)
                        _logger.Info("      Reference: " & splitrow.LineInvoiceReference)
                        _logger.Info("      Description: " & splitrow.RowDescription)
                        ' This is the last field per row. Booleans such as this one and
                        ' VATIncluded print as the text True or False.
                        _logger.Info("      Remember: " & splitrow.RememberForThisCreditor)
                    Next
                End If
            End If
        End Sub
    End Class
End Namespace
