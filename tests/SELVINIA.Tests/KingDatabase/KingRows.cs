/*
 * Gives the tests one way to insert rows into the King schema and one base class that prepares
 * each test. Add builds a parameterised INSERT from a column list and a flat array of values.
 * Ledger, Vat, Creditor and Debtor wrap Add with the columns their tables need and fixed filler
 * values. KingTest's constructor runs before each test method, so every test begins on the
 * database that KingTestDatabase.Use sets up, with the process type and the config values reset.
 */
using System.Linq;
using SELVINIA.Common.Singletons;
using static SELVINIA.Enums.Enums;

namespace SELVINIA.Tests.King
{
    /// <summary>
    /// Rows for the King ERP database stand-in, and the rows most tests share.
    /// </summary>
    internal static class KingRows
    {
        /// <summary>
        /// One INSERT with ? parameters; values holds one or more rows of the columns in turn.
        /// </summary>
        public static void Add(string table, string columns, params object[] values)
        {
            // The column count comes from the commas, so "A, B, C" gives 3. Integer division of
            // the value count by the column count gives the number of row groups: 6 values over 3
            // columns yield "(?, ?, ?), (?, ?, ?)".
            int count = columns.Split(',').Length;
            var row = "(" + string.Join(", ", Enumerable.Repeat("?", count)) + ")";
            KingTestDatabase.Execute($"INSERT INTO KingSystem.{table} ({columns}) VALUES {string.Join(", ", Enumerable.Repeat(row, values.Length / count))}", values);
        }

        /// <summary>
        /// number fills both RksNummer and RksInvoer. tegenGid, when given, is the gid of another
        /// ledger, which GetDefaultLedgerNumber follows as the offset account.
        /// </summary>
        public static void Ledger(int gid, string number, string name, int blocked = 0, int defaultSoort = 1, int? tegenGid = null) =>
            Add("tabRekeningSchema", "RksGID, RksNummer, RksInvoer, RksNaam, IsRksGeblokkeerd, DefaultSoort, TegenRksGID", gid, number, number, name, blocked, defaultSoort, tegenGid);

        public static void Vat(int code, decimal percentage, int soort, int ledgerGid, int rubriek = 0) =>
            Add("tabBtw", "BtwCode, BtwPercentage, BtwSoort, BtwRksGID, BtwRubriekAangifte", code, percentage, soort, ledgerGid, rubriek);

        /// <summary>
        /// The search code is the upper-cased name. The three optional values stay null unless
        /// given.
        /// </summary>
        public static void Creditor(int gid, string number, string name, int? vatCode = null, string vatNumber = null, string currency = null) =>
            Add("vwKMBCredStam", "NawGidje, NawFilNummer, NawFilZoekCode, VAdrNaam1, FinGegBTWCode, FinGegnawBtwNummer, FinGegValCode", gid, number, name.ToUpper(), name, vatCode, vatNumber, currency);

        /// <summary>
        /// The second name line, the address and the offset account 8000 are fixed for every
        /// debtor.
        /// </summary>
        public static void Debtor(int gid, string number, string name, int? vatCode = null) =>
            Add("vwKMBDebStam", "NawGidje, NawFilNummer, NawFilZoekCode, VAdrNaam1, VAdrNaam2, VAdrStraat, VAdrHuisnummer, VAdrPlaats, FinGegBTWCode, FinGegTegenRekening",
                gid, number, name.ToUpper(), name, "Afd. inkoop", "Markt", "12", "Utrecht", vatCode, "8000");
    }

    /// <summary>
    /// Empties the stand-in, points the program at it and resets the settings the lookups read.
    /// </summary>
    public abstract class KingTest
    {
        /// <summary>
        /// The connection string is read from the singleton on each access, so it follows whatever
        /// connection KingTestDatabase.Use set.
        /// </summary>
        protected static string Odbc => ODBCSingleton.Instance.ConnectionString;

        protected KingTest()
        {
            KingTestDatabase.Use();
            // These settings live in process-wide singletons that tests change. Resetting them
            // here, before each test, keeps one test's changes from reaching the next.
            ProcessType.Instance.ImportProcessType = ImportProcessType.ImportUBLInvoice;
            KingConfigSingleton.Instance.WarehouseReceiptMonths = 0;
            KingConfigSingleton.Instance.SetDefaultTegenrekening = false;
            KingConfigSingleton.Instance.GAccountVRName = null;
        }
    }
}
