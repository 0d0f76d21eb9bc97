/*
 * Tests KingDatabase's ledger lookups and its booking year and period checks against seeded rows.
 * LedgerTests shows which ledgers, cost places, cost carriers and buying ledgers the loaders
 * return, and how the G-account and the default offset ledger depend on the creditor and on
 * KingConfigSingleton. BookingPeriodTests seeds years and monthly periods through two helpers,
 * then checks which dates are blocked or available and which years hold an invoice's open items.
 * Some assertions follow changes to KingConfigSingleton and ProcessType made within the same test,
 * so their order matters.
 */
using System;
using System.Linq;
using SELVINIA.Common;
using SELVINIA.Common.Singletons;
using Xunit;
using static SELVINIA.Enums.Enums;

namespace SELVINIA.Tests.King
{
    /// <summary>
    /// Ledgers, cost places, cost carriers and buying ledgers; a blocked creditor ledger.
    /// </summary>
    public class LedgerTests : KingTest
    {
        [Fact]
        public void LedgersCostPlacesCarriersAndBuyingLedgersAreLoaded()
        {
            KingRows.Ledger(1, "4100", "Huur");
            KingRows.Ledger(2, "4000", "Inkoop");
            KingRows.Ledger(3, "4200", "Oud", blocked: 1);
            // Ledger 3 is blocked and ledger 4 has DefaultSoort 6; neither appears in the FAC list
            // below.
            KingRows.Ledger(4, "1600", "Crediteuren", defaultSoort: 6);
            KingRows.Add("tabKostenPlaats", "KstpCode, KstpNaam, KstpZoekcode", "200", "Verkoop", "VK", "100", "Inkoop", "IK");
            KingRows.Add("tabKostenDrager", "KstdCode, KstdNaam, KstdZoekcode", "K1", "Auto", "AU");
            // Writes two revenue groups: gid 1 with number 4 and gid 2 with number 5.
            KingRows.Add("tabOpbrengstGroep", "OpbrGrpGId, OpbrGrpNummer", 1, 4, 2, 5);
            // Links group 1 to ledger 2 with ParSoort 90, and group 2 to ledger 1 with ParSoort
            // 10. Only the first link comes back as a buying ledger.
            KingRows.Add("tabOpbrengstGroepSoort", "GrpSoortGrpGId, GrpSoortRksGID, GrpSoortParSoort", 1, 2, 90, 2, 1, 10);

            // Ledgers are ordered by number after a leading blank, with the blocked 4200 and the
            // DefaultSoort 6 ledger 1600 left out.
            Assert.Equal(new[] { "", "4000 - Inkoop", "4100 - Huur" }, KingDatabase.LoadLedgerNumbers("FAC", "", "").Select(l => l.combined));
            // Cost places come back ordered by code, 100 before 200, although 200 was inserted
            // first.
            Assert.Equal(new[] { "", "100 - Inkoop", "200 - Verkoop" }, KingDatabase.LoadCostPlaces().Select(c => c.Name));
            Assert.Equal(new[] { "", "K1 - Auto" }, KingDatabase.LoadCostCarriers().Select(c => c.Name));
            var buying = KingDatabase.GetBuyingLedgers(Odbc).Single();
            Assert.Equal((4, "4000", "Inkoop"), (buying.BuyingGroupNumber, buying.BuyingledgerNumber, buying.BuyingledgerName));

            // The padded " 4200" still finds the blocked ledger, and CheckLedgerNumberExists
            // counts a blocked ledger as existing.
            Assert.True(KingDatabase.IsCreditorLedgerBlocked(" 4200"));
            Assert.False(KingDatabase.IsCreditorLedgerBlocked("4100"));
            Assert.True(KingDatabase.CheckLedgerNumberExists("4200"));
        }

