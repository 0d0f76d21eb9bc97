/*
 * Builds invoices and a PDF through the AnalyzeFiles base and checks four InvoiceService jobs:
 * reading an invoice's text lines, copying an invoice into a temporary one, filling description
 * templates and deciding whether an invoice may be exported. Screen stands in for both the splash
 * screen and the message box service, so the readiness tests can assert whether anything was
 * reported to the user. Ready passes one KingConfig per test instance to every check, which lets a
 * test switch workflow settings between calls.
 */
using System.Collections.Generic;
using DevExpress.Mvvm;
using SELVINIA.Common.Model;
using SELVINIA.Common.Singletons;
using SELVINIA.Helpers;
using SELVINIA.Tests.AnalyzePDF;
using SELVINIA.ViewModel;
using Xunit;
using static SELVINIA.Enums.Enums;

namespace SELVINIA.Tests.ViewModel
{
    /// <summary>
    /// What the invoice screen's splash screen and message boxes were told.
    /// </summary>
    internal class Screen : ISplashScreenService, IMessageBoxService
    {
        /// <summary>
        /// Records in order: "hide" for each HideSplashScreen call, the string form of each splash
        /// state and the caption of each message box; message text is not kept.
        /// </summary>
        public readonly List<string> Shown = new List<string>();
        public bool IsSplashScreenActive => false;
        public void ShowSplashScreen(string documentType) { }
        public void HideSplashScreen() => Shown.Add("hide");
        public void SetSplashScreenState(object state) => Shown.Add(state.ToString());
        public void SetSplashScreenProgress(double progress, double maxProgress) { }
        /// <summary>
        /// Returns the result the caller proposed as its default, so the code under test goes on as
        /// if the user had accepted it.
        /// </summary>
        public MessageResult Show(string text, string caption, MessageButton button, MessageIcon icon, MessageResult result)
        {
            Shown.Add(caption);
            return result;
        }
    }

    /// <summary>
    /// An invoice's lines, a temporary invoice, descriptions from a template and whether the
    /// invoice is ready for export.
    /// </summary>
    public class InvoiceServiceTests : AnalyzeFiles
    {
        /// <summary>
        /// xUnit creates a new instance for each test, so changes the readiness test makes to this
        /// configuration do not reach other tests.
        /// </summary>
        private readonly KingConfig config = Config();
        /// <summary>
        /// With no split rows, readiness depends only on the invoice and the configuration.
        /// </summary>
        private readonly FullyObservableCollection<SplitInvoiceRow> noRows = new FullyObservableCollection<SplitInvoiceRow>();
        private readonly Screen screen = new Screen();

        /// <summary>
        /// The service takes both services by ref, so they are first copied into locals; complain
        /// is passed on and decides whether a failed check reports to the user.
        /// </summary>
        private bool Ready(ImportProcessType type, Invoice invoice, FullyObservableCollection<SplitInvoiceRow> rows, bool complain = false)
        {
            ISplashScreenService splash = screen;
            IMessageBoxService box = screen;
            return InvoiceService.isCurrentInvoiceValid(type, invoice, config, rows, complain, ref splash, ref box);
        }

        /// <summary>
        /// Clearing DoNotPerformKingChecks makes the checks run; only the invoice number is set, so
        /// an empty number is what makes such an invoice incomplete.
        /// </summary>
        private static Invoice Checked(string number) => new Invoice { DoNotPerformKingChecks = false, ExternalInvoiceID = number };

        [Fact]
        public void AnInvoiceIsReadCopiedDescribedAndCheckedForExport()
        {
            var service = new InvoiceService();
            // The base builds a PDF with these two lines; with no earlier lines passed in,
            // GetInvoiceLines reads them back in order, one entry each.
            string pdf = Pdf(new[] { "Leverancier BV", "Factuurnummer: 240457" });
            Assert.Equal(new[] { "Leverancier BV", "Factuurnummer: 240457" }, service.GetInvoiceLines(null, pdf));

            var invoice = new Invoice { DoNotPerformKingChecks = true, ID = 7, ExternalInvoiceID = "240457", CompanyShortCode = "LEV", CurrencyCode = "EUR", KingVATCode = "1", InvoiceTotal = 121m };
            // With true, the copy keeps ID, currency and VAT code but starts with a total of 0
            // instead of 121; with false the same object comes back.
            var temp = service.CreateTempInvoice(true, invoice);
            Assert.Equal((7L, "EUR", "1", 0m), (temp.ID, temp.CurrencyCode, temp.KingVATCode, temp.InvoiceTotal));
            Assert.Same(invoice, service.CreateTempInvoice(false, invoice));

            // <zoekcode> becomes CompanyShortCode "LEV" and <factuurnummer> becomes "240457",
            // while <klantnummer> and <leeg> become nothing, so the space written before
            // <klantnummer> is left at the end.
            Assert.Equal("LEV 240457 ", InvoiceService.GenerateDescription("<zoekcode> <factuurnummer> <klantnummer><leeg>", "KRD", invoice, new FullyObservableCollection<Ledger>()));

            // complain is false here, so even the refused invoice reports nothing, as the Empty
            // check on Shown confirms.
            Assert.False(Ready(ImportProcessType.ImportInvoice, Checked(""), noRows));
            Assert.True(Ready(ImportProcessType.ImportInvoice, Checked("240457"), noRows));
            Assert.Empty(screen.Shown);
        }

