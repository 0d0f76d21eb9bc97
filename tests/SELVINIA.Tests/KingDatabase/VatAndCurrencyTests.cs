/*
 * Tests KingDatabase's VAT code and currency lookups against seeded ledgers, VAT codes, creditors,
 * debtors, articles and exchange rates. The VAT tests set ProcessType before creating a
 * KingDatabase, because the codes offered and the code a row gets depend on whether the process
 * counts as purchase or sales. In these data, BtwSoort 1 rows serve purchase and BtwSoort 2 rows
 * serve sales. The currency test converts amounts with the rate of the booking period a date falls
 * in.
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
    /// King's VAT codes, the code of a row, the default codes and the high and low rates.
    /// </summary>
    public class VatTests : KingTest
    {
        [Fact]
        public void VatCodesOfUnblockedLedgersAreListedByPercentageAfterNvt()
        {
            KingRows.Ledger(10, "1510", "Te vorderen BTW");
            KingRows.Ledger(11, "1511", "Oud", blocked: 1);
            KingRows.Vat(3, 21m, 1, 10, rubriek: 1);
            KingRows.Vat(1, 9m, 1, 10, rubriek: 2);
            // Code 4 points at the blocked ledger 1511, so neither list shows it.
            KingRows.Vat(4, 21m, 1, 11);
            KingRows.Vat(5, 19m, 2, 10, rubriek: 1);
            KingRows.Vat(6, 6m, 2, 10, rubriek: 2);

            var purchase = KingDatabase.LoadKingVATCodes(ImportProcessType.ImportInvoice);
            // Purchase codes follow NVT in order of percentage: code 1 at 9% before code 3 at 21%.
            Assert.Equal(new[] { "NVT", "1", "3" }, purchase.Select(c => c.vatcode));
            // The description joins the code, the percentage and the ledger name. The interpolated
            // percentage uses the current culture's decimal format.
            Assert.Equal($"3 - {21.00m}% - Te vorderen BTW", purchase[2].description);
            // The workflow's invoices, sent for approval, shown or edited, are purchase invoices.
            Assert.All(new[] { ImportProcessType.ApproveInvoice, ImportProcessType.ShowWorkflowInvoice, ImportProcessType.EditWorkflowInvoice },
                p => Assert.Equal(new[] { "NVT", "1", "3" }, KingDatabase.LoadKingVATCodes(p).Select(c => c.vatcode)));
            // The sales codes come in the same percentage order: 6 at 6% before 5 at 19%.
            Assert.Equal(new[] { "NVT", "6", "5" }, KingDatabase.LoadKingVATCodes(ImportProcessType.ImportSalesInvoice).Select(c => c.vatcode));

            // The unknown "notset" gives -1 and NVT gives 0. Code 4, whose ledger is blocked, also
            // gives 0, although its row holds 21.
            Assert.Equal(new[] { -1m, 0m, 21m, 0m }, new[] { "notset", "NVT", "3", "4" }.Select(KingDatabase.GetPercentage));
            // Code 4 counts as existing even though its ledger is blocked.
            Assert.True(KingDatabase.CheckKingVATCodeExists("4"));
            Assert.False(KingDatabase.CheckKingVATCodeExists("8"));
            // TOP 1 of the declaration rubric, highest first.
            Assert.Equal(21m, KingDatabase.GetVATHigh());
            // Code 1 (9%, purchase) is chosen over code 6 (6%, sales), which sits in the same
            // rubric.
            Assert.Equal(9m, KingDatabase.GetVATLow());
        }

        [Fact]
        public void TheCodeOfARowIsTheOnlyCodeOfItsRateOrTheCreditorsDefault()
        {
            // With the sales process type, the debtor's default code is what applies below.
            ProcessType.Instance.ImportProcessType = ImportProcessType.ImportSalesInvoice;
            KingRows.Ledger(10, "1510", "Af te dragen BTW");
            KingRows.Vat(4, 21m, 2, 10);
            KingRows.Vat(5, 21m, 2, 10);
            KingRows.Vat(6, 9m, 2, 10);
            KingRows.Creditor(1, "1001", "Acme BV", 5);
            KingRows.Creditor(2, "1002", "Geen code BV");
            KingRows.Debtor(3, "2001", "Klant BV", 7);
            // A sales invoice's relation is a debtor: its default breaks the tie.
            KingRows.Debtor(4, "1001", "Acme BV", 5);
            KingRows.Add("tabArtikel", "ArtGid, ArtCode, ArtBtwCodeInkoop", 1, "A1", 6);
            var king = new KingDatabase();

            // A null rate gives an empty code. With the third argument true, the 21% rate gives
            // NVT.
            Assert.Equal("", king.GetKingVATCodeRow(null, "1001", true));
            Assert.Equal("NVT", king.GetKingVATCodeRow(21m, "1001", true));
            // Codes 4 and 5 share 21%. The padded relation still finds debtor 1001, whose default
            // 5 breaks the tie.
            Assert.Equal("5", king.GetKingVATCodeRow(21m, " 1001 ", false));
            // Only code 6 has 9%, so it is returned directly.
            Assert.Equal("6", king.GetKingVATCodeRow(9m, "1001", false));
            // No code has 15%, so the result is empty.
            Assert.Equal("", king.GetKingVATCodeRow(15m, "1001", false));
            // The default code alone: negated when its rate is not the one asked for.
            Assert.Equal("5", king.GetKingVATCode(21m, "1001", false));
            // The default 5 is a 21% code, so asking for 9% returns it negated.
            Assert.Equal("-5", king.GetKingVATCode(9m, "1001", false));

            // Creditor 1002 exists without a code and gives notset. Creditor 1999 does not exist
            // and gives an empty string.
            Assert.Equal(("notset", ""), (KingDatabase.GetDefaultKingVATCode("1002"), KingDatabase.GetDefaultKingVATCode("1999")));
            Assert.Equal("7", KingDatabase.GetDefaultKingVATCodeSalesInvoice("2001"));
            // Creditor 1001's default 5, returned with its rate of 21.
            Assert.Equal(("5", 21m), KingDatabase.GetDefaultKingVATCodeAndTarriff("1001", Odbc));
            // Article A1's purchase code 6, returned with its rate of 9.
            Assert.Equal(("6", 9m), KingDatabase.GetItemDefaultKingVATCodeAndTarriff("A1", Odbc));
        }

        [Fact]
        public void APurchaseInvoiceTakesTheCreditorsDefaultCode()
        {
            ProcessType.Instance.ImportProcessType = ImportProcessType.ImportInvoice;
            KingRows.Ledger(10, "1510", "Te vorderen BTW");
            KingRows.Vat(775, 21m, 1, 10);
            KingRows.Vat(776, 21m, 1, 10);
            KingRows.Creditor(1, "1001", "Acme BV", 776);
            var king = new KingDatabase();

            // Codes 775 and 776 share 21%, and the creditor's default 776 decides. GetKingVATCode
            // returns 776 without negating it, because its rate matches.
            Assert.Equal("776", king.GetKingVATCodeRow(21m, "1001", false));
            Assert.Equal("776", king.GetKingVATCode(21m, "1001", false));
        }

        [Fact]
        public void AUblOrWorkflowPurchaseInvoicesRowTakesAPurchaseCodeTheCheckScreenOffers()
        {
            ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLInvoice;
            KingRows.Ledger(10, "1510", "BTW");
            KingRows.Vat(775, 21m, 1, 10);
            KingRows.Vat(776, 21m, 1, 10);
            // Code 777 is also 21% but is a sales code, and it is not the one chosen.
            KingRows.Vat(777, 21m, 2, 10);
            KingRows.Creditor(1, "1001", "Acme BV", 776);

            string code = new KingDatabase().GetKingVATCodeRow(21m, "1001", false);
            Assert.Equal("776", code);
            // The chosen code is also among the codes offered for the UBL process type.
            Assert.Contains(code, KingDatabase.LoadKingVATCodes(ImportProcessType.ImportUBLInvoice).Select(c => c.vatcode));

            // An edited workflow invoice, as the dashboard opens it, is a purchase invoice too.
            ProcessType.Instance.ImportProcessType = ImportProcessType.EditWorkflowInvoice;
            Assert.Equal("776", new KingDatabase().GetKingVATCodeRow(21m, "1001", false));
        }
    }

    /// <summary>
    /// Currencies, and an amount converted by King's rate for the booking period.
    /// </summary>
    public class CurrencyTests : KingTest
    {
        [Fact]
        public void CurrenciesAreLoadedAndAmountsConvertedByThePeriodsRate()
        {
            // USD is inserted twice but listed once, after EUR.
            KingRows.Add("tabValuta", "ValNummer, ValCode, OmsValuta", 2, "USD", "Dollar", 2, "USD", "Dollar", 1, "EUR", "Euro");
            KingRows.Add("tabPeriode", "PerBjGID, PerNr, BeginDatum, EindDatum", 1, 3, new DateTime(2024, 3, 1), new DateTime(2024, 3, 31));
            // The USD rate for year gid 1, period 3 (March 2024) is 1.25 against the euro, with a
            // unit of 2.
            KingRows.Add("tabValutaKoers", "KrsValNummer, ValBjGID, ValPerNr, KrsEenheid, KrsKoersTovEuro", 2, 1, 3, 2m, 1.25m);
            KingRows.Creditor(1, "1001", "Acme BV", currency: "USD");

            Assert.Equal(new[] { "EUR - Euro", "USD - Dollar" }, KingDatabase.LoadCurrencies().Select(c => c.combined));
            // The lookup ignores case, so "usd" finds USD.
            Assert.True(KingDatabase.CheckCurrencyExists("usd"));
            Assert.False(KingDatabase.CheckCurrencyExists("GBP"));

            var king = new KingDatabase();
            var march = new DateTime(2024, 3, 5);
            // With 100, a rate of 1.25 and a unit of 2, the true direction gives 40 (100 / 1.25 /
            // 2).
            Assert.Equal(40m, king.CalculateCurrencyValue(100m, "USD", march, true));
            // The false direction gives 62.5 (100 × 1.25 / 2).
            Assert.Equal(62.5m, king.CalculateCurrencyValue(100m, "USD", march, false));
            // 1 April falls in no period, so no rate is found and the result is 0.
            Assert.Equal(0m, king.CalculateCurrencyValue(100m, "USD", new DateTime(2024, 4, 1), true));

            // With CRED the creditor's currency comes back. An unknown creditor gives an empty
            // string, and an empty relation type gives "Eur".
            Assert.Equal("USD", KingDatabase.GetDefaultCurrencyCode("CRED", "1001"));
            Assert.Equal("", KingDatabase.GetDefaultCurrencyCode("CRED", "1999"));
            Assert.Equal("Eur", KingDatabase.GetDefaultCurrencyCode("", "1001"));
        }
    }
}
