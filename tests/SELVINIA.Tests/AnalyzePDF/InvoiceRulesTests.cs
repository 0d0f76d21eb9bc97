/*
 * Drives Analyze.ProcessInvoice, CheckExternalIDRedirect and CheckInvoiceRules and pins the rules
 * for picking the total, the invoice date, the VAT rate and amount, the credit-note sign, the
 * customer-number redirect and the invoice-number style. Each input is a one-page PDF built from
 * pipe-separated lines. Each data row pairs the input lines with the value the rule must give.
 */
using System;
using System.Linq;
using SELVINIA.AnalyzePDF;
using SELVINIA.Common.Model;
using SELVINIA.DAL;
using SELVINIA.Helpers;
using Xunit;
using static SELVINIA.Enums.Enums;

namespace SELVINIA.Tests.AnalyzePDF
{
    /// <summary>
    /// The rules a PDF invoice is read by: amounts, dates, VAT, credit notes and redirects.
    /// </summary>
    public class InvoiceRulesTests : AnalyzeFiles
    {
        // The first line of a page is never searched for a date, so each test page starts with a name.
        private Invoice Read(string lines)
        {
            // A new config is made for each read because ProcessInvoice takes it by ref.
            var config = Config();
            return Analyze.ProcessInvoice(Pdf(new[] { "Leverancier BV" }.Concat(lines.Split('|')).ToArray()), ref config, ImportProcessType.ImportInvoice,
                new FullyObservableCollection<JournalRow>(), null, null);
        }

        [Theory]
        [InlineData("Totaal 1.210,00", 1210.00)]
        [InlineData("Totaal EUR 1,210.00", 1210.00)]
        [InlineData("Subtotaal 2.000,00|Totaal 1.210,00|Te betalen 1.210,00", 1210.00)]
        [InlineData("Totaal 45,50-", -45.50)]
        [InlineData("Creditnota|Totaal 100,00|Totaal 40,00", -100.00)]
        public void TheTotalIsTheLargestAmountOnATotalLine(string lines, double total)
        {
            // 2.000,00 is on a Subtotaal line, so 1.210,00 is expected. A trailing minus gives
            // -45,50. After Creditnota, the larger total 100,00 is taken and made negative.
            Assert.Equal((decimal)total, Read(lines).InvoiceTotal);
        }

        [Theory]
        [InlineData("Factuurdatum: 15-03-2024", "2024-03-15")]
        [InlineData("Datum 3 maart 2024", "2024-03-03")]
        [InlineData("Datum 15 februari 2024", "2024-02-15")]
        [InlineData("Vervaldatum 14-04-2024|Factuurdatum 15-03-2024", "2024-03-15")]
        [InlineData("Factuurdatum 01-01-2099|Datum 02-02-2024", "2024-02-02")]
        [InlineData("Afgedrukt 2024-03-20", "2024-03-20")]
        public void TheInvoiceDateIsTheFirstLabelledDateThatIsNoDueDateNorInTheFuture(string lines, string date)
        {
            // A due date is skipped even when it comes first. 01-01-2099 lies in the future, so
            // the next date is used. Month names are read in Dutch, and yyyy-MM-dd is accepted
            // too.
            Assert.Equal(DateTime.Parse(date, System.Globalization.CultureInfo.InvariantCulture), Read(lines).InvoiceDate);
        }

        [Theory]
        [InlineData("BTW 21,00|Totaal 121,00", 21, 21.00, "1")]
        [InlineData("BTW 9,00|Totaal 109,00", 9, 9.00, "2")]
        // A supplier rounding per line is allowed a hundredth of a percent.
        [InlineData("Subtotaal 10.000,00|BTW 2.100,50|Totaal 12.100,50", 21, 2100.50, "1")]
        public void TheVatIsTheAmountThatFitsTheTotalAtTheHighOrLowRate(string lines, int rate, double vat, string code)
        {
            var invoice = Read(lines);

            // 21,00 on 121,00 fits 21% because 100 × 21% = 21. In the third row, 2.100,50 on
            // 10.000,00 is 21,005%, within the allowed margin. Codes 1 and 2 are the seeded
            // purchase codes for the high and low rates.
            Assert.Equal(((decimal)rate, (decimal)vat, code), (invoice.InvoiceVATTarriff, invoice.InvoiceVATTotal, invoice.KingVATCode));
        }