        [Fact]
        public void LinesAlreadyReadAreKeptAndAnUnreadablePdfGivesNone()
        {
            var service = new InvoiceService();
            var lines = new[] { "al gelezen" };
            // Lines passed in come back as the same array, and the path is not read.
            Assert.Same(lines, service.GetInvoiceLines(lines, "/geen/bestand.pdf"));
            // Two bytes are not a readable PDF; the result is null rather than an exception.
            Assert.Null(service.GetInvoiceLines(null, Write("scan.pdf", new byte[] { 1, 2 })));
        }

        [Fact]
        public void TemplatesNameTheGAccountCreditorAndSplitRowsFillTheirDescription()
        {
            var ledgers = new FullyObservableCollection<Ledger> { new Ledger { rksnummer = "2001", rksomschrijving = "Factoring BV" } };
            var invoice = new Invoice { DoNotPerformKingChecks = true, GAccountCreditorNumber = "2001", ExternalInvoiceID = "F-9", JournalrowReferenceNumber = "" };
            // For a GREK line, <bedrijfsnaam> comes from the ledger whose rksnummer equals
            // GAccountCreditorNumber "2001", and <crediteurnummer> is that same number.
            Assert.Equal("Factoring BV 2001 F-9", InvoiceService.GenerateDescription("<bedrijfsnaam> <crediteurnummer> <factuurnummer>", "GREK", invoice, ledgers));
            // A template of only a space gives an empty string.
            Assert.Equal("", InvoiceService.GenerateDescription(" ", "GREK", invoice, ledgers));

            // For GREK rows, GenerateTempInvoice takes its description template from this
            // singleton setting.
            KingConfigSingleton.Instance.GAccountDefaultDescription = "G-rekening <factuurnummer>";
            var saved = new SplitInvoiceRow { DoNotPerformKingChecks = true, LineType = "", RowDescription = "huur" };
            // An empty LineType is changed to "FAC" on the row passed in; the line also takes the
            // invoice number "F-9" as its reference and the row's own text as its journal
            // description.
            var line = InvoiceService.GenerateTempInvoice(saved, invoice, ledgers);
            Assert.Equal(("FAC", "F-9", "huur"), (saved.LineType, line.JournalrowReferenceNumber, line.JournalRowDescription));
            saved.LineType = "GREK";
            // Once the row is GREK, the singleton template is filled instead: "<factuurnummer>"
            // becomes "F-9".
            Assert.Equal("G-rekening F-9", InvoiceService.GenerateTempInvoice(saved, invoice, ledgers).InvoiceDescription);
        }

        [Fact]
        public void ExportReadinessFollowsTheProcessSkipApproversAndSplitRows()
        {
            var incomplete = Checked("");
            // Changing the document type and processing without an invoice both accept the
            // incomplete invoice.
            Assert.True(Ready(ImportProcessType.ChangeDocumentType, incomplete, noRows));
            Assert.True(Ready(ImportProcessType.WithoutInvoice, incomplete, noRows));
            // A skipped invoice is refused; because complain is true, the splash is hidden before
            // the message box opens, recorded as "hide" and then the caption.
            Assert.False(Ready(ImportProcessType.ImportInvoice, new Invoice { SkipInvoice = true }, noRows, complain: true));
            Assert.Equal(new[] { "hide", "Factuur kan niet worden geëxporteerd" }, screen.Shown);

            // With workflow on, a King import always needs an approver; a purchase import only when
            // the administration asks for one.
            config.EnableWorkflow = true;
            config.RequireMinimumOneApprover = false;
            Assert.True(Ready(ImportProcessType.ImportInvoice, Checked("1"), noRows));
            Assert.False(Ready(ImportProcessType.KINGIMPORT, Checked("1"), noRows));
            config.RequireMinimumOneApprover = true;
            Assert.False(Ready(ImportProcessType.ImportInvoice, Checked("1"), noRows));
            var approved = Checked("1");
            // The added approver has ActiveForThisWorkflow set; one such entry is enough.
            approved.ApproveInvoiceCollection.Add(new WorkflowApproveInvoice { ActiveForThisWorkflow = true });
            Assert.True(Ready(ImportProcessType.ImportInvoice, approved, noRows));
            config.EnableWorkflow = false;

            // With split rows each row is checked as well: an empty one holds the invoice back.
            var rows = new FullyObservableCollection<SplitInvoiceRow> { new SplitInvoiceRow { DoNotPerformKingChecks = true } };
            Assert.False(Ready(ImportProcessType.ImportInvoice, Checked("1"), rows));
        }
    }
}
