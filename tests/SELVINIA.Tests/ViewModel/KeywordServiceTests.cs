/*
 * Saves keywords for administration T7 and creditor type CRED, then runs KeywordService over an
 * invoice's text lines or over a single row description and checks what it changed. The
 * constructor stores one invoice, and every invoice built here carries that ID, so split rows
 * added by the service can be saved against an existing invoice. Correct and RowKeyword wrap the
 * service's two entry points with administration, creditor and ledgers fixed. The service, the
 * recording Screen and the row collection are fields, so every call within one test shares the
 * same rows and the same list of splash states.
 */
using System;
using System.Linq;
using DevExpress.Mvvm;
using SELVINIA.Common.Model;
using SELVINIA.Helpers;
using SELVINIA.Tests.AnalyzePDF;
using SELVINIA.ViewModel;
using Xunit;

namespace SELVINIA.Tests.ViewModel
{
    /// <summary>
    /// Keywords saved for a creditor correct its invoices and split rows.
    /// </summary>
    public class KeywordServiceTests : AnalyzeFiles
    {
        /// <summary>
        /// A single service built from empty Keyword, InvoiceService and SplitInvoiceRow objects,
        /// shared by every call in a test.
        /// </summary>
        private readonly KeywordService service = new KeywordService(new Keyword(), new InvoiceService(), new SplitInvoiceRow());
        private readonly Screen screen = new Screen();
        /// <summary>
        /// Not readonly because it is passed by ref; the service adds rows to it, and the tests
        /// read it afterwards.
        /// </summary>
        private FullyObservableCollection<SplitInvoiceRow> rows = new FullyObservableCollection<SplitInvoiceRow>();

        /// <summary>
        /// Fixes administration, creditor type and an empty journal description, then lets the
        /// caller set the flags and values that decide what the keyword corrects. type is "INV" for
        /// invoice lines or "ROW" for row descriptions; word may list several words separated by
        /// commas.
        /// </summary>
        private static void Save(string type, string filter, string word, Action<Keyword> set, string creditor = "1001")
        {
            var keyword = new Keyword { AdministratieCode = "T7", CreditorNumber = creditor, CreditorType = "CRED", KeywordType = type, FilterType = filter, Word = word, JournalRowDescription = "" };
            set(keyword);
            Keyword.SaveKeyword(keyword);
        }

        private readonly long invoiceID;

        // Split rows are stored with their invoice.
        public KeywordServiceTests()
        {
            // Creates an administration configuration for T7 and saves an imported invoice under
            // it; each test instance gets its own invoice.
            invoiceID = new Invoice().SaveInvoice(Common.InvoiceModelTests.Imported(new KingConfig().CreateAdminConfiguration(0, "T7").ID));
        }

        /// <summary>
        /// Starts at ledger 4000 and VAT code 1 so that corrections by keywords show as changed
        /// values.
        /// </summary>
        private Invoice NewInvoice() => new Invoice
        {
            DoNotPerformKingChecks = true, ID = invoiceID, CreditorNumber = "1001", VATNumber = "NL01", ExternalInvoiceID = "F-1", LedgerNumber = "4000", KingVATCode = "1",
            InvoiceTotal = 121m, InvoiceVATTotal = 21m, InvoiceVATTarriff = 21m, CurrencyCode = "EUR", InvoiceBookingDate = new DateTime(2026, 3, 1)
        };

        /// <summary>
        /// Invoice and lines go by ref, so the service may replace them; the invoice returned is
        /// the one left in the local after the call.
        /// </summary>
        private Invoice Correct(bool cancelChangingCreditor, params string[] lines)
        {
            var invoice = NewInvoice();
            ISplashScreenService splash = screen;
            service.CheckKeywordsForCorrections(ref invoice, ref lines, ref rows, cancelChangingCreditor, "T7", "CRED", ref splash, new FullyObservableCollection<Ledger>());
            return invoice;
        }

        /// <summary>
        /// Asks for the row keyword of creditor 1001; where nothing matches, the tests expect a
        /// result whose LedgerNumber is null.
        /// </summary>
        private string RowKeyword(string description) => service.CheckRowMatchingKeywordsForCorrections(description, "T7", "1001", "CRED").LedgerNumber;