        [Theory]
        [InlineData("Creditnota", -50.00)]
        [InlineData("Gutschrift", -50.00)]
        [InlineData("Credit card betaling", 50.00)]
        [InlineData("Creditnota's worden binnen dertig dagen na ontvangst verrekend", 50.00)]
        public void ACreditNoteIsAShortLineNamingItAndMakesTheAmountsNegative(string line, double total)
        {
            // Creditnota and the German Gutschrift flip the sign. A card-payment line and a long
            // sentence that starts with Creditnota's leave 50,00 positive.
            Assert.Equal((decimal)total, Read(line + "|Totaal 50,00").InvoiceTotal);
        }

        [Fact]
        public void ACreditNoteFindsItsVatAmongTheNegativeAmounts()
        {
            var invoice = Read("Creditnota|BTW 21,00|Totaal 121,00");

            // With the amounts negated, the VAT search must still find 21% as -21,00 on -121,00.
            Assert.Equal((-121.00m, -21.00m, 21m), (invoice.InvoiceTotal, invoice.InvoiceVATTotal, invoice.InvoiceVATTarriff));
        }

        [Fact]
        public void ARedirectGivesTheCustomerNumberTheCreditorKnowsUsBy()
        {
            Creditor(1, "1001", iban: "NL91ABNA0417164300");
            ScanDataRedirectDAL.SaveRedirect(new ScanDataRedirectDAL { NewExternalCustomerID = "K-77" }, "1001", "T7");

            // The creditor is found through the IBAN on the page, and the saved redirect then
            // replaces the printed customer number 88123.
            Assert.Equal("K-77", Read("IBAN NL91ABNA0417164300|Klantnummer: 88123|Totaal 50,00").ExternalCustomerID);

            // "0", and any number of the miscellaneous creditor, redirect nothing.
            ScanDataRedirectDAL.SaveRedirect(new ScanDataRedirectDAL { NewExternalCustomerID = "0" }, "1001", "T7");
            // A redirect of "0" gives an empty string, not "0".
            Assert.Equal("", Analyze.CheckExternalIDRedirect("1001", "T7"));
            ScanDataRedirectDAL.SaveRedirect(new ScanDataRedirectDAL { NewExternalCustomerID = "K-78" }, "9999", "T7");
            // SetMiscCreditor is changed on the shared static configuration after a redirect for
            // 9999 was saved. The check must still return nothing for it.
            Analyze.KingConfiguration.SetMiscCreditor = "9999";
            Assert.Equal("", Analyze.CheckExternalIDRedirect("9999", "T7"));
        }

        [Theory]
        [InlineData("INV10450", "Vorige factuur INV10398|Factuur INV10463|Referentie INV10452", "INV10452")]
        [InlineData("10450", "Vorige factuur 10398 van 12-02-2024|Factuur 10463 of 10452", "10452")]
        [InlineData("AB 12 34", "Nummer AB 55 66 x", "AB 55 66")]
        public void TheSuppliersInvoiceNumberStyleTakesTheNearestNumberAtOrAboveItsExample(string style, string lines, string number)
        {
            // The shared static configuration is reset to Config's values, so the change to
            // SetMiscCreditor made in another test does not carry over.
            Analyze.KingConfiguration = Config();
            var invoice = new Invoice { CreditorNumber = "1001", ExternalInvoiceID = "", ExternalCustomerID = "", VATNumber = "" };

            // For INV10450 the candidates are 10398, 10463 and 10452. 10398 is below the example,
            // and 10452 is nearer than 10463, so INV10452 is expected. A number followed by a date
            // is handled the same way, and a spaced style keeps its spaces.
            Assert.Equal(number, Analyze.CheckInvoiceRules(invoice, lines.Split('|'), "NL001122334B01", new ScanDataRedirect { InvoiceNumberStyle = style }));
        }
    }
}