        [Fact]
        public void TheGAccountAndDefaultLedgerFollowTheCreditor()
        {
            KingRows.Creditor(1, "1001", "Acme BV");
            KingRows.Add("tabNaw", "NawGid", 1);
            // The label G-rekening maps to Veld2 of the NAW free-field table, whose record for
            // NawGid 1 holds 0999.
            KingRows.Add("tabVrijeRubrieken", "VrLabel, VrBestandOms, VrVeldnaam", "G-rekening", "NAW", "VrNAW002002Veld2");
            KingRows.Add("tabVrNAW002002", "VrNAW002002RecordId, VrNAW002002Veld2", 1, "0999");
            KingRows.Ledger(1, "0999", "G-rekening");
            KingRows.Ledger(2, "1001", "Acme BV", tegenGid: 3);
            KingRows.Ledger(3, "4000", "Inkoop");
            KingRows.Ledger(4, "4100", "Huur");
            KingConfigSingleton.Instance.GAccountVRName = "G-rekening";

            // For GREK the list holds the G-account from the creditor's free field and the
            // creditor's own ledger 1001. The padded " 1001" still matches.
            Assert.Equal(new[] { "", "0999 - G-rekening", "1001 - Acme BV" }, KingDatabase.LoadLedgerNumbers("GREK", "", " 1001").Select(l => l.combined));
            // An unknown creditor gets only the blank entry.
            Assert.Equal(new[] { "" }, KingDatabase.LoadLedgerNumbers("GREK", "", "1002").Select(l => l.combined));
            Assert.Equal("0999", KingDatabase.IsGAccountSetupForThisCreditor(" 1001", "G-rekening"));

            // The creditor's offset account; without one, the configured default.
            Assert.Equal("4000", KingDatabase.GetDefaultLedgerNumber("1001"));
            // Ledger 1001 has TegenRksGID 3, which is ledger 4000. Creditor 1002 has no ledger, so
            // once the default is enabled the configured 4100 applies.
            KingConfigSingleton.Instance.SetDefaultTegenrekening = true;
            KingConfigSingleton.Instance.DefaultTegenrekening = "4100";
            Assert.Equal("4100", KingDatabase.GetDefaultLedgerNumber("1002"));
            ProcessType.Instance.ImportProcessType = ImportProcessType.IMPORT_PURCHASE_ORDER;
            // Under the purchase-order process type, the same unknown creditor gets an empty
            // string instead of the configured default.
            Assert.Equal("", KingDatabase.GetDefaultLedgerNumber("1002"));
        }
    }

    /// <summary>
    /// Booking years and periods: a closed year, a blocked date, the list of years.
    /// </summary>
    public class BookingPeriodTests : KingTest
    {
        /// <summary>
        /// A year runs from 1 January to 31 December, and blocked fills BjIsGeblokkeerd.
        /// </summary>
        private static void Year(int gid, string code, int year, int blocked) =>
            KingRows.Add("tabBoekjaar", "BjGID, Code, BjBeginDatum, BjEindDatum, BjIsGeblokkeerd", gid, code, new DateTime(year, 1, 1), new DateTime(year, 12, 31), blocked);

        private static void Period(int year, int yearGid, int month, int blocked)
        {
            // A period covers one calendar month: the start plus one month, minus one day. So
            // month 2 of 2024 would end on 29 February.
            var begin = new DateTime(year, month, 1);
            KingRows.Add("tabPeriode", "PerBjGID, PerNr, BeginDatum, EindDatum, PerIsGeblokkeerd", yearGid, month, begin, begin.AddMonths(1).AddDays(-1), blocked);
        }

        [Fact]
        public void BookingYearsAreListedAndAnOpenDateIsNotBlocked()
        {
            // Only March has a period, and neither that period nor the year is blocked.
            Year(1, "2024", 2024, 0);
            Period(2024, 1, 3, 0);

            var year = KingDatabase.GetBookYearList().Single();
            Assert.Equal(("2024", new DateTime(2024, 1, 1).ToString(), new DateTime(2024, 12, 31).ToString()), (year.Code, year.StartDate, year.EndDate));
            Assert.Equal("", KingDatabase.DateIsBlocked(new DateTime(2024, 3, 5)));
            Assert.True(KingDatabase.DateIsAvailable(new DateTime(2024, 3, 31)));
        }

        [Fact]
        public void ABlockedPeriodOrYearGivesItsMessageAndADateOutsideAllPeriodsIsUnavailable()
        {
            // Both years are blocked. 2023 has an open December period, and 2024 has a blocked
            // January period.
            Year(1, "2023", 2023, 1);
            Year(2, "2024", 2024, 1);
            Period(2023, 1, 12, 0);
            Period(2024, 2, 1, 1);

            // The period's block is named before the year's.
            Assert.Equal("Er mag niet worden geboekt op deze datum, deze is geblokkeerd in King.", KingDatabase.DateIsBlocked(new DateTime(2024, 1, 9)));
            // The December 2023 period is open, so the year's block supplies the message.
            Assert.Equal("Er mag niet worden geboekt in dit boekjaar, deze is geblokkeerd in King.", KingDatabase.DateIsBlocked(new DateTime(2023, 12, 9)));
            // February 2024 has no period, so no message is given although the year is blocked,
            // yet the date still counts as unavailable.
            Assert.Equal("", KingDatabase.DateIsBlocked(new DateTime(2024, 2, 9)));
            Assert.False(KingDatabase.DateIsAvailable(new DateTime(2024, 2, 9)));

            // Writes three open items: year 1 and year 2 for 1001/F1, and year 2 again for
            // 1002/F1.
            KingRows.Add("tabOpenstaandePost", "OspBjGID, OspRksInvoer, OspFactuurNummer", 1, "1001", "F1", 2, "1001", "F1", 2, "1002", "F1");
            // The padded creditor and invoice still match. The codes of both years holding 1001/F1
            // come back; they are sorted before comparing.
            Assert.Equal(new[] { "2023", "2024" }, KingDatabase.BookingYearIsClosed(" 1001", "F1 ").OrderBy(c => c));
            Assert.Empty(KingDatabase.BookingYearIsClosed("1001", "F9"));
        }
    }
}
