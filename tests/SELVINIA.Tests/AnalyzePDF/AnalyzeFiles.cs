/*
 * Base class for the analyze tests. Each test instance sets the thread to Dutch culture, points
 * the King and application test databases at a fresh folder, and fixes administration T7 with the
 * invoice import process. It also seeds four VAT codes, each with its own ledger account.
 * Subclasses then add creditors with Creditor and build input files with Pdf, Ubl and Xlsx. Every
 * file goes into that folder under a unique prefix. Dispose undoes only the culture change.
 */
using System;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Security;
using System.Threading;
using SELVINIA.Common.Model;
using SELVINIA.Common.Singletons;
using UglyToad.PdfPig.Core;
using UglyToad.PdfPig.Fonts.Standard14Fonts;
using UglyToad.PdfPig.Writer;
using static SELVINIA.Enums.Enums;

namespace SELVINIA.Tests.AnalyzePDF
{
    /// <summary>
    /// Sets up what the program has in place before it reads an invoice: a Dutch machine, the King
    /// administration (VAT codes, their ledger accounts) and the application database; and makes
    /// the files it reads: PDFs, UBL invoices and Excel sheets.
    /// </summary>
    public abstract class AnalyzeFiles : IDisposable
    {
        /// <summary>
        /// Field initialisers run before the constructor body, so this captures the caller's
        /// culture before it is switched to nl-NL, and Dispose can put it back.
        /// </summary>
        private readonly CultureInfo culture = Thread.CurrentThread.CurrentCulture;
        /// <summary>
        /// Each instance gets its own folder, created before the constructor hands it to
        /// TestDatabase.Use and before any file helper writes into it.
        /// </summary>
        protected readonly string Folder = TestDatabase.NewFolder();

        // Analyze reads the ODBC string and the high and low VAT rates when it first loads, so the
        // King rows are in place before any test touches it.
        protected AnalyzeFiles()
        {
            // Under nl-NL, decimals format with a comma, and the expected strings in the tests
            // rely on it: 0.5 shows as "0,5" and 10.5 as "10,5".
            Thread.CurrentThread.CurrentCulture = new CultureInfo("nl-NL");
            KingTestDatabase.Use();
            TestDatabase.Use(Folder);
            // This is the same administration code that Config returns, so lookups through the
            // singleton and through a KingConfig from Config reach the same rows.
            KingConfigSingleton.Instance.AdministratieCode = "T7";
            ProcessType.Instance.ImportProcessType = ImportProcessType.ImportInvoice;
            // Purchase codes 1 (21%) and 2 (9%), sales codes 3 (21%) and 4 (9%); rubric 1 is high, 2 low.
            foreach (var (code, percentage, kind, rubric) in new[] { (1, 21m, 1, 1), (2, 9m, 1, 2), (3, 21m, 2, 1), (4, 9m, 2, 2) })
            {
                // The account number is "150" plus the code, so code 1 gets account 1501 named
                // "Btw 1". RksGID equals the code.
                KingTestDatabase.Execute("INSERT INTO KingSystem.tabRekeningSchema (RksGID, RksInvoer, RksNaam, IsRksGeblokkeerd) VALUES (?, ?, ?, 0)", code, "150" + code, "Btw " + code);
                // BtwRksGID reuses the code, which links each VAT row to the account inserted just
                // above it.
                KingTestDatabase.Execute("INSERT INTO KingSystem.tabBtw (BtwCode, BtwPercentage, BtwSoort, BtwRksGID, BtwRubriekAangifte) VALUES (?, ?, ?, ?, ?)", code, percentage, kind, code, rubric);
            }
        }

        /// <summary>
        /// Only the culture is restored. The folder, its files and the seeded database rows are not
        /// touched here.
        /// </summary>
        public void Dispose()
        {
            Thread.CurrentThread.CurrentCulture = culture;
        }

        /// <summary>
        /// Each call returns a new object, so a test that passes it by ref and sees it changed does
        /// not affect later reads. Ledger matching is off and both miscellaneous-creditor settings
        /// are empty.
        /// </summary>
        protected static KingConfig Config()
        {
            return new KingConfig { AdministratieCode = "T7", OwnVATID = "NL001122334B01", NoneVATCompany = false, EnableLedgerMatching = false, SetMiscCreditor = "", DefaultMiscCreditorSalesInvoice = "" };
        }

        /// <summary>
        /// One creditor is spread over up to three King tables keyed by the same gid. The creditor
        /// view row is named "Leverancier " plus the number and has currency EUR. The relation row
        /// holds the KvK number. A bank-account row flagged as IBAN is added only when an IBAN is
        /// given.
        /// </summary>
        protected static void Creditor(int gid, string number, string iban = null, string kvk = null, string vat = null, int? vatcode = null)
        {
            KingTestDatabase.Execute("INSERT INTO KingSystem.vwKMBCredStam (NawGidje, NawFilNummer, VAdrNaam1, FinGegBTWCode, FinGegnawBtwNummer, FinGegValCode) VALUES (?, ?, ?, ?, ?, 'EUR')", gid, number, "Leverancier " + number, vatcode, vat);
            // A missing KvK number is stored as an empty string, not null.
            KingTestDatabase.Execute("INSERT INTO KingSystem.tabNaw (NawGid, NawKvkNummer) VALUES (?, ?)", gid, kvk ?? "");
            if (iban != null)
                KingTestDatabase.Execute("INSERT INTO KingSystem.tabNawRekening (NawRekNawGid, NawRekBankRekening, NawRekIsIBAN) VALUES (?, ?, 1)", gid, iban);
        }

