/*
 * Puts warehouse receipts for creditor 1001 into the accounting tables through KingRows, fills the
 * ProcessWarehouseReceipt singleton as the invoice screen does, and loads
 * WarehouseReceiptMatchingViewModel against an Excel sheet built by the AnalyzeFiles base. Screen
 * adds the same item handler the view uses, so ticking WorkWithThisReceipt moves rows between the
 * result and working collections through MatchWarehouseReceipt.ManageCollections. Tests then read
 * the working rows as text, save the column mapping, hand the match back through
 * WarehouseReceiptMatchingResult and book it as split rows for a saved invoice. Open always runs
 * before Screen, so the loaded view model finds the receipts and file locations in the singleton.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SELVINIA.Common;
using SELVINIA.Common.Model;
using SELVINIA.Common.Singletons;
using SELVINIA.Helpers;
using SELVINIA.MatchWarehouse;
using SELVINIA.Tests.AnalyzePDF;
using SELVINIA.Tests.King;
using SELVINIA.ViewModel;
using Xunit;
using static SELVINIA.Enums.Enums;

namespace SELVINIA.Tests.ViewModel
{
    /// <summary>
    /// Matching an invoice's Excel sheet with its creditor's warehouse receipts in King.
    /// </summary>
    public class WarehouseReceiptMatchingTests : AnalyzeFiles
    {
        /// <summary>
        /// The receipt number also serves as the header and address Gid; the address row ties the
        /// receipt to creditor 1001, and each line gets a number from 1, an own code made by
        /// prefixing "K", a purchase price of 1 per 1 and revenue group 4.
        /// </summary>
        private static void Receipt(int number, params (string article, decimal quantity)[] rows)
        {
            KingRows.Add("tabMagazijnOntvangstHistKop", "MohkGid, MohkNummer, MohkOntvangstDatum, MohkFactuurnummer, MohkPakbonnummerLeverancier, MohkValCode",
                number, number, new DateTime(2026, 3, 3), $"F{number}", $"P-{number}", "EUR");
            KingRows.Add("tabMagazijnOntvangstHistAdres", "MohaGid, MohaMohkGid, MohaNawFilNummer", number, number, "1001");
            for (int i = 0; i < rows.Length; i++)
                KingRows.Add("tabMagazijnOntvangstHistRegel", "MohrMohkGid, MohrRegelnr, MohrArtCode, MohrArtCodeBijLeverancier, MohrAantal, MohrInkoopprijs, MohrInkoopprijsPer, MohrOpbrGrpNummer",
                    number, i + 1, "K" + rows[i].article, rows[i].article, rows[i].quantity, 1m, 1, 4);
        }

        /// <summary>
        /// Worked numbers: A-100 is 8 at 1.5 with a net price of 1.25 and C-300 is 1 at 2; the
        /// total 12 equals the net sum 8 × 1.25 + 1 × 2.
        /// </summary>
        private string Sheet() => Xlsx(
            new object[] { "Factuur", "240457" },
            new object[] { "Klantnummer", "88123" },
            new object[] { "Artikel", "Omschrijving", "Aantal", "Prijs", "Netto" },
            new object[] { "A-100", "Bouten", 8, 1.5, 1.25 },
            new object[] { "C-300", "Moeren", 1, 2, 2 },
            new object[] { "Factuurtotaal", null, null, null, 12 });

        public WarehouseReceiptMatchingTests()
        {
            KingConfigSingleton.Instance.WarehouseReceiptMonths = 12;
            // With quantities not entered by the user, invoiced quantities are filled in from the
            // invoice or the receipt.
            KingConfigSingleton.Instance.WarehouseEnterQuantities = false;
            // A-100 is on 501 twice, 6 and 4, so the invoiced 8 has to be spread over two rows.
            Receipt(501, ("A-100", 6m), ("A-100", 4m), ("B-200", 2m));
            Receipt(502, ("C-300", 1m));
        }

        /// <summary>
        /// What the invoice screen does before it opens the matching screen (CheckInvoiceViewModel.WarehouseActions).
        /// </summary>
        private static void Open(string ubl, string excel, long invoiceID = 0)
        {
            var ledgers = KingDatabase.GetBuyingLedgers(KingTestDatabase.ConnectionString);
            // Receipts of creditor 1001 are loaded for interim account 1600 from the tables filled
            // in the constructor.
            ProcessWarehouseReceipt.Instance.WarehouseReceipts = new KingDatabase().GetWareHouseReceipts("1001", "1600", ledgers, KingTestDatabase.ConnectionString, new List<string>());
            ProcessWarehouseReceipt.Instance.ScannedInvoiceID = invoiceID;
            ProcessWarehouseReceipt.Instance.CreditorNumber = "1001";
            ProcessWarehouseReceipt.Instance.UBLLocation = ubl;
            ProcessWarehouseReceipt.Instance.ExcelLocation = excel;
            ProcessWarehouseReceipt.Instance.InvoiceCostBookingDate = DateTime.MinValue;
            ProcessWarehouseReceipt.Instance.PriceDecimals = 2;
        }

        /// <summary>
        /// The view model with the view's handler (WarehouseReceiptMatching.xaml.cs), loaded.
        /// </summary>
        private static WarehouseReceiptMatchingViewModel Screen()
        {
            // As the program's matching screen (CreateNewMatchingScreen) hands it in.
            WarehouseReceiptMatchingViewModel.FindBestMatchingWarehouseReceipt = Factuur2King20.MatchWarehouseReceipt.FindBestMatchingWarehouseReceipt;
            // Matches are found through the static delegate set just above; without it the view
            // model has no matcher.
            var screen = new WarehouseReceiptMatchingViewModel();
            int previous = 0;
            screen.ReceiptResultCollection.ItemPropertyChanged += (sender, e) =>
            {
                var results = (FullyObservableCollection<WarehouseReceiptResult>)sender;
                // Only changes to WorkWithThisReceipt are of interest.
                if (e.PropertyName != "WorkWithThisReceipt")
                    return;
                // Collections are rebuilt only when the number of chosen receipts changed;
                // previous lives in the closure, one per screen, and both collections are passed
                // by ref, so ManageCollections may replace them.
                if (results.Count(x => x.WorkWithThisReceipt) != previous)
                    MatchWarehouseReceipt.ManageCollections(ref screen.WarehouseReceiptResultCollection, ref screen.WarehouseReceiptWorkingCollection, screen.Enabled);
                previous = results.Count(x => x.WorkWithThisReceipt);
            };
            screen.LoadedCommand_Execute();
            return screen;
        }

        /// <summary>
        /// A row not on any receipt has an empty ID, which gives the double space; prices are
        /// formatted with the current culture, and the expected texts use a decimal comma.
        /// </summary>
        private static string Rows(WarehouseReceiptMatchingViewModel screen) =>
            string.Join(" | ", screen.ReceiptWorkingCollection.Select(r => $"{r.WareHouseReceiptID} {r.ItemCodeWithSupplier} {r.InvoicedStock:0.##} {r.InvoicedPrice:0.##}"));

        [Fact]
        public void TheReceiptsOfTheInvoiceAreMatchedChosenAndTheColumnMappingSaved()
        {
            Open(Ubl(""), Sheet());
            var screen = Screen();

            // A match found, the GEENMATCH receipt is dropped.
            Assert.Equal(new[] { "501 2 2 True", "502 1 1 False" },
                screen.ReceiptResultCollection.Select(r => $"{r.ReceiptNumber} {r.FoundMatches} {r.MissingMatches} {r.WorkWithThisReceipt}"));
            // Receipt 501 is chosen; in the rows below, the invoiced 8 fills 6 on the first A-100
            // row and the remaining 2 on the second, B-200 gets 0, and C-300 is added without a
            // receipt at 1 and 2.
            Assert.Equal("501", screen.SelectedWarehouseReceipt.ReceiptNumber);
            // The 8 invoiced fill the rows of the article in order; the other article is not invoiced;
            // the invoice's article that is not on the receipt is added to it.
            Assert.Equal("501 A-100 6 1,5 | 501 A-100 2 1,5 | 501 B-200 0 0 |  C-300 1 2", Rows(screen));
            // The header is built from the receipt's number, receipt date, packing slip and
            // invoice reference.
            Assert.Equal("Ontvangst 501 van 03-03-2026, pakbon P-501, referentie F501", screen.GenerateWarehouseReceiptHeader("501"));

            screen.ReceiptResultCollection.Single(r => r.ReceiptNumber == "502").WorkWithThisReceipt = true;
            // Ticking 502 through the handler puts its C-300 row in the working rows; the rows end
            // with A-100's 8 on no receipt.
            Assert.EndsWith("| 502 C-300 1 2 |  A-100 8 1,5", Rows(screen));

            // The mapping panel shows the columns the sheet was read with; the user takes the net price.
            Assert.Equal(new[] { "", "Artikel", "Omschrijving", "Aantal", "Prijs", "Netto" }, screen.SplitRowColumns.Select(c => c.Value));
            // The guessed columns are zero-based positions in the sheet: article 0, quantity 2,
            // price 3 ("Prijs").
            Assert.Equal(("0", "2", "3"), (screen.SplitRowConfig_SupplierArticleNumber, screen.SplitRowConfig_InvoiceQuantity, screen.SplitRowConfig_InvoiceCost));
            // Column 4 is "Netto"; after saving, the sheet is read again and the load repeated, so
            // the new column is used.
            screen.SplitRowConfig_InvoiceCost = "4";
            screen.SaveSplitRowConfigCommand_Execute();
            screen.LoadExcelSheetData();
            screen.LoadedCommand_Execute();

            // The mapping is stored per administration and creditor under the keys "WAR" and
            // "EXL".
            Assert.Equal("4", SplitRowConfig.GetSplitRowConfigByCreditorAndAdministratieCode("T7", "1001", "WAR", "EXL").InvoiceCost);
            // After the reload, every price taken from the sheet is the net 1.25 instead of 1.5,
            // while C-300 stays at 2.
            Assert.Equal("501 A-100 6 1,25 | 501 A-100 2 1,25 | 501 B-200 0 0 |  C-300 1 2 | 502 C-300 1 2 |  A-100 8 1,25", Rows(screen));
        }

        [Fact]
        public void TheChosenReceiptComesBackAsTheSplitRowsTheInvoiceScreenBooksWhenTheWindowCloses()
        {
            // Revenue group 4 books its price differences on 8400; receipts arrive on interim account 1600.
            KingRows.Ledger(84, "8400", "Prijsverschillen");
            // Revenue group 4, the group every receipt line carries, is linked to ledger Gid 84,
            // the 8400 account.
            KingRows.Add("tabOpbrengstGroep", "OpbrGrpGId, OpbrGrpNummer", 4, 4);
            KingRows.Add("tabOpbrengstGroepSoort", "GrpSoortGrpGId, GrpSoortRksGID, GrpSoortParSoort", 4, 84, 90);
            KingConfigSingleton.Instance.WarehouseReceiptSettings = new WarehouseReceiptSetting { PurchasesLedgerNumber = "1600" };
            // The invoice: 12,00 with 1,08 VAT at 9 %.
            var invoice = Common.InvoiceModelTests.Imported(new KingConfig().CreateAdminConfiguration(0, "T7").ID);
            (invoice.InvoiceTotal, invoice.InvoiceVATTarriff, invoice.InvoiceVATTotal) = (13.08m, 9m, 1.08m);
            long invoiceID = new Invoice().SaveInvoice(invoice);
            Open(Ubl(""), Sheet(), invoiceID);
            var screen = Screen();
            // Emptied first, so that only this hand-back is read.
            WarehouseReceiptMatchingResult.Instance.SplitInvoiceCollection.Clear();

            // The window's Closing (CreateNewMatchingScreen); then the invoice screen reads the
            // result (CheckInvoiceViewModel.WarehouseActions) and saves each row for the invoice (ProcessWarehouseReceiptMatch).
            screen.HandBackMatch();
            // Each returned row gets the invoice ID and is saved. Worked numbers: MAGFAC 12 is the
            // invoice amount, MAGTUS 8 is the 8 received at buying price 1, and MAGGRP 4 is 8 ×
            // (1.5 − 1) on 8400, so 8 + 4 = 12.
            var booked = WarehouseReceiptMatchingResult.Instance.SplitInvoiceCollection.Select(r => { r.ScannedInvoiceID = invoiceID; return r.CreateSplitInvoiceRow(r); }).ToList();

            // 501's invoiced 8 at 1,50 against its buying price 1; the sheet's C-300 is on no chosen receipt.
            Assert.Equal(new[] { "MAGFAC 1600 12", "MAGTUS 1600 8 F501 Ontvangst 501 van 03-03-2026, pakbon P-501, referentie F501", "MAGGRP 8400 4 F501 Prijsverschil" },
                new SplitInvoiceRow().GetSplitInvoicesByInvoiceID(invoiceID, false, false, true).Select(r => $"{r.LineType} {r.LineLedgerNumber} {r.LineTotal:0.##} {r.LineInvoiceReference} {r.RowDescription}".Trim()));
            // The invoice screen's totals: the invoice's warehouse rows against the receipt's (WarehouseTotalsAreEqual).
            Assert.Equal(booked.Where(r => r.LineType == "MAGFAC").Sum(r => r.LineTotal), booked.Where(r => r.LineType != "MAGFAC").Sum(r => r.LineTotal));
            // The invoice row carries the invoice's VAT: the purchase code of 9 %.
            var magfac = booked.Single(r => r.LineType == "MAGFAC");
            // The invoice row takes VAT code "2" for 9 %, and 12 + 1.08 gives the invoice total
            // 13.08.
            Assert.Equal(("2", 9m, 13.08m), (magfac.LineKingVATCode, magfac.LineVATTarriff, magfac.LineTotal + magfac.LineVATTotal));
            // Booking records 501 as processed for this invoice.
            Assert.Equal(new[] { "501" }, ProcessedWarehouseReceipt.GetProcessedWarehouseReceiptNumbersByScannedInvoiceID(invoiceID));
        }

        [Fact]
        public void ASheetIsReadWithTheGuessedColumnsAgainInALaterSession()
        {
            string sheet = Sheet();
            Open(Ubl(""), sheet);
            Screen();
            // The same sheet file is opened again in a new screen; the expected rows are those of
            // the first session.
            Open(Ubl(""), sheet);

            Assert.Equal("501 A-100 6 1,5 | 501 A-100 2 1,5 | 501 B-200 0 0 |  C-300 1 2", Rows(Screen()));
        }

        [Fact]
        public void WithoutInvoiceLinesNoReceiptIsChosenAndEveryRowCountsAsInvoicedAsReceived()
        {
            // Without UBL or Excel there are no invoice lines to match.
            Open(null, null);
            var screen = Screen();

            Assert.Equal("GEENMATCH", screen.SelectedWarehouseReceipt.ReceiptNumber);
            Assert.Empty(screen.ReceiptWorkingCollection);
            // The placeholder receipt GEENMATCH gets a fixed header.
            Assert.Equal("Geen ontvangst", screen.GenerateWarehouseReceiptHeader("GEENMATCH"));

            screen.ReceiptResultCollection.Single(r => r.ReceiptNumber == "502").WorkWithThisReceipt = true;
            // With no invoice lines, C-300 counts as invoiced as received: quantity 1 at the
            // buying price 1.
            Assert.Equal("502 C-300 1 1", Rows(screen));

            // An administration where the user enters the quantities leaves them empty.
            KingConfigSingleton.Instance.WarehouseEnterQuantities = true;
            Open(null, null);
            screen = Screen();
            screen.ReceiptResultCollection.Single(r => r.ReceiptNumber == "502").WorkWithThisReceipt = true;
            // The same row now has quantity 0 and price 0.
            Assert.Equal("502 C-300 0 0", Rows(screen));
        }

        [Fact]
        public void ReceiptsBookedWithTheInvoiceAreChosenAndOnlyShownWhenTheInvoiceIsApproved()
        {
            long invoiceID = new Invoice().SaveInvoice(Common.InvoiceModelTests.Imported(new KingConfig().CreateAdminConfiguration(0, "T7").ID));
            // Receipt 502 is recorded as booked with this invoice before the screen opens.
            ProcessedWarehouseReceipt.SaveProcessedWarehouseReceipt(new ProcessedWarehouseReceipt { ScannedInvoiceID = invoiceID, ReceiptNumber = "502", ArticleNumber = "KC-300", RowNumber = "001", InvoiceStock = 1m, InvoicePrice = 2m });
            Open(Ubl(""), Sheet(), invoiceID);

            // The receipt booked with the invoice is chosen when the screen loads.
            Assert.Equal(new[] { "502" }, Screen().ReceiptResultCollection.Where(r => r.WorkWithThisReceipt).Select(r => r.ReceiptNumber));

            // Approving shows the receipts that the invoice screen loaded (those booked with it)
            // and cannot change the choice.
            ProcessType.Instance.ImportProcessType = ImportProcessType.ApproveInvoice;
            // Only 502 is left, as the invoice screen loads for an approved invoice.
            ProcessWarehouseReceipt.Instance.WarehouseReceipts.RemoveAll(r => r.WareHouseReceiptID != "502");
            var screen = Screen();
            Assert.False(screen.Enabled);
            // With the screen disabled, unticking changes nothing: the rows stay those of 502 and
            // the unmatched A-100.
            screen.ReceiptResultCollection.Single().WorkWithThisReceipt = false;
            Assert.Equal("502 C-300 1 2 |  A-100 8 1,5", Rows(screen));
            // Nor does it hand a match back.
            WarehouseReceiptMatchingResult.Instance.SplitInvoiceCollection.Clear();
            screen.HandBackMatch();
            // A disabled screen hands nothing back.
            Assert.Empty(WarehouseReceiptMatchingResult.Instance.SplitInvoiceCollection);
        }
    }
}
