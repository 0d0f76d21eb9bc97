/*
 * Queries KingSystem tables over ODBC to check VAT and currency codes, list tabBoekjaar codes,
 * build the open-reference list for one ledger and load import jobs. Every method is static, opens
 * its own OdbcConnection from a connection string, binds values to the positional ? markers and
 * disposes the connection through using blocks. The methods share only ConnectionString and
 * _logger. The code checks and job loaders log OdbcException and InvalidOperationException and
 * fall back to false, a partial list or null. GetBookYearList and BookingYearIsClosed log and
 * rethrow any exception, and LoadOpenJournalRowList logs and swallows any exception. The list
 * loaders put blank entries at the front of what they return.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.Odbc;
using System.Linq;

namespace SELVINIA.Common
{
    using Enums;
    using SELVINIA.Helpers;

    public partial class KingDatabase : Interfaces.IKingDatabase
    {
        #region Methods

        /// <summary>
        /// Returns true when BtwCode is "NVT" or when it parses as an integer that matches a
        /// tabBtw.BtwCode row. Null, blank, non-numeric and unmatched codes return false, as does a
        /// caught database failure.
        /// </summary>
        public static bool CheckKingVATCodeExists(string BtwCode)
        {
            if (!string.IsNullOrWhiteSpace(BtwCode))
            {
                // The literal "NVT" is accepted without touching the database, so it counts as
                // valid even though it never reaches the numeric lookup.
                if (BtwCode == "NVT")
                {
                    return true;
                }

                var parsedBtwCode = 0;
                // A code that does not parse as Int32, such as "21a" or a value above
                // int.MaxValue, skips the query and falls through to false.
                if (int.TryParse(BtwCode, out parsedBtwCode))
                {
                    using (var connection = new OdbcConnection(ConnectionString))
                    {
                        try
                        {
                            using (var command = connection.CreateCommand())
                            {
                                command.CommandText = "SELECT tabBtw.BtwCode FROM KingSystem.tabBtw WHERE (tabBtw.BtwCode = ?)";
                                // The ODBC provider binds parameters by position to the ? markers,
                                // not by name, so the parameter's name has no effect on the match.
                                command.Parameters.AddWithValue("BtwCode", parsedBtwCode);
                                connection.Open();
                                // ExecuteScalar returns the first column of the first row, or null
                                // when no row matches, so any returned row counts as existing.
                                object o = command.ExecuteScalar();
                                if (o != null)
                                {
                                    return true;
                                }
                            }
                        }
                        catch (OdbcException ex)
                        {
                            // Only these two exception types are caught and turned into a false
                            // result. Other exception types propagate to the caller.
                            if (Logging.IsErrorLoggingEnabled())
                            {
                                _logger.Error("CheckKingVATCodeExists", ex);
                            }
                        }
                        catch (InvalidOperationException ex)
                        {
                            if (Logging.IsErrorLoggingEnabled())
                            {
                                _logger.Error("CheckKingVATCodeExists", ex);
                            }
                        }
                    }
                }
            }

            // Reached for blank input, a non-numeric code, no matching row or a caught failure.
            return false;
        }

        /// <summary>
        /// Checks case-insensitively whether a currency code exists in tabValuta. Only null skips
        /// the query, so an empty or whitespace string is still looked up.
        /// </summary>
        public static bool CheckCurrencyExists(string ValCode)
        {
            if (ValCode != null)
            {
                using (var connection = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (var command = connection.CreateCommand())
                        {
                            command.CommandText = "SELECT ValCode, OmsValuta FROM KingSystem.tabValuta WHERE (LOWER(ValCode) = ?)";
                            // Both sides are lowercased: LOWER on the column in SQL and ToLower on
                            // the argument. As a result, "eur" and "EUR" find the same row.
                            // ToLower follows the current culture's casing rules.
                            command.Parameters.AddWithValue("ValCode", ValCode.ToLower());
                            connection.Open();
                            object o = command.ExecuteScalar();
                            // A matching row gives a non-null scalar. A missing row gives null and
                            // falls through to false.
                            if (o != null)
                            {
                                return true;
                            }
                        }
                    }
                    catch (OdbcException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("CheckCurrencyExists", ex);
                        }
                    }
                    catch (InvalidOperationException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("CheckCurrencyExists", ex);
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Returns the tabBoekjaar.Code of every tabOpenstaandePost row whose invoice number and
        /// creditor code equal the trimmed arguments. It does this by joining on OspBjGID = BjGID,
        /// and a code repeats once per matching row. If either argument is blank, the list comes
        /// back empty without a query.
        /// </summary>
        public static List<string> BookingYearIsClosed(string CreditorNumber, string ExternalInvoiceID)
        {
            List<string> allBookyearCodesClosed = new List<string>();
            if (!string.IsNullOrWhiteSpace(CreditorNumber) && !string.IsNullOrWhiteSpace(ExternalInvoiceID))
            {
                using (var connection = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (var command = connection.CreateCommand())
                        {
                            command.CommandText = "SELECT KingSystem.tabBoekjaar.Code, KingSystem.tabOpenstaandePost.OspFactuurNummer, KingSystem.tabOpenstaandePost.OspRksInvoer, KingSystem.tabOpenstaandePost.OspFactuurDatum FROM KingSystem.tabOpenstaandePost, KingSystem.tabBoekjaar WHERE KingSystem.tabOpenstaandePost.OspBjGID = KingSystem.tabBoekjaar.BjGID AND (KingSystem.tabOpenstaandePost.OspFactuurNummer = ?) AND (KingSystem.tabOpenstaandePost.OspRksInvoer = ?)";
                            // The order of these two Add calls must follow the markers: invoice
                            // number first, then creditor. Because binding is positional, swapping
                            // the lines would compare each value against the wrong column.
                            command.Parameters.AddWithValue("ExternalInvoiceID", ExternalInvoiceID.Trim());
                            command.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());
                            connection.Open();

                            // Each row is read into an InvoiceInJournal with all four columns as
                            // strings. Only bookyearcode is copied into the result below.
                            List<InvoiceInJournal> bookings = new List<InvoiceInJournal>();

                            using (var reader = command.ExecuteReader())
                            {
                                while (reader.Read())
                                {
                                    bookings.Add(new InvoiceInJournal()
                                    {
                                        bookyearcode = reader.GetValue(0).ToString(),
                                        invoicenumber = reader.GetValue(1).ToString(),
                                        creditor = reader.GetValue(2).ToString(),
                                        invoicedate = reader.GetValue(3).ToString()
                                    });
                                }
                            }

                            foreach (var booking in bookings)
                            {
                                allBookyearCodesClosed.Add(booking.bookyearcode);
                            }

                            // With no matching rows, the list returned here is empty.
                            return allBookyearCodesClosed;
                        }
                    }
                    catch (Exception ex)
                    {
                        // Failures are logged and rethrown, so callers see the database error
                        // instead of an empty list.
                        if (Logging.IsErrorLoggingEnabled()) _logger.Error("BookingYearIsClosed", ex);
                        throw;
                    }
                }
            }

            // Only reached when CreditorNumber or ExternalInvoiceID is null or whitespace.
            return allBookyearCodesClosed;
        }

        /// <summary>
        /// Loads every tabBoekjaar row with no filter. The code and both date columns are turned
        /// into strings with ToString, so their text depends on the driver's value type. Errors are
        /// logged and rethrown, and no partial list is returned.
        /// </summary>
        public static List<Model.KingBookingYear> GetBookYearList()
        {
            List<Model.KingBookingYear> bookyearlist = new List<Model.KingBookingYear>();
            using (var connection = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (var command = connection.CreateCommand())
                    {
                        command.CommandText = "SELECT Code, BjBeginDatum, BjEindDatum FROM KingSystem.tabBoekjaar";
                        connection.Open();
                        using (var reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                bookyearlist.Add(new Model.KingBookingYear()
                                {
                                    Code = reader.GetValue(0).ToString(),
                                    StartDate = reader.GetValue(1).ToString(),
                                    EndDate = reader.GetValue(2).ToString()
                                });
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("GetBookYearList", ex);
                    }
                    throw;
                }
            }
            return bookyearlist;
        }

        /// <summary>
        /// Builds the selectable reference list for one ledger (RksInvoer) and a process type. A
        /// blank entry always comes first, even when LedgerNumber is blank or the query fails.
        /// HideReferenceWhenBookingMade switches between dropping whole references that have any
        /// booking on the opposite side and showing a remaining amount for references that are not
        /// fully settled.
        /// </summary>
        public static List<Model.JournalRow> LoadOpenJournalRowList(string LedgerNumber, Enums.ImportProcessType process, bool HideReferenceWhenBookingMade)
        {
            List<Model.JournalRow> allRows = new List<Model.JournalRow>();
            // rows only gets its content after the reader loop ends, so a failure anywhere before
            // that leaves it empty and the method returns just the blank entry.
            List<Model.JournalRow> rows = new List<Model.JournalRow>();

            if (!string.IsNullOrWhiteSpace(LedgerNumber))
            {
                using (var connection = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (var command = connection.CreateCommand())
                        {
                            // The query returns one summed amount per combination of reference,
                            // IsCreditBoeking flag and RksInvoer for the given ledger. It leaves
                            // out empty references and lines with JrDgbCode 'Begin', and orders by
                            // reference descending. As a result, a reference yields at most one
                            // row per flag value.
                            command.CommandText = @"SELECT DISTINCT au1.JrReferentie, SUM(au1.JrValutaBedrag) AS Expr1, au1.IsCreditBoeking, KingSystem.tabRekeningSchema.RksInvoer
                                                                    FROM KingSystem.tabRekeningSchema, KingSystem.tabJournaalRegel au1
                                                                    WHERE KingSystem.tabRekeningSchema.RksGID = au1.JrRksGID AND(KingSystem.tabRekeningSchema.RksInvoer = ?) AND (au1.JrReferentie <> '') AND (au1.JrDgbCode <> 'Begin')
                                                                    GROUP BY au1.JrReferentie, au1.IsCreditBoeking, KingSystem.tabRekeningSchema.RksInvoer
                                                                    ORDER BY au1.JrReferentie DESC";
                            // The single ? marker takes the ledger number as given, with no
                            // trimming.
                            command.Parameters.AddWithValue("LedgerNumber", LedgerNumber);

                            connection.Open();
                            using (DbDataReader reader = command.ExecuteReader())
                            {
                                while (reader.Read())
                                {
                                    if (HideReferenceWhenBookingMade)
                                    {
                                        // A DBNull sum becomes 0 in value. The display text in
                                        // combined uses the raw column text of the sum, not the
                                        // converted decimal.
                                        allRows.Add(new Model.JournalRow()
                                        {
                                            iscreditboeking = reader.GetValue(2).ToString(),
                                            rksinvoer = reader.GetValue(3).ToString(),
                                            reference = reader.GetValue(0).ToString(),
                                            value = Convert.IsDBNull(reader.GetValue(1)) ? 0 : Convert.ToDecimal(reader.GetValue(1)),
                                            combined = string.Format("{0} - {1} ex. btw", reader.GetValue(0).ToString(), reader.GetValue(1).ToString()),
                                        });
                                    }
                                    else
                                    {
                                        // The "unknown" placeholder in combined and the remaining
                                        // text are only provisional. The recalculation below
                                        // rewrites combined for the rows it keeps with a nonzero
                                        // remaining amount.
                                        allRows.Add(new Model.JournalRow()
                                        {
                                            iscreditboeking = reader.GetValue(2).ToString(),
                                            rksinvoer = reader.GetValue(3).ToString(),
                                            reference = reader.GetValue(0).ToString(),
                                            value = Convert.IsDBNull(reader.GetValue(1)) ? 0 : Convert.ToDecimal(reader.GetValue(1)),
                                            remaining = "onbekend",
                                            combined = string.Format("{0} - {1} ex. btw ({2} resterend)", reader.GetValue(0).ToString(), reader.GetValue(1).ToString(), "unknown"),
                                        });
                                    }
                                }

                                // ToList copies the list but not the rows, so rows and allRows
                                // hold the same JournalRow objects. Removing entries from rows
                                // leaves allRows intact for the lookups below, while setting
                                // combined on an item changes the object that rows shows.
                                rows = allRows.ToList();
                                if (HideReferenceWhenBookingMade)
                                {
                                    // For the two credit processes, every reference that has any
                                    // row flagged "1" is removed completely. Only references
                                    // booked solely with "0" rows stay.
                                    if (process == Enums.ImportProcessType.MakeCreditInvoice || process == Enums.ImportProcessType.MakeCreditLedger)
                                    {
                                        foreach (var item in allRows.Where(x => x.iscreditboeking == "1").ToList())
                                        {
                                            rows.RemoveAll(x => x.reference == item.reference);
                                        }
                                    }
                                    else
                                    {
                                        // For all other processes it is the reverse: any reference
                                        // with a row flagged "0" is dropped, so only references
                                        // booked solely with "1" rows stay.
                                        foreach (var item in allRows.Where(x => x.iscreditboeking == "0").ToList())
                                        {
                                            rows.RemoveAll(x => x.reference == item.reference);
                                        }
                                    }
                                }
                                else
                                {
                                    if (process == Enums.ImportProcessType.MakeCreditInvoice || process == Enums.ImportProcessType.MakeCreditLedger)
                                    {
                                        foreach (var item in allRows.ToList())
                                        {
                                            // The remaining amount is the reference's "0" sum
                                            // minus its "1" sum, with a null value counting as 0.
                                            // For example, a reference with 250 on a "0" row and
                                            // 100 on a "1" row gives 250 − 100 = 150.
                                            var remaining = allRows.Where(x => x.reference == item.reference).Sum(x => x.value.GetValueOrDefault() * (x.iscreditboeking == "1" ? -1 : 1));
                                            if (remaining == 0)
                                            {
                                                // A fully offset reference, such as 100 against 100,
                                                // is removed with all its rows. A reference with
                                                // several rows is removed once per row, which is
                                                // harmless because RemoveAll finds nothing the
                                                // second time.
                                                rows.RemoveAll(x => x.reference == item.reference);
                                            }
                                            else
                                            {
                                                // Only "0" rows get the remaining amount in their
                                                // text. From the example above, this shows "… 250
                                                // ex. btw (150 resterend)".
                                                if (item.iscreditboeking == "0")
                                                {
                                                    item.combined = string.Format("{0} - {1} ex. btw ({2} resterend)", item.reference, item.value, remaining);
                                                }
                                            }
                                        }
                                        // After the loop, every "1" row is dropped, so each
                                        // reference left is shown by its "0" row. A reference that
                                        // has only "1" rows disappears here even though its
                                        // remaining amount is nonzero.
                                        rows.RemoveAll(x => x.iscreditboeking == "1");
                                    }
                                    else
                                    {
                                        foreach (var item in allRows.ToList())
                                        {
                                            // Same sum as in the credit branch: the "0" amounts
                                            // minus the "1" amounts for this reference.
                                            var remaining = allRows.Where(x => x.reference == item.reference).Sum(x => x.value.GetValueOrDefault() * (x.iscreditboeking == "1" ? -1 : 1));
                                            if (remaining == 0)
                                            {
                                                rows.RemoveAll(x => x.reference == item.reference);
                                            }
                                            else
                                            {
                                                if (item.iscreditboeking == "1")
                                                {
                                                    // The sign is flipped so that the remaining amount
                                                    // reads as positive from the "1" side. For example,
                                                    // 300 on a "1" row and 120 on a "0" row gives
                                                    // remaining = 120 − 300 = −180, which is shown as
                                                    // 180.
                                                    item.combined = string.Format("{0} - {1} ex. btw ({2} resterend)", item.reference, item.value, remaining * -1);
                                                }
                                            }
                                        }
                                        // Here every "0" row is dropped instead, so each reference
                                        // left is shown by its "1" row.
                                        rows.RemoveAll(x => x.iscreditboeking == "0");
                                    }
                                }
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // Any exception is logged and swallowed, and the caller still gets a list
                        // containing at least the blank entry.
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("LoadOpenJournalRowList", ex);
                        }
                    }
                }
            }
            // The blank entry goes in at index 0 on every path, so the list is never empty.
            rows.Insert(0, new Model.JournalRow() { combined = "", reference = "", value = null });

            return rows;
        }

        /// <summary>
        /// Loads every job whose tabJobKop.JobkNummer is above 0 and whose import kind,
        /// ImpSoortMenuScriptNaam, equals the description of one of six KingJobType values. It does
        /// this through a four-table join, then prepends one blank entry per type. A caught failure
        /// keeps the rows read so far.
        /// </summary>
        public static List<Model.KingJob> LoadKingJobs()
        {
            var jobs = new List<Model.KingJob>();
            using (var connection = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (var command = connection.CreateCommand())
                    {
                        command.CommandText = "SELECT KingSystem.tabJobKop.JobkNummer, KingSystem.tabJobKop.JobkLogAanmaken, KingSystem.tabJobKop.JobkLogBestandsnaam, KingSystem.tabImportExportLayout.IelBestandsnaam, KingSystem.tabImportExportLayout.IelBestandsnaamFouteRecords, KingSystem.tabImportExportLayout.IelOmschrijving, KingSystem.tabImportSoort.ImpSoortMenuScriptNaam FROM KingSystem.tabImportSoort, KingSystem.tabJobRegel, KingSystem.tabImportExportLayout, KingSystem.tabJobKop WHERE KingSystem.tabImportSoort.ImpSoortGid = KingSystem.tabJobRegel.jobrImpSoortGid AND KingSystem.tabJobRegel.jobrIelGid = KingSystem.tabImportExportLayout.IelGid AND KingSystem.tabJobRegel.jobrJobkGid = KingSystem.tabJobKop.JobkGid AND ((KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?) OR (KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?) OR (KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?) OR (KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?) OR (KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?) OR (KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?)) AND (KingSystem.tabJobKop.JobkNummer > 0)";
                        // The six values fill the six ? markers in the order given. Because
                        // binding is positional, the names are labels only.
                        command.Parameters.AddWithValue("Archive", Enums.KingJobType.Archive.GetDescription());
                        command.Parameters.AddWithValue("Creditor", Enums.KingJobType.Creditor.GetDescription());
                        command.Parameters.AddWithValue("Debtor", Enums.KingJobType.Debtor.GetDescription());
                        command.Parameters.AddWithValue("Journal", Enums.KingJobType.Journal.GetDescription());
                        command.Parameters.AddWithValue("Ledger", Enums.KingJobType.Ledger.GetDescription());
                        command.Parameters.AddWithValue("ProjectMutation", Enums.KingJobType.ProjectMutation.GetDescription());
                        connection.Open();
                        using (var reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // The job number is padded to three digits, so 7 becomes "007",
                                // and combined reads "007 - <description>". MakeJoblog is true for
                                // any JobkLogAanmaken value above 0.
                                jobs.Add(new Model.KingJob()
                                {
                                    Description = reader.GetValue(5).ToString(),
                                    ErrorFilename = reader.GetValue(4).ToString(),
                                    Filename = reader.GetValue(3).ToString(),
                                    ImportType = reader.GetValue(6).ToString(),
                                    Jobnumber = Convert.ToInt32(reader.GetValue(0)).ToString("D3"),
                                    LogFilename = reader.GetValue(2).ToString(),
                                    MakeJoblog = Convert.ToInt32(reader.GetValue(1)) > 0 ? true : false,
                                    combined = string.Format("{0} - {1}", Convert.ToInt32(reader.GetValue(0)).ToString("D3"), reader.GetValue(5).ToString())
                                });
                            }
                        }
                    }
                }
                catch (OdbcException ex)
                {
                    // Only OdbcException and InvalidOperationException are caught. The blank
                    // entries below are still added after a caught failure.
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("LoadKingJobs", ex);
                    }
                }
                catch (InvalidOperationException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("LoadKingJobs", ex);
                    }
                }
            }

            // Six blank jobs go in at indexes 0 to 5, one for each type, in the order Journal,
            // Archive, Creditor, Debtor, Ledger, ProjectMutation. Their ImportType is set and
            // every other text field is empty. The database rows therefore start at index 6.
            jobs.Insert(0, new Model.KingJob { Description = "", Jobnumber = "", combined = "", ImportType = Enums.KingJobType.Journal.GetDescription() });
            jobs.Insert(1, new Model.KingJob { Description = "", Jobnumber = "", combined = "", ImportType = Enums.KingJobType.Archive.GetDescription() });
            jobs.Insert(2, new Model.KingJob { Description = "", Jobnumber = "", combined = "", ImportType = Enums.KingJobType.Creditor.GetDescription() });
            jobs.Insert(3, new Model.KingJob { Description = "", Jobnumber = "", combined = "", ImportType = Enums.KingJobType.Debtor.GetDescription() });
            jobs.Insert(4, new Model.KingJob { Description = "", Jobnumber = "", combined = "", ImportType = Enums.KingJobType.Ledger.GetDescription() });
            jobs.Insert(5, new Model.KingJob { Description = "", Jobnumber = "", combined = "", ImportType = Enums.KingJobType.ProjectMutation.GetDescription() });
            return jobs;
        }

        /// <summary>
        /// Looks up one job by number and type. It uses the ConnectionString argument, which hides
        /// the class-level ConnectionString the other methods use. It returns the first matching
        /// job, or null when the input is blank, nothing matches or a caught failure occurs.
        /// </summary>
        public static Model.KingJob GetKingJobByJobNumber(string JobNumber, Enums.KingJobType JobType, string ConnectionString)
        {
            var jobs = new List<Model.KingJob>();
            // The check runs on the trimmed JobNumber and on the string that GetDescription gives
            // for JobType. If either is null or whitespace, the method returns null without a
            // query.
            if (!string.IsNullOrWhiteSpace(JobNumber) && !string.IsNullOrWhiteSpace(JobType.GetDescription()))
            {
                using (OdbcConnection connection = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (OdbcCommand command = connection.CreateCommand())
                        {
                            // This is the LoadKingJobs query with two more conditions. JobkNummer
                            // must equal the given number, and ImpSoortMenuScriptNaam must equal
                            // JobType's description, on top of matching one of the six fixed
                            // descriptions.
                            command.CommandText = "SELECT KingSystem.tabJobKop.JobkNummer, KingSystem.tabJobKop.JobkLogAanmaken, KingSystem.tabJobKop.JobkLogBestandsnaam, KingSystem.tabImportExportLayout.IelBestandsnaam, KingSystem.tabImportExportLayout.IelBestandsnaamFouteRecords, KingSystem.tabImportExportLayout.IelOmschrijving, KingSystem.tabImportSoort.ImpSoortMenuScriptNaam FROM KingSystem.tabImportSoort, KingSystem.tabJobRegel, KingSystem.tabImportExportLayout, KingSystem.tabJobKop WHERE KingSystem.tabImportSoort.ImpSoortGid = KingSystem.tabJobRegel.jobrImpSoortGid AND KingSystem.tabJobRegel.jobrIelGid = KingSystem.tabImportExportLayout.IelGid AND KingSystem.tabJobRegel.jobrJobkGid = KingSystem.tabJobKop.JobkGid AND ((KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?) OR (KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?) OR (KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?) OR (KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?) OR (KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?) OR (KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?)) AND (KingSystem.tabJobKop.JobkNummer > 0) AND KingSystem.tabJobKop.JobkNummer = ? AND KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?";
                            command.Parameters.AddWithValue("Archive", Enums.KingJobType.Archive.GetDescription());
                            command.Parameters.AddWithValue("Creditor", Enums.KingJobType.Creditor.GetDescription());
                            command.Parameters.AddWithValue("Debtor", Enums.KingJobType.Debtor.GetDescription());
                            command.Parameters.AddWithValue("Journal", Enums.KingJobType.Journal.GetDescription());
                            command.Parameters.AddWithValue("Ledger", Enums.KingJobType.Ledger.GetDescription());
                            command.Parameters.AddWithValue("ProjectMutation", Enums.KingJobType.ProjectMutation.GetDescription());
                            // These two values fill the seventh and eighth markers. The job number
                            // is sent as trimmed text, so the database does the comparison with
                            // the numeric JobkNummer.
                            command.Parameters.AddWithValue("JobNumber", JobNumber.Trim());
                            command.Parameters.AddWithValue("JobType", JobType.GetDescription());
                            connection.Open();
                            using (var reader = command.ExecuteReader())
                            {
                                while (reader.Read())
                                {
                                    var jobDescription = reader.GetValue(5).ToString();
                                    // The number is padded to three digits, as in LoadKingJobs,
                                    // and reused for both Jobnumber and combined.
                                    var jobnumber = Convert.ToInt32(reader.GetValue(0)).ToString("D3");
                                    // Here MakeJoblog is true only when JobkLogAanmaken reads as
                                    // the text "3". Any other value, including other positive
                                    // numbers, gives false.
                                    jobs.Add(new Model.KingJob()
                                    {
                                        Description = jobDescription,
                                        ErrorFilename = reader.GetValue(4).ToString(),
                                        Filename = reader.GetValue(3).ToString(),
                                        ImportType = reader.GetValue(6).ToString(),
                                        Jobnumber = jobnumber,
                                        LogFilename = reader.GetValue(2).ToString(),
                                        MakeJoblog = reader.GetValue(1).ToString() == "3" ? true : false,
                                        combined = string.Format("{0} - {1}", jobnumber, jobDescription)
                                    });
                                }
                            }
                        }
                    }
                    catch (OdbcException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("GetKingJobByJobNumber", ex);
                        }
                    }
                    catch (InvalidOperationException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("GetKingJobByJobNumber", ex);
                        }
                    }
                }
            }
            // All matching rows are read, but only the first is returned. FirstOrDefault gives
            // null on an empty list.
            return jobs.FirstOrDefault();
        }

        #endregion Methods
    }
}
