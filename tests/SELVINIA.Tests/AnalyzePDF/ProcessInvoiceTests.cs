/*
 * Runs Analyze.ProcessInvoice end to end on generated PDFs and checks the whole prefilled invoice.
 * That covers the creditor or debtor found in the seeded King tables and how it was matched, the
 * header fields, the total and its sign, and the VAT rows or single VAT rate with their King
 * codes. Purchase tests add creditors through the base class's Creditor helper, while sales tests
 * insert a debtor row directly.
 */
using System.Linq;
using SELVINIA.AnalyzePDF;
using SELVINIA.Common.Model;
using SELVINIA.Helpers;
using Xunit;
using static SELVINIA.Enums.Enums;

namespace SELVINIA.Tests.AnalyzePDF
{
    /// <summary>
    /// A PDF invoice read into a prefilled invoice, as the program does when an invoice is opened.
    /// </summary>
    public class ProcessInvoiceTests : AnalyzeFiles
    {
        private Invoice Read(string pdf, ImportProcessType process = ImportProcessType.ImportInvoice)
        {
            // A new config is made for each read because it is passed by ref.
            var config = Config();
            return Analyze.ProcessInvoice(pdf, ref config, process, new FullyObservableCollection<JournalRow>(), null, null);
        }

        [Fact]
        public void APurchaseInvoiceIsReadWithItsCreditorFoundByIban()
        {
            Creditor(1, "1001", iban: "NL91ABNA0417164300");

            // The page prints the IBAN in groups of four with spaces, while the stored IBAN has
            // none, and the creditor is still expected to be found by it.
            var invoice = Read(Pdf(new[] { "Leverancier BV", "IBAN NL91 ABNA 0417 1643 00", "Factuurnummer: 240457", "Klantnummer: 88123", "Factuurdatum: 15-03-2024",
                "Schroeven 100,00", "Bouten 50,00", "BTW 21% over 100,00 21,00", "BTW 9% over 50,00 4,50", "Totaal te betalen 175,50" }));

            Assert.Equal("1001", invoice.CreditorNumber);
            Assert.Equal((int)MatchNumberType.IBAN, invoice.MatchNumberType);
            Assert.Equal("240457", invoice.ExternalInvoiceID);
            Assert.Equal("88123", invoice.ExternalCustomerID);
            Assert.Equal(new System.DateTime(2024, 3, 15), invoice.InvoiceDate);
            // 175,50 is 100 + 50 + 21 + 4,50.
            Assert.Equal(175.50m, invoice.InvoiceTotal);
            Assert.Equal("EUR", invoice.CurrencyCode);
            // Two rates: one VAT row each, with the purchase VAT code of its rate.
            Assert.Equal(new[] { "100,00 21,00 21,00 1", "50,00 9,00 4,50 2" },
                invoice.FoundInvoiceVATRows.Select(r => $"{r.InvoiceLineTotal:N2} {r.InvoiceVATTarriff:N2} {r.InvoiceVATTotal:N2} {r.KingVATCode}"));

            // Rows tried with a third amount that do not add up to the total are not kept beside
            // the rows that fit.
            invoice = Read(Pdf(new[] { "Leverancier BV", "Factuurnummer: 240457", "Factuurdatum: 15-03-2024", "Schroeven 100,00", "Bouten 50,00",
                "Subtotaal 150,00", "BTW 21% over 100,00 21,00", "BTW 9% over 50,00 4,50", "Vracht 10,00", "Bedrag 185,50", "Totaal te betalen 200,00" }));
            // Here the page has 150 + 25,50 + 10 freight = 185,50 as well as 200,00 on a total
            // line. The expected rows are still only the two rate rows of the first invoice.
            Assert.Equal(new[] { "100,00 21,00 21,00 1", "50,00 9,00 4,50 2" },
                invoice.FoundInvoiceVATRows.Select(r => $"{r.InvoiceLineTotal:N2} {r.InvoiceVATTarriff:N2} {r.InvoiceVATTotal:N2} {r.KingVATCode}"));
        }

        [Theory]
        [InlineData("KvK 12345678", MatchNumberType.Kvk)]
        [InlineData("BTW-nummer NL1234.56.789.B01", MatchNumberType.Btw)]
        public void WithoutAKnownIbanTheCreditorIsFoundByKvkOrVatNumber(string line, MatchNumberType matchedBy)
        {
            // The stored IBAN is not on the page, so the match must come from KvK or the VAT
            // number. The dotted VAT number on the page must match the stored NL123456789B01.
            Creditor(1, "1001", iban: "NL91ABNA0417164300", kvk: "12345678", vat: "NL123456789B01", vatcode: 1);

            var invoice = Read(Pdf(new[] { "Leverancier BV", line, "Factuurnummer: 240457", "Factuurdatum: 15-03-2024", "BTW 21,00", "Totaal 121,00" }));

            Assert.Equal("1001", invoice.CreditorNumber);
            Assert.Equal((int)matchedBy, invoice.MatchNumberType);
            // 21,00 on 121,00 is 21%, which maps to the seeded purchase code 1.
            Assert.Equal((21m, 21m, "1"), (invoice.InvoiceVATTarriff, invoice.InvoiceVATTotal, invoice.KingVATCode));
        }

        [Fact]
        public void ACreditNoteToACustomerIsRecognisedAndItsDebtorFound()
        {
            // The debtor goes straight into the debtor view with ledger account 8000, because the
            // base class has only a creditor helper.
            KingTestDatabase.Execute("INSERT INTO KingSystem.vwKMBDebStam (NawGidje, NawFilNummer, VAdrNaam1, FinGegTegenRekening, FinGegValCode) VALUES (5, '20045', 'Klant BV', '8000', 'EUR')");

            var invoice = Read(Pdf(new[] { "Eigen Bedrijf BV", "Creditnota", "Debiteurnummer 20045", "Factuurnummer: 240458", "Datum 15-03-2024", "Totaal 60,50" }),
                ImportProcessType.ImportSalesInvoice);

            // For a sales import, the debtor's number and name are expected in CreditorNumber and
            // CustomerName, and its ledger account in LedgerNumber.
            Assert.Equal(("20045", "Klant BV", "8000"), (invoice.CreditorNumber, invoice.CustomerName, invoice.LedgerNumber));
            // Creditnota on the page turns the printed 60,50 negative.
            Assert.Equal(-60.50m, invoice.InvoiceTotal);
            Assert.Equal("240458", invoice.ExternalInvoiceID);
        }

        [Fact]
        public void ASalesInvoiceGetsItsVatByTheDebtorsDefaultCode()
        {
            // FinGegBTWCode 3 is the seeded sales code at 21%.
            KingTestDatabase.Execute("INSERT INTO KingSystem.vwKMBDebStam (NawGidje, NawFilNummer, VAdrNaam1, FinGegBTWCode, FinGegValCode) VALUES (5, '20045', 'Klant BV', 3, 'EUR')");

            var invoice = Read(Pdf(new[] { "Eigen Bedrijf BV", "Debiteurnummer 20045", "Factuurnummer: 240459", "Datum 15-03-2024", "BTW 21% over 100,00 21,00", "Totaal 121,00" }),
                ImportProcessType.ImportSalesInvoice);

            // The expected code is the debtor's sales code 3, not purchase code 1, and the VAT
            // code must not be flagged as uncertain.
            Assert.Equal(("20045", 21m, 21m, "3", false), (invoice.CreditorNumber, invoice.InvoiceVATTarriff, invoice.InvoiceVATTotal, invoice.KingVATCode, invoice.NotSureAboutVATCode));
        }
    }
}
