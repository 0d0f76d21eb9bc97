/*
 * Tests the warehouse-receipt lookups and the project loaders of KingDatabase. Receipt writes a
 * receipt header, its supplier address for creditor 1001 and one line. Booking writes journal
 * lines that reference a receipt. GetWareHouseReceipts and GetRemainingForWarehouseReceipt combine
 * these with ledger 1600 and the journal types in tabDagboek to show what remains on each receipt.
 * The project test seeds projects, their tree, tariffs and fixed settings, and reads each one
 * back.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SELVINIA.Common;
using SELVINIA.Common.Model;
using Xunit;
using static SELVINIA.Enums.Enums;

namespace SELVINIA.Tests.King
{
    /// <summary>
    /// A creditor's warehouse receipts and what remains on them; projects and their settings.
    /// </summary>
    public class WarehouseAndProjectTests : KingTest
    {
        private static void Receipt(int number, int daysAgo, decimal quantity, decimal? price, int pricePer, decimal discount = 0, decimal percentage = 0, int? fbGid = null, int? revenueGroup = 4)
        {
            KingRows.Add("tabMagazijnOntvangstHistKop", "MohkGid, MohkNummer, MohkMohaGidLeverancier, MohkOntvangstDatum, MohkFactuurnummer, MohkBoekstukNummer, MohkfbGid",
                number, number, number, DateTime.Today.AddDays(-daysAgo), $"F{number}", number, fbGid);
            KingRows.Add("tabMagazijnOntvangstHistAdres", "MohaGid, MohaMohkGid, MohaNawFilNummer", number, number, "1001");
            KingRows.Add("tabMagazijnOntvangstHistRegel", "MohrMohkGid, MohrRegelnr, MohrAantal, MohrAantalInkoopEenheden, MohrInkoopprijs, MohrInkoopprijsPer, MohrArtKostprijsEx, MohrKortingBedrag, MohrKortingPercentage, MohrOpbrGrpNummer",
                number, number % 10, quantity, 2m, price, pricePer, 5m, discount, percentage, revenueGroup);
        }

        /// <summary>
        /// Every line goes to ledger gid 20 (1600). A credit line carries the receipt as its
        /// booking number, and the description names the receipt.
        /// </summary>
        private static void Booking(int receipt, string journal, bool credit, decimal amount) =>
            KingRows.Add("tabJournaalRegel", "JrRksGID, JrDgbCode, JrBoekStukNummer, JrReferentie, JrValutaBedrag, IsCreditBoeking, OmsJournaalRegel",
                20, journal, credit ? receipt : 0, $"F{receipt}", amount, credit ? 1 : 0, $"Ontvangst {receipt}");

        [Fact]
        public void ReceiptsShowWhatRemainsAfterTheInvoicesBookedOnThem()
        {
            TestDatabase.Create();
            KingRows.Ledger(20, "1600", "Nog te ontvangen facturen");
            // Journal MAG has type 3, INK type 2 and MEM type 5.
            KingRows.Add("tabDagboek", "DgbGID, DgbCode, DagboekSoort", 1, "MAG", 3, 2, "INK", 2, 3, "MEM", 5);
            Receipt(501, 3, 10m, 12.5m, 1, discount: 0.5m, percentage: 10m);
            Receipt(502, 3, 1m, 80m, 1);
            Receipt(503, 3, 10m, null, 0, percentage: 10m, fbGid: 1, revenueGroup: null);
            // Receipt 504, dated 60 days ago, appears in neither result below.
            Receipt(504, 60, 1m, 1m, 1);
            // Receipt 501 gets 250 credited through MAG, then 100 booked through INK and 50
            // through MEM.
            Booking(501, "MAG", true, 250m);
            Booking(501, "INK", false, 100m);
            Booking(501, "MEM", false, 50m);
            Booking(502, "MAG", true, 80m);
            Booking(502, "INK", false, 80m);
            var ledgers = new List<BuyingLedger> { new BuyingLedger { BuyingGroupNumber = 4, BuyingledgerNumber = "7000" } };

            var receipts = new KingDatabase().GetWareHouseReceipts("1001", "1600", ledgers, Odbc, new List<string>());
            // The list opens with a GEENMATCH entry, followed by receipts 501 and 503.
            Assert.Equal(new[] { "GEENMATCH", "501", "503" }, receipts.Select(r => r.WareHouseReceiptID));
            var (open, unbooked) = (receipts[1], receipts[2]);
            // Price less the discount amount (not also the percentage), times the quantity.
            Assert.Equal(("001", 10m, 12m, 120m, "7000", "MAG"), (open.RowNumber, open.ReceivedStock, open.BuyingPrice, open.RowValue, open.BuyingledgerNumber, open.WareHouseReceiptType));
            // StillToProcess, 150, equals the 250 credited less the 100 booked through INK; the 50
            // through MEM is not subtracted.
            Assert.Equal((150m, true), (open.StillToProcess, open.AlreadyBooked));
            // Per buying unit: the buying units and the cost price less the percentage.
            Assert.Equal((2m, 4.5m, 9m, "LEV", 0m, false), (unbooked.ReceivedStock, unbooked.BuyingPrice, unbooked.RowValue, unbooked.WareHouseReceiptType, unbooked.StillToProcess, unbooked.AlreadyBooked));
            // A line without a revenue group has no buying ledger.
            Assert.Null(unbooked.BuyingledgerNumber);

            // Remaining totals come back as text: 501 keeps 100 and 502 keeps 80.
            var remaining = KingDatabase.GetRemainingForWarehouseReceipt("1001", "1600", Odbc, new List<string>());
            Assert.Equal(new[] { ("501", 100m), ("502", 80m) }, remaining.Select(r => (r.WarehouseReceiptID, decimal.Parse(r.RemainingTotal))));
            // Receipt IDs in the last argument are excluded from the result.
            Assert.Equal(new[] { "502" }, KingDatabase.GetRemainingForWarehouseReceipt("1001", "1600", Odbc, new List<string> { "501" }).Select(r => r.WarehouseReceiptID));
        }

        [Fact]
        public void ProjectsSubprojectsTariffsAndSettingsAreLoaded()
        {
            KingRows.Add("tabProject", "ProjGid, ProjCode, ProjOmschr", 1, "P1", "Nieuwbouw");
            KingRows.Add("tabProjectBoom", "PbProjGid, PbLevel, PbZoekcode, PbOmschr", 1, 1, "P1", "Nieuwbouw", 1, 2, "P1.1", "Fundering");
            KingRows.Add("tabArtikel", "ArtGid, ArtCode, ArtOms", 1, "UUR", "Uren", 2, "MAT", "Materiaal");
            // Article 1 (UUR) has soort 1 and 15%, and article 2 (MAT) has soort 2 and 5%. Only
            // the first comes back as a tariff below.
            KingRows.Add("tabProjectArtikel", "pArtArtgid, pArtSoort, pArtBerekenVerkoopprijsObv, pArtDoorbelastPercentage", 1, 1, 1, 15m, 2, 2, 1, 5m);
            KingRows.Add("tabDagboek", "DgbGID, DgbCode", 1, "PRJ");
            KingRows.Ledger(1, "7100", "Projectkosten");
            // The fixed project settings are journal gid 1 (PRJ), ledger gid 1 (7100) and
            // reference option 2, which reads below as ProjectCode.
            KingRows.Add("tabProjectVastegegevens", "ProjVastDgbGid, ProjVastRksGid, ProjVastReferentieVullenMet", 1, 1, 2);

            Assert.Equal(new[] { "", "P1" }, KingDatabase.LoadKingProjects().Select(p => p.ProjectCode));
            // P1.1, the level-2 entry under P1, is listed after a blank, and the level-1 P1 is
            // not.
            Assert.Equal(new[] { "", "P1.1" }, KingDatabase.LoadKingSubProjects("P1").Select(p => p.SubProjectCode));
            Assert.Equal(new[] { ("", 0m, ""), ("UUR", 15m, "Uren") }, KingDatabase.LoadKingProjectTariffs().Select(t => (t.TariffCode, t.TariffPercentage, t.TariffDescription)));
            Assert.Equal("PRJ", KingDatabase.GetProjectDagboek(Odbc));
            Assert.Equal("7100", KingDatabase.GetProjectSettings(Odbc));
            Assert.Equal(ProjectReferenceField.ProjectCode, KingDatabase.GetProjectMutationReferenceSetting());
        }
    }
}