        [Fact]
        public void SavedKeywordsCorrectAnInvoiceAndFindTheLedgerOfASplitRow()
        {
            // One invoice keyword sets ledger, VAT code and journal description together; its list
            // "huur, servicekosten" is split at the comma.
            Save("INV", "BEVAT", "huur, servicekosten", k => { k.SetLedger = true; k.LedgerNumber = "4100"; k.SetVATCode = true; k.KingVATCode = "2"; k.SetJournalRowDescription = true; k.JournalRowDescription = "Huur pand"; });
            Save("ROW", "BEVAT", "schoonmaak", k => { k.SetLedger = true; k.LedgerNumber = "4200"; });
            Save("ROW", "EXACT", "schoonmaak", k => { k.SetLedger = true; k.LedgerNumber = "4300"; });

            // Only the second line matches, "Servicekosten" against "servicekosten" with a
            // different case, and that one line is enough for all three corrections.
            var invoice = Correct(false, "Factuur maart", "Servicekosten 1e kwartaal");

            Assert.Equal(("4100", "2", "Huur pand"), (invoice.LedgerNumber, invoice.KingVATCode, invoice.JournalRowDescription));
            // The check reports a single splash state, its progress text.
            Assert.Equal(new[] { "Controleren op sleutelwoorden..." }, screen.Shown);
            // An exact keyword goes before one that contains the word.
            Assert.Equal("4300", RowKeyword("Schoonmaak kantoor"));
        }

        [Fact]
        public void AWordMatchesAsAWholeWordAPhraseAnywhereAndOnlyForItsCreditor()
        {
            Save("ROW", "BEVAT", "olie", k => { k.SetLedger = true; k.LedgerNumber = "4400"; });
            Save("ROW", "BEVAT", "1.5 liter", k => { k.SetLedger = true; k.LedgerNumber = "4500"; });
            Save("ROW", "EXACT", "diesel", k => { k.SetLedger = true; k.LedgerNumber = "4600"; }, creditor: "2002");
            Save("ROW", "OVERIG", "vet", k => { k.SetLedger = true; k.LedgerNumber = "4700"; });

            // Case does not matter: "OLIE" matches the word "olie".
            Assert.Equal("4400", RowKeyword("Motor OLIE 5W30"));
            // "olie" inside "olielijn" is not a whole word, so there is no match.
            Assert.Null(RowKeyword("olielijn"));
            // A phrase containing a space matches even when it is glued to the text around it.
            Assert.Equal("4500", RowKeyword("fles1.5 litermix"));
            // The dot in "1.5" must match a real dot, so "125 liter" does not match.
            Assert.Null(RowKeyword("fles 125 liter"));
            // The "diesel" keyword belongs to creditor 2002 and is not used for 1001.
            Assert.Null(RowKeyword("diesel"));
            // A keyword with filter type "OVERIG" does not match a row.
            Assert.Null(RowKeyword("vet"));
            Assert.Null(RowKeyword(" "));
            // A word may end in a dot, as an abbreviation does.
            Save("ROW", "BEVAT", "ca.", k => { k.SetLedger = true; k.LedgerNumber = "4800"; });
            Assert.Equal("4800", RowKeyword("ca. 20 stuks"));

            // Without lines the invoice is left as it is.
            Save("INV", "BEVAT", "olie", k => { k.SetLedger = true; k.LedgerNumber = "4400"; });
            // With an empty line array the ledger stays 4000 and no splash state is recorded.
            Assert.Equal("4000", Correct(false, new string[0]).LedgerNumber);
            Assert.Empty(screen.Shown);
        }

        [Fact]
        public void AKeywordChangesTheCreditorUnlessThatIsCancelledAndSetsTheWarehouseCreditorOnlyWithoutIt()
        {
            // This keyword asks for both a creditor change and a warehouse creditor, both taking
            // 1002.
            Save("INV", "EXACT", "Dochter BV", k => { k.SetCreditor = true; k.SetWarehouseCreditor = true; k.ExtraCreditorNumber = "1002"; k.SetJournalRowDescription = true; k.JournalRowDescription = "Via dochter"; });

            var changed = Correct(false, "Geleverd door Dochter BV");
            // The creditor becomes 1002 and the VAT number is cleared to "", but the warehouse
            // creditor stays null.
            Assert.Equal(("1002", "", null), (changed.CreditorNumber, changed.VATNumber, changed.WarehouseCreditorNumber));

            var kept = Correct(true, "Geleverd door Dochter BV");
            // With the creditor change cancelled, creditor and VAT number stay the same while the
            // journal description is still set.
            Assert.Equal(("1001", "NL01", "Via dochter"), (kept.CreditorNumber, kept.VATNumber, kept.JournalRowDescription));

            // With only SetWarehouseCreditor, ExtraCreditorNumber goes into
            // WarehouseCreditorNumber.
            Save("INV", "EXACT", "Magazijn Noord", k => { k.SetWarehouseCreditor = true; k.ExtraCreditorNumber = "1003"; });
            var warehouse = Correct(false, "Magazijn Noord");
            Assert.Equal(("1001", "1003"), (warehouse.CreditorNumber, warehouse.WarehouseCreditorNumber));
        }

