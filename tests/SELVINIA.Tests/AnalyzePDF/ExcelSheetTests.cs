/*
 * Tests how MatchExcelTableData finds a sheet's header row below a block of label rows, maps its
 * columns to item-line fields, and keeps the guessed mapping per creditor and type. Also covers
 * how those lines become split invoice rows. Sheets come from the base class's Xlsx, so amounts
 * are stored as plain numbers, and the expected strings show them in Dutch format.
 */
using System.IO;
using System.Linq;
using SELVINIA.AnalyzePDF;
using SELVINIA.Common.Model;
using SELVINIA.Helpers;
using Xunit;

namespace SELVINIA.Tests.AnalyzePDF
{
    /// <summary>
    /// A supplier's Excel sheet with its item table below a header block.
    /// </summary>
    public class ExcelSheetTests : AnalyzeFiles
    {
        /// <summary>
        /// Two label rows come before the header, and the last row holds only a total in column E.
        /// The expected item lines are just A-100 and B-200, so neither the label rows nor the
        /// total row may count as items.
        /// </summary>
        private string Sheet()
        {
            return Xlsx(
                new object[] { "Factuur", "240457" },
                new object[] { "Klantnummer", "88123" },
                new object[] { "Artikel", "Omschrijving", "Aantal", "Prijs", "Totaal" },
                new object[] { "A-100", "Schroeven", 10, 0.5, 5 },
                new object[] { "B-200", "Bouten", 4, 1.25, 5 },
                new object[] { "Factuurtotaal", null, null, null, 10 });
        }

        [Fact]
        public void TheSheetGivesItsItemLinesAndColumnNames()
        {
            string sheet = Sheet();

            // 1001 and INV are the creditor and type that the guessed columns are saved under, as
            // a later test reads back.
            var lines = MatchExcelTableData.GetItemLinesfromExcel(sheet, "1001", "INV");

            // LineIDs run from 1 in sheet order, and the decimals print with a comma under the
            // nl-NL culture set by the base class.
            Assert.Equal(new[] { "1 A-100 10 0,5 5", "2 B-200 4 1,25 5" },
                lines.Select(l => $"{l.LineID} {l.SellersItemIdentification} {l.InvoicedQuantity} {l.PriceAmount} {l.LineExtensionAmount}"));
            // Column ids are zero-based positions within the header row.
            Assert.Equal(new[] { "0 Artikel", "1 Omschrijving", "2 Aantal", "3 Prijs", "4 Totaal" },
                MatchExcelTableData.GetColumnNamesfromExcel(sheet).Columns.Select(c => c.Id + " " + c.Value));
        }

        [Fact]
        public void ADescriptionAndAVatAmountColumnFillTheirOwnFields()
        {
            string sheet = Xlsx(
                new object[] { "Factuur", "240458" },
                new object[] { "Artikel", "Omschrijving", "Aantal", "Btw-bedrag", "Totaal" },
                new object[] { "A-100", "Schroeven", 10, 1.05, 5 },
                new object[] { "B-200", "Bouten", 4, 0.42, 2 });

            // The Btw-bedrag values are expected in TaxAmount, and the Omschrijving values in
            // SellersItemDescription.
            var lines = MatchExcelTableData.GetItemLinesfromExcel(sheet, "1002", "INV");

            Assert.Equal(new[] { "Schroeven 1,05 5", "Bouten 0,42 2" }, lines.Select(l => $"{l.SellersItemDescription} {l.TaxAmount} {l.LineExtensionAmount}"));
        }

