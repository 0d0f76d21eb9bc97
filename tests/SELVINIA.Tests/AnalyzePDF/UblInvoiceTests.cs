/*
 * Tests the UBL helpers of Analyze on small invoices built with the base class's Ubl wrapper. They
 * cover item lines from InvoiceLine elements, creditor and debtor data from the supplier and
 * customer parties, the check that a PDF shows the invoice number, and house-number splitting.
 * Amounts are written with a point as in UBL and compared as decimals, so the Dutch thread culture
 * does not affect the checks.
 */
using System.Linq;
using SELVINIA.AnalyzePDF;
using Xunit;

namespace SELVINIA.Tests.AnalyzePDF
{
    /// <summary>
    /// A UBL invoice: its item lines, supplier and customer, and the PDF that goes with it.
    /// ProcessUBLInvoice itself names WPF message box types, which Mono cannot compile; it reads
    /// the same elements through the same helpers, and finds the creditor by the same King lookups
    /// as a PDF invoice (IBAN, KvK, VAT number).
    /// </summary>
    public class UblInvoiceTests : AnalyzeFiles
    {
        /// <summary>
        /// One fragment holds both parties and the payment account. The supplier's IBAN sits under
        /// PaymentMeans, while the customer's is a FinancialAccount inside its own party. The
        /// supplier's VAT ID is written with a space and dots.
        /// </summary>
        private const string Parties =
            "<cac:AccountingSupplierParty><cac:Party><cac:PartyName><cbc:Name>Leverancier BV</cbc:Name></cac:PartyName>"
            + "<cac:PostalAddress><cbc:StreetName>Lange Nieuwstraat 12 A</cbc:StreetName><cbc:CityName>Utrecht</cbc:CityName><cbc:PostalZone>3512 PA</cbc:PostalZone><cac:Country><cbc:IdentificationCode>NL</cbc:IdentificationCode></cac:Country></cac:PostalAddress>"
            + "<cac:PartyTaxScheme><cbc:CompanyID>NL 1234.56.789.B01</cbc:CompanyID></cac:PartyTaxScheme><cac:PartyLegalEntity><cbc:CompanyID>12345678</cbc:CompanyID></cac:PartyLegalEntity>"
            + "<cac:Contact><cbc:Name>J. Jansen</cbc:Name></cac:Contact></cac:Party></cac:AccountingSupplierParty>"
            + "<cac:AccountingCustomerParty><cac:Party><cac:PartyName><cbc:Name>Klant BV</cbc:Name></cac:PartyName><cac:FinancialAccount><cbc:ID>NL02RABO0123456789</cbc:ID></cac:FinancialAccount>"
            + "<cac:Contact><cbc:Name>Klant BV</cbc:Name></cac:Contact></cac:Party></cac:AccountingCustomerParty>"
            + "<cac:PaymentMeans><cac:PayeeFinancialAccount><cbc:ID>NL91ABNA0417164300</cbc:ID></cac:PayeeFinancialAccount></cac:PaymentMeans>";