        [Fact]
        public void ANewInvoiceGetsTheRowsOfTwoKeywordsAndItsCreditorsRememberedRowSavedWithIt()
        {
            // Each keyword generates a split row; "huur" matches the first line and "schoonmaak"
            // the second.
            Save("INV", "BEVAT", "huur", k => { k.GenerateSplitRow = true; k.SetLedger = true; k.LedgerNumber = "4100"; k.SetVATCode = true; k.KingVATCode = "2"; });
            Save("INV", "EXACT", "schoonmaak", k => { k.GenerateSplitRow = true; k.SetLedger = true; k.LedgerNumber = "4200"; k.SetVATCode = true; k.KingVATCode = "1"; });
            // The stored invoice is read back for its KingConfigID, so the earlier invoice goes
            // into the same administration.
            var opened = new Invoice().GetInvoiceByID(invoiceID);
            var earlier = Common.InvoiceModelTests.Imported(opened.KingConfigID.Value);
            earlier.CreditorNumber = "1001";
            long earlierID = new Invoice().SaveInvoice(earlier);
            // The earlier invoice of creditor 1001 gets one FAC row on 4900 with VAT code 1,
            // flagged to be remembered for this creditor.
            new SplitInvoiceRow().UpdateOrCreateSplitInvoice(new SplitInvoiceRow { DoNotPerformKingChecks = true, ScannedInvoiceID = earlierID, LineType = "FAC", LineLedgerNumber = "4900", LineKingVATCode = "1", RememberForThisCreditor = true, RowDescription = "" }, false, 0);

            // The analysed invoice as the check screen hands it to the service (ProcessNewInvoice):
            // with the opened invoice's ID and administration; a new invoice has no rows yet.
            var analysed = NewInvoice();
            analysed.KingConfigID = opened.KingConfigID;
            var lines = new[] { "Huur maart", "Schoonmaak kantoor" };
            ISplashScreenService splash = screen;
            // rows starts empty and is filled by the service.
            service.CheckKeywordsForCorrections(ref analysed, ref lines, ref rows, false, "T7", "CRED", ref splash, new FullyObservableCollection<Ledger>());
            // Saved as SaveChanges saves them.
            foreach (var row in rows)
                new SplitInvoiceRow().UpdateOrCreateSplitInvoice(row, false, 0);

            // The remembered row 4900 comes first, followed by one row per matching keyword in
            // line order: 4100/2 for "Huur maart" and 4200/1 for "Schoonmaak kantoor".
            Assert.Equal(new[] { "4900 1", "4100 2", "4200 1" },
                new SplitInvoiceRow().GetSplitInvoicesByInvoiceID(invoiceID, false, false, true).Select(r => $"{r.LineLedgerNumber} {r.LineKingVATCode}"));
        }

        [Fact]
        public void ASplitRowKeywordAddsItsRowOnce()
        {
            // SetLedger is not set here, yet the ledger 4100 is still used.
            Save("INV", "BEVAT", "servicekosten", k => { k.GenerateSplitRow = true; k.LedgerNumber = "4100"; k.SetVATCode = true; k.KingVATCode = "2"; });
            var invoice = NewInvoice();
            // The list starts with one FAC row built from the invoice itself: 4000 with VAT code
            // 1.
            rows.Add(new SplitInvoiceRow().AddNewSplitInvoiceRow(invoice, ref rows, false, true, "FAC"));

            var corrected = Correct(false, "Servicekosten");
            // A second run with the same line adds no second row, as the two-entry result below
            // shows.
            Correct(false, "Servicekosten");

            Assert.Equal(new[] { "4000 1", "4100 2" }, rows.Select(r => $"{r.LineLedgerNumber} {r.LineKingVATCode}"));
            // No rows are saved for the creditor, so the row is built from the invoice itself, which
            // takes the keyword's ledger and VAT code as well.
            Assert.Equal(("4100", "2"), (corrected.LedgerNumber, corrected.KingVATCode));
        }
    }
}