        [Fact]
        public void ThreeItemLinesGiveThreeRowsWithTheirOwnAmounts()
        {
            string sheet = Xlsx(
                new object[] { "Omschrijving", "Bedrag", "BTW %" },
                new object[] { "Zeep", 50, 21 },
                new object[] { "Papier", 50, 21 },
                new object[] { "Koffie", 20, 9 });
            // Split rows belong to a saved invoice, so one is stored first under a new admin
            // configuration for T7.
            long invoiceID = new Invoice().SaveInvoice(Common.InvoiceModelTests.Imported(new KingConfig().CreateAdminConfiguration(0, "T7").ID));
            var rows = new FullyObservableCollection<SplitInvoiceRow>();

            // The invoice screen's split rows from the sheet (CheckInvoiceViewModel.GenerateSplitRowsFromExcel,
            // which names WPF types): one row per line, built from the line.
            foreach (var line in MatchExcelTableData.GetItemLinesfromExcel(sheet, "1001", "INV"))
            {
                // Whether split-row amounts include VAT is read from the saved Excel config of
                // creditor 1001. It is set again for each line because the flag is static and
                // shared.
                Invoice.VATIncluded = SplitRowConfig.GetSplitRowConfigByCreditorAndAdministratieCode("T7", "1001", "INV", "EXL").LineIncludesVAT;
                // The VAT code is looked up from the line's percentage for creditor 1001. 21
                // should give purchase code 1 and 9 should give code 2, as seeded by the base
                // class.
                var invoice = new Invoice { ID = invoiceID, JournalRowDescription = line.SellersItemDescription, KingVATCode = new SELVINIA.Common.KingDatabase().GetKingVATCodeRow(line.ItemTaxPercentage, "1001", false),
                                            InvoiceVATTarriff = line.ItemTaxPercentage, UserIsEditing = true, InvoiceTotal = line.LineExtensionAmount };
                rows.Add(new SplitInvoiceRow().AddNewSplitInvoiceRow(invoice, ref rows, true, false, "FAC", false, 0L, false, false));
            }
            // This resets the shared static flag after the loop, so later tests do not run with
            // the value the loop left.
            Invoice.VATIncluded = true;

            // The expected VAT is the amount times the rate: 50 × 21% = 10,5 and 20 × 9% = 1,8.
            Assert.Equal(new[] { "Zeep 50 10,5 1", "Papier 50 10,5 1", "Koffie 20 1,8 2" }, rows.Select(r => $"{r.RowDescription} {r.LineTotal:0.##} {r.LineVATTotal:0.##} {r.LineKingVATCode}"));
        }

        [Fact]
        public void TheColumnsGuessedForASupplierAreKeptForItsNextSheet()
        {
            // The first read guesses the columns and, as the asserts show, saves them under T7,
            // creditor 1001, type INV and source EXL.
            MatchExcelTableData.GetItemLinesfromExcel(Sheet(), "1001", "INV");

            var saved = SplitRowConfig.GetSplitRowConfigByCreditorAndAdministratieCode("T7", "1001", "INV", "EXL");
            Assert.Equal(("Artikel", "Aantal", "Prijs", "Totaal"), (saved.SupplierArticleNumber, saved.InvoiceQuantity, saved.InvoiceCost, saved.LineAmount));
            // A second read of the same sheet, with the saved mapping now present, must still give
            // the same article numbers.
            Assert.Equal(new[] { "A-100", "B-200" }, MatchExcelTableData.GetItemLinesfromExcel(Sheet(), "1001", "INV").Select(l => l.SellersItemIdentification));
        }

        [Fact]
        public void ASuppliersNextSheetReadsTheAmountsAndVatOfItsFirst()
        {
            string sheet = Xlsx(
                new object[] { "Artikel", "Omschrijving", "Aantal", "Prijs", "Bedrag", "BTW %", "BTW-bedrag" },
                new object[] { "Z-1", "Zeep", 10, 5, 50, 21, 10.5 });

            // The same sheet is read twice for creditor 5540. The first read guesses and saves the
            // columns, the second finds them saved, and both must give amount 50, rate 21 and VAT
            // 10,5.
            var reads = new[] { 1, 2 }.Select(_ => MatchExcelTableData.GetItemLinesfromExcel(sheet, "5540", "INV").Select(l => $"{l.SellersItemDescription} {l.LineExtensionAmount} {l.ItemTaxPercentage} {l.TaxAmount}").Single()).ToList();

            Assert.Equal(new[] { "Zeep 50 21 10,5", "Zeep 50 21 10,5" }, reads);
        }

        [Fact]
        public void AnUnreadableFileOrASheetWithoutATableIsReported()
        {
            // Three bytes are no zip archive, so the read must fail with an InvalidDataException
            // carrying a Dutch message.
            string notExcel = Write("lijst.xlsx", new byte[] { 1, 2, 3 });
            Assert.StartsWith("Het excelbestand bevat niet", Assert.Throws<InvalidDataException>(() => MatchExcelTableData.GetItemLinesfromExcel(notExcel, "1001", "INV")).Message);

            // A single text cell gives a readable workbook that has no header row.
            string noTable = Xlsx(new object[] { "Alleen een notitie" });
            Assert.StartsWith("Geen tabel", Assert.Throws<InvalidDataException>(() => MatchExcelTableData.GetColumnNamesfromExcel(noTable)).Message);
        }
    }
}
