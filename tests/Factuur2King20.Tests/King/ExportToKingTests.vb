Imports System.IO
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums.Enums
Imports SELVINIA.Helpers
Imports SELVINIA.King
Imports Xunit

Namespace King
    ''' <summary>
    ''' Invoices, creditors, debtors and ledger accounts booked in King through King's import jobs
    ''' (the job program stand-in on the King ERP database stand-in), and found there by the
    ''' program's own lookups.
    ''' </summary>
    Public Class ExportToKingTests
        ''' <summary>
        ''' xUnit builds a new instance of the class for each test, so every test gets its own
        ''' application database, job folder and a King database emptied and refilled by the
        ''' KingTestData constructor.
        ''' </summary>
        Private ReadOnly Data As New KingTestData

        <Fact>
        Public Sub CheckedInvoicesAreBookedInKingWithTheirArchiveDocuments()
            ' Both invoices belong to creditor 1001, are booked on 5 March 2024 on ledger 4000
            ' with VAT code 2, and are saved with status Bewerkt before export.
            Dim Plain = Data.Invoice("F-100", 121D, 21D)
            Dim Split = Data.Invoice("F-200", 242D, 42D)
            ' The two split rows add up to the header's 242 with 42 VAT: the first is 121 with VAT
            ' included, and the second is 100 excluding VAT plus 21 VAT.
            Split.SplitCollection.Add(New SplitInvoiceRow With {.DoNotPerformKingChecks = True, .LineLedgerNumber = "4000", .LineTotal = 121D, .LineVATTotal = 21D, .VATIncluded = True, .LineKingVATCode = "2"})
            Split.SplitCollection.Add(New SplitInvoiceRow With {.DoNotPerformKingChecks = True, .LineLedgerNumber = "4000", .LineTotal = 100D, .LineVATTotal = 21D, .VATIncluded = False, .LineKingVATCode = "2"})

            ' Export writes the import files and runs the archive and journal jobs for each book
            ' year, then looks each invoice up in King, which fills FAingelezen and DAingelezen.
            Dim JournalLog = Data.Export(Plain, Split)

            ' One booking run ("boekingsgang / boekstuk"), and King's own copy of each PDF.
            Assert.Equal({"1 / 1", "1 / 2"}, {Plain.FAingelezen, Split.FAingelezen})
            ' The archive documents are numbered in export order.
            Assert.Equal({"1", "2"}, {Plain.DAingelezen, Split.DAingelezen})
            Assert.True(File.Exists(Plain.KingPDFLocation))
            ' King's copy must live at its own path, so the check fails if KingPDFLocation still
            ' points at the scanned original.
            Assert.NotEqual(Plain.PDFLocation, Plain.KingPDFLocation)
            Assert.Contains("2 records gelezen, 2 ingelezen, 0 fout", JournalLog)
        End Sub

        <Fact>
        Public Sub AnInvoiceWhoseArchiveDocumentIsInKingGetsNoSecondOne()
            ' The first export puts the invoice's archive document in King.
            Dim Invoice = Data.Invoice("F-100", 121D, 21D)
            Data.Export(Invoice)
            ' The fixture inserts exactly one book year (2024), so Single holds.
            Dim BookYear = KingDatabase.GetBookYearList().Single

            ' A repeated CreateXML for the same invoice still succeeds.
            Assert.True(ExportToKingService.CreateXML(BookYear.StartDate, BookYear.EndDate, Data.Config, New FullyObservableCollection(Of Invoice) From {Invoice}, ImportProcessType.ImportInvoice,, Data.Messages))

            ' An empty DIGITAAL_ARCHIEFSTUK table is what makes Export skip the archive job, so no
            ' second PDF reaches King.
            Assert.Equal(0, ExportToKingService.dsDIGITAAL_ARCHIEF.DIGITAAL_ARCHIEFSTUK.Rows.Count)
        End Sub

        <Fact>
        Public Sub ANewCreditorDebtorAndLedgerAccountAreCreatedByTheirKingJobs()
            ' As the check screen hands the loaded administration to the new relation and ledger dialogs.
            With KingConfigSingleton.Instance
                ' The Generate calls below take no configuration, so the job program,
                ' administration and each job's number and file are copied into the shared
                ' KingConfigSingleton first.
                .LocatieKingjobexe = Data.Config.LocatieKingjobexe
                .AdministratieCode = Data.Config.AdministratieCode
                .CreditorJobFilename = Data.Config.CreditorJobFilename
                .CreditorJobNumber = Data.Config.CreditorJobNumber
                .DebtorJobFilename = Data.Config.DebtorJobFilename
                .DebtorJobNumber = Data.Config.DebtorJobNumber
                .LedgerJobFilename = Data.Config.LedgerJobFilename
                .LedgerJobNumber = Data.Config.LedgerJobNumber
            End With

            ' No CreditorNumber is given, so King assigns it; the IBAN is what the lookup below
            ' finds the creditor by.
            ExportToKingService.GenerateCrediteurenXML(New Relation With {.CompanyName = "Smit Installaties", .IBANNumber = "NL91ABNA0417164300", .KingVATCode = "2"}, Nothing)
            ExportToKingService.GenerateDebiteurenXML(New Relation With {.CreditorNumber = "2001", .CompanyName = "Jansen Bouw", .City = "Utrecht"}, Nothing)
            ' Ledger 4100 with KPNumber 10 must be found both by its plain number and as
            ' "4100.10".
            ExportToKingService.GenerateLedgerXML(New Ledger With {.LedgerNumber = "4100", .KPNumber = "10", .Description = "Kantoorkosten", .Type = "KOS", .BookingSide = "DEB", .PrintingSide = "SALDO"}, False, Nothing)

            ' King numbers the creditor after 1001.
            Assert.Equal("1002", KingDatabase.FindCreditorBasedOnIBAN("NL91ABNA0417164300"))
            Assert.Equal("Smit Installaties", KingDatabase.GetCompanyName("1002"))
            ' The shared ProcessType is switched to Customers so that GetCompanyName finds debtor
            ' 2001; the next test's KingTestData constructor sets it back to ImportInvoice.
            ProcessType.Instance.ImportProcessType = ImportProcessType.Customers
            Assert.Equal("Jansen Bouw", KingDatabase.GetCompanyName("2001"))
            Assert.True(KingDatabase.CheckLedgerNumberExists("4100"))
            Assert.True(KingDatabase.CheckLedgerNumberExists("4100.10"))
        End Sub
    End Class
End Namespace
