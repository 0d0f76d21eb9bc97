/*
 * Checks the duplicate and existence lookups of KingDatabase against rows written into the test
 * King database. Each test seeds journal entries, archive documents or open items through
 * KingRows, then calls the static lookups directly or, for an Invoice, its CheckInvoiceAlreadyUsed
 * method. The KingTest constructor runs before every test, so each test starts with the UBL
 * invoice process type. One test changes that process type partway through, and the assertions
 * after the change depend on it.
 */
using System;
using SELVINIA.Common;
using SELVINIA.Common.Model;
using SELVINIA.Common.Singletons;
using Xunit;
using static SELVINIA.Enums.Enums;

namespace SELVINIA.Tests.King
{
    /// <summary>
    /// An invoice already booked; a journal entry and archive document exist; a blocked invoice.
    /// </summary>
    public class DuplicateTests : KingTest
    {
        /// <summary>
        /// Creditor 1001, reference F1 and the date 5 March 2024 match the journal rows that
        /// JournalEntry writes, so a lookup by these three values finds those rows.
        /// </summary>
        private static Invoice NewInvoice() =>
            new Invoice { DoNotPerformKingChecks = true, CreditorNumber = "1001", ExternalInvoiceID = "F1", InvoiceDate = new DateTime(2024, 3, 5) };

        /// <summary>
        /// Writes one journal header and one journal line that share gid. The header's JpNummer is
        /// 500 + gid, so gid 2 gives 502, the number GetJournaalpostNumber returns below. credit
        /// fills IsCreditBoeking, and stamp becomes JrTimeStamp.
        /// </summary>
        private static void JournalEntry(int gid, int boekstuk, DateTime stamp, int credit = 0)
        {
            KingRows.Add("tabJournaalPost", "JpGID, JpNummer, JpBoekGangGID, JpDgbCode, BoekstukNummer, BoekDatum", gid, 500 + gid, 1, "INK", boekstuk, new DateTime(2024, 3, 5));
            KingRows.Add("tabJournaalRegel", "JrJpGID, JrRksInvoer, JrDgbCode, JrReferentie, JrFactuurDatum, IsCreditBoeking, JrTimeStamp", gid, "1001", "INK", "F1", new DateTime(2024, 3, 5), credit, stamp);
        }

        [Fact]
        public void AnInvoiceBookedInTheSameYearIsADuplicate()
        {
            JournalEntry(1, 77, new DateTime(2024, 3, 6, 10, 0, 0));

            // The padded reference " F1" and creditor "1001 " still match the stored values. The
            // same data gives false when the fourth argument is true, and a 2023 date finds
            // nothing because the entry lies in 2024.
            Assert.True(KingDatabase.CheckInvoiceDouble("2024-11-30", " F1", "1001 ", false));
            Assert.False(KingDatabase.CheckInvoiceDouble("2024-11-30", "F1", "1001", true));
            Assert.False(KingDatabase.CheckInvoiceDouble("2023-03-05", "F1", "1001", false));
            // Booking number 77 is found in journal INK from 1 January 2024, but not in MEM.
            Assert.True(KingDatabase.CheckItemNumberDouble(new DateTime(2024, 1, 1), "77", "INK"));
            Assert.False(KingDatabase.CheckItemNumberDouble(new DateTime(2024, 1, 1), "77", "MEM"));
        }

        [Fact]
        public void AUblPurchaseInvoiceBookedInKingIsADuplicate()
        {
            // A credit line, with IsCreditBoeking 1, still marks the invoice as already used under
            // the UBL process type that the base constructor sets.
            JournalEntry(1, 77, new DateTime(2024, 3, 6, 10, 0, 0), credit: 1);
            var invoice = NewInvoice();

            invoice.CheckInvoiceAlreadyUsed();

            Assert.True(invoice.isInvoiceAlreadyUsed);
        }

        [Fact]
        public void TheLatestJournalEntryAndArchiveDocumentAreFound()
        {
            KingRows.Add("tabBoekingsGang", "BoekGangGID, BoekGangNummer", 1, 12);
            JournalEntry(1, 10, new DateTime(2024, 3, 6, 10, 0, 0));
            JournalEntry(2, 9, new DateTime(2024, 3, 6, 11, 0, 0));
            var config = new KingConfig { KingDagboekCode = "INK" };

            // TOP 1 of "gang / boekstuk" in descending text order.
            Assert.Equal("12 / 9", KingDatabase.DoesJournaalpostExist(NewInvoice(), config, "2024-03-06 09:00:00"));
            // Both lines are stamped at 10:00 and 11:00, so a moment later than both finds nothing
            // and gives an empty string, while 09:00 found them.
            Assert.Equal("", KingDatabase.DoesJournaalpostExist(NewInvoice(), config, "2024-03-06 12:00:00"));
            // Gang 12 with boekstuk 9 resolves to the JpNummer of gid 2, which is 500 + 2.
            Assert.Equal("502", KingDatabase.GetJournaalpostNumber("12", "9"));

            KingRows.Creditor(1, "1001", "Acme BV");
            // Writes three archive rows for external ID X1 on creditor 1001: numbers 5 and 8 made
            // by Factuur2King, and 9 made by another user. The lookup returns 8, the highest of
            // the Factuur2King rows.
            foreach (var (number, by) in new[] { (5, "Factuur2King"), (8, "Factuur2King"), (9, "Gebruiker") })
                KingRows.Add("tabDigitaalArchief", "DarNummer, DarNawGid, DarBestandsnaam, DarExternID, DarAangemaaktDoor", number, 1, $"f{number}.pdf", "X1", by);
            var document = KingDatabase.DoesArchiefstukExist("X1", "1001", "");
            Assert.Equal(("8", "f8.pdf", "X1"), (document.DAIngelezen, document.KingPDFLocation, document.DAExternID));
            // An unknown external ID gives a null DAIngelezen under the UBL process type, but
            // "---" once the process type is Nieuwe_Verkoop. The result therefore depends on
            // ProcessType state.
            Assert.Null(KingDatabase.DoesArchiefstukExist("X2", "1001", "Onbekend").DAIngelezen);
            ProcessType.Instance.ImportProcessType = ImportProcessType.Nieuwe_Verkoop;
            Assert.Equal("---", KingDatabase.DoesArchiefstukExist("X2", "1001", "Onbekend").DAIngelezen);
        }

        [Fact]
        public void AnInvoiceIsBlockedByItsLatestOpenItem()
        {
            // Writes three open items for the same invoice with LaatsteJpGid 1, 3 and 2. Only the
            // row with the highest value, 3, is blocked, so a true result shows that the lookup
            // follows that row.
            foreach (var (jp, blocked) in new[] { (1, 0), (3, 1), (2, 0) })
                KingRows.Add("vwKMBCredOsp", "DgbCode, RksInvoer, OspFactuurNummer, OspFactuurDatum, OspIsGeblokkeerd, LaatsteJpGid", "INK", "1001", "F1", new DateTime(2024, 3, 5), blocked, jp);

            Assert.True(KingDatabase.ConfirmInvoiceBlocked(NewInvoice(), null, "INK"));
            // No open item exists in journal MEM, so the journal code narrows the lookup to
            // nothing.
            Assert.False(KingDatabase.ConfirmInvoiceBlocked(NewInvoice(), null, "MEM"));
        }
    }
}
