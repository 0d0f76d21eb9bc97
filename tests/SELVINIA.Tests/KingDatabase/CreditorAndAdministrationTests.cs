/*
 * Tests for the KingDatabase lookups on test tables that KingRows fills before each call, with
 * KingTest as the base class. CreditorTests covers the creditor and debtor lists and finding a
 * creditor by IBAN, KvK number and VAT number. AdministrationTests reads the administration's own
 * name, VAT number and decimals, and a relation's name, short code and place.
 * ProcessType.Instance.ImportProcessType decides whether a relation lookup uses creditors or
 * debtors.
 */
using System.Linq;
using SELVINIA.Common;
using SELVINIA.Common.Singletons;
using Xunit;
using static SELVINIA.Enums.Enums;

namespace SELVINIA.Tests.King
{
    /// <summary>
    /// Creditor and debtor lists, and finding a creditor by IBAN, KvK and VAT number.
    /// </summary>
    public class CreditorTests : KingTest
    {
        [Fact]
        public void CreditorsAndDebtorsAreListedByNameAfterABlankEntry()
        {
            // VAT code 2 at 21% is the only code present. One creditor refers to code 9, which has
            // no row.
            KingRows.Vat(2, 21m, 1, 10);
            KingRows.Creditor(1, "1002", "Zeta BV", 2);
            KingRows.Creditor(2, "1001", "Acme BV", 9);
            KingRows.Debtor(3, "2001", "Klant BV", 2);

            // The short form is "name - number" after a blank first entry, and the debtor is left
            // out.
            Assert.Equal(new[] { "", "Acme BV - 1001", "Zeta BV - 1002" }, KingDatabase.LoadCreditors(true).Select(c => c.combined));
            // The long form adds code and percentage; an unknown code keeps the creditor.
            Assert.Equal(new[] { "", "Acme BV - 1001 - 9 - %", $"Zeta BV - 1002 - 2 - {21.00m}%" }, KingDatabase.LoadCreditors(false).Select(c => c.combined));

            var debtors = new KingDatabase().LoadDebtors(false);
            // Index 1 skips the blank entry at index 0. Debtors get the same long form as
            // creditors.
            Assert.Equal($"Klant BV - 2001 - 2 - {21.00m}%", debtors[1].combined);
            Assert.Equal(("Afd. inkoop", "8000", "Markt 12", "Utrecht"), (debtors[1].companyname2, debtors[1].defaultledger, debtors[1].streetaddress, debtors[1].city));
            Assert.Equal("Klant BV - 2001", new KingDatabase().LoadDebtors(true)[1].combined);
        }

        [Fact]
        public void ACreditorIsFoundByIbanKvkAndVatNumber()
        {
            KingRows.Creditor(1, "1001", "Acme BV", vatNumber: "NL123456789B01");
            KingRows.Creditor(2, "1002", "Beta BV", vatNumber: "987654321B01");
            KingRows.Add("tabNaw", "NawGid, NawKvkNummer", 1, "12345678");
            // Two accounts for relation 1: an IBAN flagged 1 and a plain account number flagged 0.
            KingRows.Add("tabNawRekening", "NawRekNawGid, NawRekBankRekening, NawRekIsIBAN", 1, "NL91ABNA0417164300", 1, 2, "417164301", 0);

            // Spaces in the IBAN are ignored when matching.
            Assert.Equal("1001", KingDatabase.FindCreditorBasedOnIBAN("NL91 ABNA 0417 1643 00"));
            // The plain account number finds nothing, and the reverse lookup returns only the
            // IBAN, so only rows flagged as IBAN take part.
            Assert.Equal("", KingDatabase.FindCreditorBasedOnIBAN("417164301"));
            Assert.Equal(new[] { "NL91ABNA0417164300" }, KingDatabase.FindIBANBasedOnCreditor("1001"));

            // Spaces around the KvK number are trimmed; an unknown number gives an empty string.
            Assert.Equal("1001", KingDatabase.GetCreditorBasedOnKvkNumber(" 12345678 "));
            Assert.Equal("", KingDatabase.GetCreditorBasedOnKvkNumber("87654321"));

            // A short number gets "NL" in front; one stored without a prefix is found on the
            // second pass, after dots and spaces are taken out.
            Assert.Equal("1001", KingDatabase.CheckVATNumberExists("123456789B01"));
            Assert.Equal("1002", KingDatabase.CheckVATNumberExists("NL 9876.54.321.B01"));
        }
    }

    /// <summary>
    /// The administration's name, VAT number and decimals; a relation's name, code, place.
    /// </summary>
    public class AdministrationTests : KingTest
    {
        [Fact]
        public void TheAdministrationsDescriptionVatNumberAndDecimalsAreRead()
        {
            // The administration's own details come from relation 1, whose tabNawFile row holds B.
            KingRows.Add("tabNaw", "NawGid, NawBtwNummer", 1, "NL001234567B01", 2, "NL009999999B01");
            KingRows.Add("tabNawFile", "NawFilNawGid, NawFilFonId", 1, "B", 2, "C");
            KingRows.Add("vwNawEnContacten", "NawGid, HoofdAdrNaam", 1, "Eigen Bedrijf BV", 2, "Acme BV");
            // The row with ArtVastSoort 2 supplies the result: 2 decimals for quantities and 4 for
            // prices.
            KingRows.Add("tabArtikelVasteGegevens", "ArtVastSoort, ArtVastDecimalenAantallen, ArtVastDecimalenPrijzen", 1, 0, 0, 2, 2, 4);

            Assert.Equal("Eigen Bedrijf BV", KingDatabase.GetAdmiDescription());
            Assert.Equal("NL001234567B01", KingDatabase.GetAdmiFinancialVAT());
            Assert.Equal((2, 4), KingDatabase.GetNumberOfDecimals(Odbc));
        }

        [Fact]
        public void ARelationsNameCodeAndPlaceComeFromTheViewOfTheProcess()
        {
            KingRows.Creditor(1, "1001", "Acme BV");
            // Relation 2 appears only in vwKMBCredStam, which is enough for CheckCreditorExists to
            // report it while the creditor process is active.
            KingRows.Add("vwKMBCredStam", "NawGidje, NawFilNummer", 2, "1002");
            KingRows.Debtor(3, "1001", "Klant BV");
            KingRows.Add("tabPlaatsNaam", "PtnNaam, BeginPostcode, EindePostcode", "Utrecht", "3500", "3585");

            // A leading space in the number is ignored, and the short code is the name in upper
            // case.
            Assert.Equal(("Acme BV", "ACME BV"), (KingDatabase.GetCompanyName(" 1001"), KingDatabase.GetCompanyShortCode("1001")));
            Assert.True(KingDatabase.CheckCreditorExists("1002"));
            // After the switch to Customers, number 1001 resolves to the debtor and 1002 no longer
            // counts as a creditor.
            ProcessType.Instance.ImportProcessType = ImportProcessType.Customers;
            Assert.Equal(("Klant BV", "KLANT BV"), (KingDatabase.GetCompanyName("1001"), KingDatabase.GetCompanyShortCode("1001")));
            Assert.False(KingDatabase.CheckCreditorExists("1002"));

            // The digits 3511 fall within 3500 to 3585, so that place is returned; 9999 is in no
            // range and gives an empty string.
            Assert.Equal("Utrecht", KingDatabase.GetCityNameFromPostalCode("3511 AB"));
            Assert.Equal("", KingDatabase.GetCityNameFromPostalCode("9999"));
        }
    }
}
