Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Xml
Imports System.Xml.Xsl
Imports SELVINIA.Common
Imports SELVINIA.Common.Model
Imports SELVINIA.Common.Singletons
Imports SELVINIA.Enums.Enums
Imports SELVINIA.King
Imports Xunit

Namespace King
    ''' <summary>
    ''' A ZENNEDEX journal export booked in King as KingFeedbackViewModel.ProcessZENNEDEXInvoices books
    ''' it: turned into the journal job's file by the program's own XSLT, imported by King's journal
    ''' job, and found there by the program's check.
    ''' </summary>
    Public Class ZennedexTests
        Private ReadOnly Data As New KingTestData

        <Fact>
        Public Sub AZennedexJournalIsBookedInKingThroughTheProgramsXslt()
            ProcessType.Instance.ImportProcessType = ImportProcessType.ValidateZENNEDEXInvoice
            Dim ZennedexFile = Path.Combine(Data.Folder, "zennedex.xml")
            Dim Journal = <KING_JOURNAAL><BOEKINGSGANGEN><BOEKINGSGANG><JOURNAALPOSTEN><JOURNAALPOST>
                              <JP_DAGBOEKCODE>INK</JP_DAGBOEKCODE><JP_BOEKDATUM>2024-03-05</JP_BOEKDATUM><JP_OMSCHRIJVING>Inkoop Z-100</JP_OMSCHRIJVING>
                              <JOURNAALREGELS>
                                  <JOURNAALREGEL><JR_REKENINGNUMMER>1001</JR_REKENINGNUMMER><JR_VALUTACODE>EUR</JR_VALUTACODE><JR_VALUTABEDRAG>121.00</JR_VALUTABEDRAG>
                                      <JR_OMSCHRIJVING>Bakker BV</JR_OMSCHRIJVING><JR_FACTUURNUMMER>Z-100</JR_FACTUURNUMMER><JR_FACTUURDATUM>2024-03-01</JR_FACTUURDATUM><JR_BETALINGSKENMERK>Z-100</JR_BETALINGSKENMERK></JOURNAALREGEL>
                                  <JOURNAALREGEL><JR_REKENINGNUMMER>4000</JR_REKENINGNUMMER><JR_VALUTACODE>EUR</JR_VALUTACODE><JR_VALUTABEDRAG>100.00</JR_VALUTABEDRAG>
                                      <JR_OMSCHRIJVING>Inkopen</JR_OMSCHRIJVING><JR_FACTUURNUMMER>Z-100</JR_FACTUURNUMMER><JR_FACTUURDATUM>2024-03-01</JR_FACTUURDATUM>
                                      <HULPREKENING><HULP_BTWCODE>002</HULP_BTWCODE><HULP_VALUTABEDRAG>21.00</HULP_VALUTABEDRAG></HULPREKENING></JOURNAALREGEL>
                              </JOURNAALREGELS></JOURNAALPOST></JOURNAALPOSTEN></BOEKINGSGANG></BOEKINGSGANGEN></KING_JOURNAAL>
            Journal.Save(ZennedexFile)
            Dim StartTime = DateTime.Now
            Dim BookYear = KingDatabase.GetBookYearList().Single

            Using XsltReader = XmlReader.Create(GetType(ExportToKingService).Assembly.GetManifestResourceStream("Factuur2King20.ConvertXML.xslt"))
                Dim Xslt As New XslCompiledTransform
                Xslt.Load(XsltReader)
                Xslt.Transform(ZennedexFile, Data.Config.JournalJobFilename)
            End Using
            Assert.True(ExportToKingService.StartKingJobs(Data.Config.LocatieKingjobexe, Data.Config.AdministratieCode, Data.Config.JournalJobNumber, BookYear.EndDate, Data.Messages))

            ' The creditor as the user sets it on the validation screen.
            Dim Invoice As New Invoice With {.DoNotPerformKingChecks = True, .CreditorNumber = "1001", .ExternalInvoiceID = "Z-100"}
            ExportToKingService.CheckIfJournaalpostExists(Invoice, Data.Config, DateTime.Today.ToString("yyyy-MM-dd"))
            Dim JournalLog = ""
            ExportToKingService.GetKingJobLog(Data.Config.KingJobFoutlogJournaal, StartTime, JournalLog)
            Assert.Equal("1 / 1", Invoice.FAingelezen)
            Assert.Contains("1 records gelezen, 1 ingelezen, 0 fout", JournalLog)
        End Sub

        ''' <summary>
        ''' The journal read in as the start screen's ZENNEDEX start runs it: LoadInvoices names WPF
        ''' message box types, which Mono cannot compile, so the import starts at
        ''' ProcessInvoices.GetPDFFiles. The VAT line's code gives the invoice its VAT code, total and rate.
        ''' </summary>
        <Fact>
        Public Sub AZennedexJournalsVatLineGivesItsInvoiceTheVatCodeTotalAndRate()
            Dim Culture = Thread.CurrentThread.CurrentCulture
            ' The program runs in Dutch (App.OnStartup).
            Thread.CurrentThread.CurrentCulture = New CultureInfo("nl-NL")
            ' A multi-user install flags its configuration while an import runs.
            SELVINIAVersion.Instance.Type = SELVINIAType.MU
            Try
                Data.Config.CustomDev_XMLLocation1 = Path.Combine(Data.Folder, "xml")
                Data.Config.CustomDev_PDFLocation1 = Data.Folder
                Directory.CreateDirectory(Data.Config.CustomDev_XMLLocation1)
                Dim Journal = <KING_JOURNAAL><BOEKINGSGANGEN><BOEKINGSGANG><JOURNAALPOSTEN><JOURNAALPOST><JP_BOEKDATUM>2024-03-05</JP_BOEKDATUM><JOURNAALREGELS>
                                  <JOURNAALREGEL><JR_REKENINGNUMMER>1001</JR_REKENINGNUMMER><JR_VALUTABEDRAG>121.00</JR_VALUTABEDRAG><JR_FACTUURNUMMER>Z-200</JR_FACTUURNUMMER><JR_FACTUURDATUM>2024-03-01</JR_FACTUURDATUM></JOURNAALREGEL>
                                  <JOURNAALREGEL><JR_REKENINGNUMMER>4000</JR_REKENINGNUMMER><JR_VALUTABEDRAG>100.00</JR_VALUTABEDRAG>
                                      <HULPREKENING><HULP_BTWCODE>002</HULP_BTWCODE><HULP_VALUTABEDRAG>21.00</HULP_VALUTABEDRAG></HULPREKENING></JOURNAALREGEL>
                              </JOURNAALREGELS></JOURNAALPOST></JOURNAALPOSTEN></BOEKINGSGANG></BOEKINGSGANGEN></KING_JOURNAAL>
                Journal.Save(Path.Combine(Data.Config.CustomDev_XMLLocation1, "zennedex.xml"))

                Assert.Equal("", ProcessInvoices.GetPDFFiles(ImportProcessType.ValidateZENNEDEXInvoice, New Splash, Data.Messages, Data.Config))

                Dim Saved = ProcessInvoices.GetInvoicesByKingConfigID(Data.Config.ID, "ZENNEDEX").Single
                Assert.Equal(("Z-200", 121D, "4000"), (Saved.ExternalInvoiceID, Saved.InvoiceTotal, Saved.LedgerNumber))
                Assert.Equal(("2", 21D, 21D), (Saved.KingVATCode, Saved.InvoiceVATTotal, Saved.InvoiceVATTarriff))
                ' The flag is released once the journal is read, so the next import may start.
                Assert.False(Data.Config.ImportInProgress)
            Finally
                Thread.CurrentThread.CurrentCulture = Culture
                SELVINIAVersion.Instance.Type = SELVINIAType.SU
            End Try
        End Sub
    End Class
End Namespace
