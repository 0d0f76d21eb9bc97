// Stands in for King's job program (KingJob.exe in King's install folder, KingConfig.LocatieKingjobexe),
// as SELVINIA.King.ExportToKingService.StartKingJobs starts it:
//   KingJob.exe <administratie> <jobnummer> [<einddatum boekjaar, yyyy-MM-dd>]
// It reads the job from the administration's King database (ODBC DSN KingDataDigger_<administratie>:
// tabJobKop, tabJobRegel, tabImportSoort, tabImportExportLayout, as KingDatabase.GetKingJobByJobNumber
// reads them), imports the job's file (IelBestandsnaam, <admin> replaced) by the job's import kind
// and writes the job log (JobkLogBestandsnaam, <admin> and <job_nummer> replaced) when the job says
// "always" (JobkLogAanmaken 3) or a record failed. The files are the DataSet XML that
// ExportToKingService writes. A record that cannot be imported is skipped and logged. Exit code 0
// when the job ran, 1 when it could not run.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Odbc;
using System.Globalization;
using System.IO;
using System.Linq;

namespace KingJob
{
    internal static class Program
    {
        private static OdbcConnection db;
        private static string importFile;
        private static DateTime? yearEnd;
        private static int boekGangGid, boekGangNummer;

        private static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("KingJob <administratie> <jobnummer> [<einddatum boekjaar, yyyy-MM-dd>]");
                return 1;
            }
            string admin = args[0], jobNumber = args[1], logFile = null;
            var log = new List<string> { $"King job {jobNumber}, administratie {admin}, gestart {DateTime.Now:yyyy-MM-dd HH:mm:ss}" };
            try
            {
                if (args.Length > 2) yearEnd = DateTime.ParseExact(args[2], "yyyy-MM-dd", CultureInfo.InvariantCulture);
                using (db = new OdbcConnection($"Dsn=KingDataDigger_{admin}"))
                {
                    db.Open();
                    string kind;
                    int logMode;
                    using (var job = Command("SELECT k.JobkLogAanmaken, k.JobkLogBestandsnaam, l.IelBestandsnaam, s.ImpSoortMenuScriptNaam FROM KingSystem.tabJobKop k, KingSystem.tabJobRegel r, KingSystem.tabImportSoort s, KingSystem.tabImportExportLayout l WHERE r.jobrJobkGid = k.JobkGid AND r.jobrImpSoortGid = s.ImpSoortGid AND r.jobrIelGid = l.IelGid AND k.JobkNummer = ?", int.Parse(jobNumber)).ExecuteReader())
                    {
                        if (!job.Read())
                        {
                            Console.Error.WriteLine($"Job {jobNumber} bestaat niet in administratie {admin}");
                            return 1;
                        }
                        logMode = Convert.ToInt32(job.GetValue(0));
                        logFile = job.GetString(1).Replace("<admin>", admin).Replace("<job_nummer>", jobNumber);
                        importFile = job.GetString(2).Replace("<admin>", admin);
                        kind = job.GetString(3);
                    }
                    log.Add($"Import {kind} uit {importFile}");

                    var data = new DataSet();
                    data.ReadXml(importFile);
                    var rows = data.Tables.Count == 0 ? new DataRow[0] : data.Tables[0].Rows.Cast<DataRow>().ToArray();
                    Func<DataRow[], string> import;
                    switch (kind)
                    {
                        case "journaal": import = ImportJournalPost; break;
                        case "digitaal archiefstukken": import = r => ImportArchiveDocument(r[0]); break;
                        case "crediteuren": import = r => ImportRelation(r[0], false); break;
                        case "debiteuren": import = r => ImportRelation(r[0], true); break;
                        case "grootboekrekeningen": import = r => ImportLedger(r[0]); break;
                        default: throw new NotSupportedException($"Importsoort {kind} wordt niet ondersteund");
                    }
                    var records = kind == "journaal" ? rows.GroupBy(r => Text(r, "JournaalpostNummer")).Select(g => g.ToArray()) : rows.Select(r => new[] { r });
                    int imported = 0, failed = 0;
                    foreach (var record in records)
                    {
                        try
                        {
                            log.Add(import(record));
                            imported++;
                        }
                        catch (Refused refused)
                        {
                            log.Add("Fout: " + refused.Message);
                            failed++;
                        }
                    }
                    log.Add($"{imported + failed} records gelezen, {imported} ingelezen, {failed} fout");
                    if (logMode == 3 || failed > 0) File.WriteAllLines(logFile, log);
                    return 0;
                }
            }
            catch (Exception ex)
            {
                log.Add("Job afgebroken: " + ex.Message);
                Console.Error.WriteLine(string.Join(Environment.NewLine, log));
                if (logFile != null) File.WriteAllLines(logFile, log);
                return 1;
            }
        }

        /// <summary>
        /// One journal entry: the lines that share a JournaalpostNummer. Relation lines (RekeningSoort
        /// C or D) become open items; a line's VAT amount is booked on the account of its VAT code.
        /// </summary>
        private static string ImportJournalPost(DataRow[] lines)
        {
            DataRow first = lines[0];
            string dagboek = Text(first, "JpDgbCode"), reference = Text(first, "JrReferentie");
            DateTime boekdatum = Date(first, "Boekdatum");
            string what = $"Journaalpost {Text(first, "JournaalpostNummer")} ({reference})";
            Require(Count("SELECT COUNT(*) FROM KingSystem.tabDagboek WHERE DgbCode = ?", dagboek) > 0, $"{what}: dagboek {dagboek} bestaat niet");
            object bookYear = null;
            using (var year = Command("SELECT BjGID, BjEindDatum, BjIsGeblokkeerd FROM KingSystem.tabBoekjaar WHERE BjBeginDatum <= ? AND BjEindDatum >= ?", boekdatum, boekdatum).ExecuteReader())
            {
                if (year.Read() && (yearEnd == null || year.GetDateTime(1) == yearEnd) && Convert.ToInt32(year.GetValue(2)) == 0) bookYear = year.GetValue(0);
            }
            Require(bookYear != null, $"{what}: boekdatum {boekdatum:yyyy-MM-dd} valt niet in een open boekjaar van deze job");

            // Each line with its account (RksGID, null for relations) and, when it has VAT, the VAT account.
            var booked = new List<(DataRow Line, object RksGid, string RksInvoer, decimal Amount, bool Credit)>();
            foreach (DataRow line in lines)
            {
                string account = Text(line, "JrRksInvoer"), kind = Text(line, "RekeningSoort");
                decimal amount = Amount(line, "JrValutaBedrag"), vat = Amount(line, "JrBtwBedrag");
                bool credit = Text(line, "IsCreditBoeking") == "1";
                if (kind == "C" || kind == "D")
                {
                    Require(Count($"SELECT COUNT(*) FROM KingSystem.{(kind == "D" ? "vwKMBDebStam" : "vwKMBCredStam")} WHERE NawFilNummer = ?", account) > 0, $"{what}: {(kind == "D" ? "debiteur" : "crediteur")} {account} bestaat niet");
                    booked.Add((line, null, account, amount, credit));
                    continue;
                }
                object gid = Scalar("SELECT RksGID FROM KingSystem.tabRekeningSchema WHERE RksInvoer = ? AND IsRksGeblokkeerd = 0", account);
                Require(gid != null, $"{what}: grootboekrekening {account} bestaat niet of is geblokkeerd");
                booked.Add((line, gid, account, amount, credit));
                if (vat == 0) continue;
                string btwCode = Text(line, "JrBtwCode");
                using (var btw = Command("SELECT r.RksGID, r.RksInvoer FROM KingSystem.tabBtw b, KingSystem.tabRekeningSchema r WHERE b.BtwRksGID = r.RksGID AND b.BtwCode = ?", btwCode).ExecuteReader())
                {
                    Require(btw.Read(), $"{what}: btw-code {btwCode} heeft geen btw-rekening");
                    booked.Add((line, btw.GetValue(0), btw.GetValue(1).ToString(), vat, credit));
                }
            }

            if (boekGangGid == 0)
            {
                boekGangGid = Next("BoekGangGID", "tabBoekingsGang");
                boekGangNummer = Next("BoekGangNummer", "tabBoekingsGang");
                Execute("INSERT INTO KingSystem.tabBoekingsGang (BoekGangGID, BoekGangNummer) VALUES (?, ?)", boekGangGid, boekGangNummer);
            }
            int jpGid = Next("JpGID", "tabJournaalPost");
            string boekstuk = Text(first, "BoekstukNummer") ?? Scalar("SELECT COALESCE(MAX(BoekstukNummer), 0) + 1 FROM KingSystem.tabJournaalPost WHERE JpDgbCode = ?", dagboek).ToString();
            Execute("INSERT INTO KingSystem.tabJournaalPost (JpGID, JpNummer, JpBoekGangGID, JpDgbCode, BoekstukNummer, BoekDatum) VALUES (?, ?, ?, ?, ?, ?)",
                jpGid, Next("JpNummer", "tabJournaalPost"), boekGangGid, dagboek, boekstuk, boekdatum);
            foreach (var line in booked)
            {
                Execute("INSERT INTO KingSystem.tabJournaalRegel (JrJpGID, JrRksGID, JrRksInvoer, JrDgbCode, JrBoekStukNummer, JrReferentie, JrFactuurDatum, JrValutaBedrag, IsCreditBoeking, OmsJournaalRegel, JrTimeStamp) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)",
                    jpGid, line.RksGid, line.RksInvoer, dagboek, boekstuk, Text(line.Line, "JrReferentie"), DateOrNull(line.Line, "JrFactuurDatum"), line.Amount, line.Credit ? 1 : 0, Text(line.Line, "OmsJournaalRegel"), DateTime.Now);
                if (line.RksGid != null) continue;
                DateTime invoiceDate = Date(line.Line, "JrFactuurDatum");
                Execute("INSERT INTO KingSystem.tabOpenstaandePost (OspBjGID, OspRksInvoer, OspFactuurNummer, OspFactuurDatum) VALUES (?, ?, ?, ?)", bookYear, line.RksInvoer, Text(line.Line, "JrReferentie"), invoiceDate);
                Execute("INSERT INTO KingSystem.vwKMBCredOsp (DgbCode, RksInvoer, OspFactuurNummer, OspFactuurDatum, OspIsGeblokkeerd, LaatsteJpGid) VALUES (?, ?, ?, ?, 0, ?)", dagboek, line.RksInvoer, Text(line.Line, "JrReferentie"), invoiceDate, jpGid);
            }
            return $"{what}: geboekt in boekingsgang {boekGangNummer} als boekstuk {boekstuk}";
        }

        /// <summary>
        /// One archive document: the file is copied into the digital archive (a folder DigitaalArchief
        /// beside the import file) and linked to its relation.
        /// </summary>
        private static string ImportArchiveDocument(DataRow row)
        {
            string externId = Text(row, "DarExternID"), number = Text(row, "NawFilNummer"), source = Text(row, "DarBestandsnaam");
            string what = $"Archiefstuk {externId}";
            object nawGid = Scalar($"SELECT NawGidje FROM KingSystem.{(Text(row, "RelatieSoort") == "D" ? "vwKMBDebStam" : "vwKMBCredStam")} WHERE NawFilNummer = ?", number);
            Require(nawGid != null, $"{what}: relatie {number} bestaat niet");
            Require(source != null && File.Exists(source), $"{what}: bestand {source} bestaat niet");
            int darNummer = Next("DarNummer", "tabDigitaalArchief");
            string folder = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(importFile)), "DigitaalArchief");
            string copy = Path.Combine(folder, darNummer + "_" + Path.GetFileName(source));
            Directory.CreateDirectory(folder);
            File.Copy(source, copy, true);
            Execute("INSERT INTO KingSystem.tabDigitaalArchief (DarNummer, DarNawGid, DarBestandsnaam, DarExternID, DarAangemaaktDoor) VALUES (?, ?, ?, ?, ?)",
                darNummer, nawGid, copy, externId, Text(row, "DarAangemaaktDoor"));
            return $"{what}: ingelezen als archiefstuk {darNummer}";
        }

        /// <summary>
        /// One creditor or debtor; without a number it gets the next free one.
        /// </summary>
        private static string ImportRelation(DataRow row, bool debtor)
        {
            string view = debtor ? "vwKMBDebStam" : "vwKMBCredStam", name = Text(row, "AdrNaam1");
            string number = Text(row, "NawFilNummer") ?? Scalar($"SELECT COALESCE(MAX(CAST(NawFilNummer AS UNSIGNED)), 0) + 1 FROM KingSystem.{view}").ToString();
            string what = $"{(debtor ? "Debiteur" : "Crediteur")} {number} ({name})";
            Require(name != null, $"{what}: naam ontbreekt");
            Require(Count($"SELECT COUNT(*) FROM KingSystem.{view} WHERE NawFilNummer = ?", number) == 0, $"{what}: nummer bestaat al");
            int gid = Convert.ToInt32(Scalar("SELECT GREATEST((SELECT COALESCE(MAX(NawGid), 0) FROM KingSystem.tabNaw), (SELECT COALESCE(MAX(NawGidje), 0) FROM KingSystem.vwKMBCredStam), (SELECT COALESCE(MAX(NawGidje), 0) FROM KingSystem.vwKMBDebStam)) + 1"));
            Execute("INSERT INTO KingSystem.tabNaw (NawGid, NawKvkNummer, NawBtwNummer) VALUES (?, ?, ?)", gid, Text(row, "NawKvkNummer"), Text(row, "NawBtwNummer"));
            if (debtor)
                Execute("INSERT INTO KingSystem.vwKMBDebStam (NawGidje, NawFilNummer, NawFilZoekCode, VAdrNaam1, VAdrNaam2, VAdrStraat, VAdrHuisnummer, VAdrPlaats, FinGegBTWCode, FinGegTegenRekening, FinGegBtcNummer) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)",
                    gid, number, Text(row, "NawFilZoekcode"), name, Text(row, "AdrNaam2"), Text(row, "AdrStraat"), Text(row, "AdrHuisnummer"), Text(row, "AdrPlaats"), Text(row, "NawFilBtwCode"), Text(row, "TegenRekening"), Text(row, "NawFilBtcNummer"));
            else
                Execute("INSERT INTO KingSystem.vwKMBCredStam (NawGidje, NawFilNummer, NawFilZoekCode, VAdrNaam1, FinGegBTWCode, FinGegnawBtwNummer, FinGegTegenRekening, FinGegBtcNummer) VALUES (?, ?, ?, ?, ?, ?, ?, ?)",
                    gid, number, Text(row, "NawFilZoekcode"), name, Text(row, "NawFilBtwCode"), Text(row, "NawBtwNummer"), Text(row, "TegenRekening"), Text(row, "NawFilBtcNummer"));
            if (Text(row, "NawRekBankRekening") != null)
                Execute("INSERT INTO KingSystem.tabNawRekening (NawRekNawGid, NawRekBankRekening, NawRekIsIBAN) VALUES (?, ?, 1)", gid, Text(row, "NawRekBankRekening"));
            return $"{what}: aangemaakt";
        }

        /// <summary>
        /// One ledger account (RksInvoer: the number with its cost centre and carrier, RksNummer: the
        /// number); the kind and sides as the ledger dialog names them.
        /// </summary>
        private static string ImportLedger(DataRow row)
        {
            string invoer = Text(row, "RksInvoer"), name = Text(row, "RksNaam");
            string what = $"Grootboekrekening {invoer} ({name})";
            Require(invoer != null && name != null, $"{what}: nummer of naam ontbreekt");
            Require(Count("SELECT COUNT(*) FROM KingSystem.tabRekeningSchema WHERE RksInvoer = ?", invoer) == 0, $"{what}: bestaat al");
            Execute("INSERT INTO KingSystem.tabRekeningSchema (RksGID, RksNummer, RksInvoer, RksNaam, IsRksGeblokkeerd, DefaultSoort, DefaultBoekZijde, AfdrukZijde) VALUES (?, ?, ?, ?, 0, ?, ?, ?)",
                Next("RksGID", "tabRekeningSchema"), Text(row, "RksNummer"), invoer, name,
                Code(row, "DefaultSoort", "BAL", "ACT", "PAS", "RES", "KOS", "OPB", "DEB", "CRED"),
                Code(row, "DefaultBoekZijde", "DEB", "CRED", "GEENVOORKEUR", "DAGBOEK"),
                Code(row, "AfdrukZijde", "DEB", "CRED", "SALDO"));
            return $"{what}: aangemaakt";
        }

        private sealed class Refused : Exception
        {
            public Refused(string message) : base(message) { }
        }

        private static void Require(bool ok, string reason)
        {
            if (!ok) throw new Refused(reason);
        }

        private static string Text(DataRow row, string column)
        {
            string value = row.Table.Columns.Contains(column) && !row.IsNull(column) ? row[column].ToString().Trim() : "";
            return value == "" ? null : value;
        }

        private static decimal Amount(DataRow row, string column) => decimal.Parse(Text(row, column) ?? "0", CultureInfo.InvariantCulture);

        private static DateTime Date(DataRow row, string column) => DateTime.ParseExact(Text(row, column), "yyyy-MM-dd", CultureInfo.InvariantCulture);

        private static object DateOrNull(DataRow row, string column) => Text(row, column) == null ? (object)null : Date(row, column);

        private static object Code(DataRow row, string column, params string[] names)
        {
            string value = Text(row, column);
            if (value == null) return null;
            Require(Array.IndexOf(names, value) >= 0, $"{column} {value} is onbekend");
            return Array.IndexOf(names, value);
        }

        private static OdbcCommand Command(string sql, params object[] values)
        {
            var command = new OdbcCommand(sql, db);
            foreach (object value in values) command.Parameters.AddWithValue("?", value ?? DBNull.Value);
            return command;
        }

        private static object Scalar(string sql, params object[] values)
        {
            object value = Command(sql, values).ExecuteScalar();
            return value is DBNull ? null : value;
        }

        private static long Count(string sql, params object[] values) => Convert.ToInt64(Scalar(sql, values));

        private static void Execute(string sql, params object[] values) => Command(sql, values).ExecuteNonQuery();

        private static int Next(string column, string table) => Convert.ToInt32(Scalar($"SELECT COALESCE(MAX({column}), 0) + 1 FROM KingSystem.{table}"));
    }
}
