Imports System.IO
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.Fonts.Standard14Fonts
Imports UglyToad.PdfPig.Writer
Imports Xunit

''' <summary>
''' Which of a creditor's warehouse receipts an invoice with a UBL file is matched with
''' (MatchWarehouseReceipt, handed to the matching screen by the program).
''' </summary>
Public Class MatchWarehouseReceiptTests

    Private Shared Function Row(Receipt As String, Article As String, DeliveryNote As String) As WarehouseReceipt
        Return New WarehouseReceipt With {.WareHouseReceiptID = Receipt, .RowNumber = "1", .ItemCode = "K" & Article, .ItemCodeWithSupplier = Article,
                                          .SupplierInformation = New ItemSupplierInformation, .ReceivedStock = 1D, .BuyingPrice = 2D, .DeliveryNoteNumber = DeliveryNote}
    End Function

    Private Shared Function Pdf(Text As String) As String
        Dim Builder As New PdfDocumentBuilder
        Dim Font = Builder.AddStandard14Font(Standard14Font.Helvetica)
        Builder.AddPage(595, 842).AddText(Text, 10, New PdfPoint(50, 800), Font)
        Dim Location = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".pdf")
        File.WriteAllBytes(Location, Builder.Build())
        Return Location
    End Function

    <Fact>
    Public Sub ATieOnFoundLinesGoesToTheReceiptWhoseDeliveryNoteStandsOnTheInvoice()
        ProcessWarehouseReceipt.Instance.UBLLocation = "invoice.xml"
        ProcessWarehouseReceipt.Instance.ExcelLocation = Nothing
        Dim Receipts = Function() New List(Of WarehouseReceipt) From {Row("501", "A-100", "PB-7701"), Row("502", "A-100", "PB-7788"), Row("502", "B-200", "PB-7788")}
        Dim Lines = New List(Of InvoiceItemLine) From {New InvoiceItemLine With {.SellersItemIdentification = "A-100", .InvoicedQuantity = 1D, .PriceAmount = 2.5D}}

        ' 502 has a row more that is not invoiced, but its delivery note stands on the invoice.
        Dim Results = MatchWarehouseReceipt.FindBestMatchingWarehouseReceipt(Pdf("Uw pakbon PB-7788 van 3 maart"), Receipts(), Lines)
        Assert.Equal({"501 1 0 False", "502 1 1 True"}, Results.Select(Function(x) $"{x.ReceiptNumber} {x.FoundMatches} {x.MissingMatches} {x.WorkWithThisReceipt}"))
        Assert.Equal({2.5D, 0D}, Results.Last.WarehouseReceipt.Select(Function(x) x.InvoicedPrice))
        ' A single found row gets the price difference with its buying price.
        Assert.Equal(0.5D, Lines.Single.PriceDifference)

        ' A number stands on the invoice only as a whole word: PB-7701 is not in PB-770188.
        Results = MatchWarehouseReceipt.FindBestMatchingWarehouseReceipt(Pdf("Uw pakbon PB-770188"), Receipts(), Lines)
        Assert.Equal("501", Results.Single(Function(x) x.WorkWithThisReceipt).ReceiptNumber)
    End Sub

    <Fact>
    Public Sub AnInvoiceLineWithoutTheBuyersCodeCountsOnlyTheStockReceivedOfItsOwnItem()
        ProcessWarehouseReceipt.Instance.UBLLocation = "invoice.xml"
        ProcessWarehouseReceipt.Instance.ExcelLocation = "invoice.xlsx"
        Dim Uncoded = Row("501", "B-200", "PB-7701")
        Uncoded.ItemCode = ""
        Dim Lines = New List(Of InvoiceItemLine) From {New InvoiceItemLine With {.SellersItemIdentification = "A-100", .InvoicedQuantity = 1D, .PriceAmount = 2D}}

        MatchWarehouseReceipt.CompareInvoiceWithReceipt(Lines, New List(Of WarehouseReceipt) From {Row("501", "A-100", "PB-7701"), Uncoded})
        Assert.Equal(0D, Lines.Single.StockDifference)
        Assert.False(Uncoded.FoundOnInvoice)
    End Sub

End Class