        /// <summary>
        /// A PDF with one page per array, its lines from the top down.
        /// </summary>
        protected string Pdf(params string[][] pages)
        {
            var builder = new PdfDocumentBuilder();
            var font = builder.AddStandard14Font(Standard14Font.Helvetica);
            foreach (var lines in pages)
            {
                // 595 by 842 points is an A4 page.
                var page = builder.AddPage(595, 842);
                // Lines are 16 points apart from y = 800 downwards in 10-point Helvetica, so each
                // array entry comes back as its own text line. For example, the third line (i = 2)
                // has its baseline at 768.
                for (int i = 0; i < lines.Length; i++)
                    page.AddText(lines[i], 10, new PdfPoint(50, 800 - 16 * i), font);
            }
            // Every PDF uses the name invoice.pdf behind a fresh prefix, so one test can write
            // several.
            return Write("invoice.pdf", builder.Build());
        }

        protected string Write(string name, byte[] content)
        {
            // The GUID in N format is 32 hex digits without dashes. It keeps names unique in the
            // shared folder and leaves the given name as the suffix.
            string path = Path.Combine(Folder, Guid.NewGuid().ToString("N") + "-" + name);
            File.WriteAllBytes(path, content);
            return path;
        }

        protected string Ubl(string body)
        {
            // The body is wrapped in an Invoice root with the UBL invoice namespace as default and
            // the cac and cbc prefixes bound. Test fragments can then use cac: and cbc: elements
            // without declaring them.
            return Write("invoice.xml", System.Text.Encoding.UTF8.GetBytes(
                "<Invoice xmlns=\"urn:oasis:names:specification:ubl:schema:xsd:Invoice-2\" xmlns:cac=\"urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2\" xmlns:cbc=\"urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2\">"
                + body + "</Invoice>"));
        }

        /// <summary>
        /// An .xlsx workbook with one sheet; a string is a text cell, a number a number cell, null no cell.
        /// </summary>
        protected string Xlsx(params object[][] rows)
        {
            // The workbook is written by hand as a minimal OOXML zip. It holds the content types,
            // the package relationship, a workbook with one sheet named Factuur, the workbook
            // relationship and the sheet itself.
            string path = Path.Combine(Folder, Guid.NewGuid().ToString("N") + ".xlsx");
            using (var zip = ZipFile.Open(path, ZipArchiveMode.Create))
            {
                // Each entry's writer is disposed before the next entry is created, because a
                // ZipArchive in Create mode allows only one entry stream open at a time.
                void Put(string name, string text) { using (var w = new StreamWriter(zip.CreateEntry(name).Open())) w.Write(text); }
                const string rel = "http://schemas.openxmlformats.org/officeDocument/2006/relationships", main = "http://schemas.openxmlformats.org/spreadsheetml/2006/main";
                Put("[Content_Types].xml", "<Types xmlns=\"http://schemas.openxmlformats.org/package/2006/content-types\"><Default Extension=\"rels\" ContentType=\"application/vnd.openxmlformats-package.relationships+xml\"/><Default Extension=\"xml\" ContentType=\"application/xml\"/>"
                    + "<Override PartName=\"/xl/workbook.xml\" ContentType=\"application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml\"/><Override PartName=\"/xl/worksheets/sheet1.xml\" ContentType=\"application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml\"/></Types>");
                Put("_rels/.rels", $"<Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\"><Relationship Id=\"r1\" Type=\"{rel}/officeDocument\" Target=\"xl/workbook.xml\"/></Relationships>");
                Put("xl/workbook.xml", $"<workbook xmlns=\"{main}\" xmlns:r=\"{rel}\"><sheets><sheet name=\"Factuur\" sheetId=\"1\" r:id=\"s1\"/></sheets></workbook>");
                Put("xl/_rels/workbook.xml.rels", $"<Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\"><Relationship Id=\"s1\" Type=\"{rel}/worksheet\" Target=\"worksheets/sheet1.xml\"/></Relationships>");
                // Row r of the array becomes sheet row r + 1, and column c becomes the letter 'A'
                // + c, which covers A to Z, so rows[2][3] lands in D3. Strings become XML-escaped
                // inline string cells. Numbers are written in invariant culture, as 1.25 rather
                // than the thread's 1,25. A null leaves the cell out.
                Put("xl/worksheets/sheet1.xml", $"<worksheet xmlns=\"{main}\"><sheetData>" + string.Concat(rows.Select((row, r) => $"<row r=\"{r + 1}\">"
                    + string.Concat(row.Select((v, c) => v == null ? "" : v is string s
                        ? $"<c r=\"{(char)('A' + c)}{r + 1}\" t=\"inlineStr\"><is><t>{SecurityElement.Escape(s)}</t></is></c>"
                        : $"<c r=\"{(char)('A' + c)}{r + 1}\"><v>{Convert.ToString(v, CultureInfo.InvariantCulture)}</v></c>")) + "</row>")) + "</sheetData></worksheet>");
            }
            return path;
        }
    }
}