        [Fact]
        public void EachInvoiceLineBecomesAnItemLine()
        {
            // {0} is filled with the line ID through string.Format, so the same line serves for
            // IDs 1 and 2 and for the non-numeric A1.
            string line = "<cac:InvoiceLine><cbc:ID>{0}</cbc:ID><cbc:InvoicedQuantity unitCode=\"C62\">3</cbc:InvoicedQuantity><cbc:LineExtensionAmount currencyID=\"EUR\">37.50</cbc:LineExtensionAmount>"
                + "<cac:TaxTotal><cbc:TaxAmount>7.88</cbc:TaxAmount><cac:TaxSubtotal><cbc:TaxableAmount>37.50</cbc:TaxableAmount><cbc:TaxAmount>7.88</cbc:TaxAmount><cac:TaxCategory><cbc:Percent>21</cbc:Percent></cac:TaxCategory></cac:TaxSubtotal></cac:TaxTotal>"
                + "<cac:Item><cbc:Description>Schroeven 4x40</cbc:Description><cbc:Name>Schroeven</cbc:Name><cac:BuyersItemIdentification><cbc:ID>ART-1</cbc:ID></cac:BuyersItemIdentification>"
                + "<cac:SellersItemIdentification><cbc:ID>S-100</cbc:ID></cac:SellersItemIdentification></cac:Item><cac:Price><cbc:PriceAmount>12.50</cbc:PriceAmount></cac:Price></cac:InvoiceLine>";

            var lines = Analyze.GetItemLinesFromUBL(Ubl("<cbc:ID>240457</cbc:ID>" + string.Format(line, 1) + string.Format(line, 2)));

            Assert.Equal(new[] { 1, 2 }, lines.Select(l => l.LineID));
            // The schema allows a line ID that is no number; the line is still read.
            Assert.Equal(new[] { 0 }, Analyze.GetItemLinesFromUBL(Ubl(string.Format(line, "A1"))).Select(l => l.LineID));
            var first = lines[0];
            // Quantity 3 at 12.50 gives the line amount 37.50. 7.88 is 21% of 37.50 (7.875)
            // rounded to cents.
            Assert.Equal((3m, 12.50m, 37.50m), (first.InvoicedQuantity, first.PriceAmount, first.LineExtensionAmount));
            Assert.Equal((21m, 37.50m, 7.88m), (first.ItemTaxPercentage, first.TaxableAmount, first.TaxAmount));
            // Name and Description are read into separate fields, and the buyer's and seller's
            // item IDs each come from their own element.
            Assert.Equal(("Schroeven", "Schroeven 4x40", "S-100", "ART-1"), (first.SellersItemName, first.SellersItemDescription, first.SellersItemIdentification, first.BuyersItemIdentification));
        }

        [Fact]
        public void TheSupplierAndTheCustomerBecomeRelations()
        {
            string ubl = Ubl("<cbc:ID>240457</cbc:ID>" + Parties);

            var creditor = Analyze.ProcessUBLInvoiceCreditorInformation(ubl);
            // The VAT number comes back without its space and dots, and the contact fills
            // CompanyName2.
            Assert.Equal(("Leverancier BV", "J. Jansen", "12345678", "NL123456789B01", "NL91ABNA0417164300"), (creditor.CompanyName, creditor.CompanyName2, creditor.KvKNumber, creditor.VATNumber, creditor.IBANNumber));
            // The street splits at the first word with a digit, so both 12 and A go to the house
            // number. The city comes back upper-cased.
            Assert.Equal(("Lange Nieuwstraat", "12 A", "3512 PA", "UTRECHT", "NL"), (creditor.StreetName, creditor.HouseNumber, creditor.PostalCode, creditor.City, creditor.CountryCode));

            // The customer's own account; a contact equal to the name is dropped; no address is no error.
            var debtor = Analyze.ProcessUBLInvoiceDebtorInformation(ubl);
            // Missing fields come back as empty strings, not null.
            Assert.Equal(("Klant BV", "", "NL02RABO0123456789", "", ""), (debtor.CompanyName, debtor.CompanyName2, debtor.IBANNumber, debtor.StreetName, debtor.City));
        }

        [Theory]
        [InlineData("240457", true)]
        [InlineData("AS 240457", true)]
        [InlineData("240458", false)]
        public void ThePdfOfAUblInvoiceMustShowItsNumber(string number, bool valid)
        {
            // The page shows 240457. A prefixed AS 240457 must still pass, while 240458 must not.
            string pdf = Pdf(new[] { "Leverancier BV", "Factuurnummer: 240457", "Totaal 121,00" });

            // ValidatePDF is expected to return the PDF's path when the number is found and an
            // empty string otherwise.
            Assert.Equal(valid ? pdf : "", Analyze.ValidatePDF(pdf, number, Config()));
        }

        [Theory]
        [InlineData("Hoofdstraat 12", "12")]
        [InlineData("Postbus", "")]
        public void TheHouseNumberRunsFromTheFirstWordWithADigitToTheEnd(string street, string number)
        {
            // Hoofdstraat 12 gives 12. Postbus has no word with a digit, so it gives an empty
            // string.
            Assert.Equal(number, Analyze.ExtractHouseNumber(street));
        }
    }
}
