/*
 * Booking checks against the King accounting database: choosing a VAT code for a tariff, spotting
 * duplicate invoices and item numbers, testing whether a date lies in an open period, and reading
 * ledger and administration details. Each method opens its own ODBC connection from
 * ConnectionString, binds values to positional "?" placeholders and reads one small result. Most
 * methods catch database exceptions, log them when error logging is on, and return a neutral
 * value, so a failure reads as not found, not blocked or, for DateIsAvailable, available. The VAT
 * methods read the shared ProcessType.Instance singleton, so the process type must be set before
 * calling them.
 */
using System;
using System.Collections.Generic;
using System.Data.Odbc;
using System.Linq;
using SELVINIA.Common.Interfaces;
using SELVINIA.Helpers;
using SELVINIA.Common.Singletons;
using log4net;
using ImportProcessType = SELVINIA.Enums.Enums.ImportProcessType;

namespace SELVINIA.Common
{
    public partial class KingDatabase : IKingDatabase
    {
        /// <summary>
        /// Returns the creditor's free-field value named by GAccountPercentageVRName, read through
        /// GetCreditorVrijerubriekValue with the creditor number trimmed. It returns an empty
        /// string when the creditor number or the value is blank; the result is the value itself,
        /// not a flag.
        /// </summary>
        public static string IsGAccountPercentageSetupForThisCreditor(string CreditorNumber, string GAccountPercentageVRName)
        {
            if (!string.IsNullOrWhiteSpace(CreditorNumber))
            {
                var GAccountPercentage = GetCreditorVrijerubriekValue(CreditorNumber.Trim(), GAccountPercentageVRName);
                if (!string.IsNullOrWhiteSpace(GAccountPercentage))
                {
                    return GAccountPercentage;
                }
            }

            // A blank creditor and a blank value both end here, so callers cannot tell them apart;
            // "" means no percentage is set up.
            return "";
        }

        /// <summary>
        /// Picks the King VAT code whose percentage equals KingVattarriff by querying tabBtw for
        /// all codes of that percentage and the current VAT kind, limited to codes whose ledger
        /// account is not blocked. When several codes match, the relation's default code wins if
        /// its percentage also equals the tariff; otherwise the first row read is used. A null
        /// tariff, no match or a caught database error returns "", and a company without VAT
        /// returns "NVT" before any query runs.
        /// </summary>
        public string GetKingVATCodeRow(decimal? KingVattarriff, string CreditorNumber, bool NoneVATCompany)
        {
            if (KingVattarriff == null)
            {
                return "";
            }
            else if (NoneVATCompany == true)
            {
                return "NVT";
            }

            int BTWSoort = 0;
            // BtwSoort selects cost VAT (1) for purchase invoices (PDF and UBL, and the workflow's
            // approval, shown and edited invoices) and expense claims and delivery VAT (2) for all
            // other process types. The same split decides whether
            // the creditor's or the debtor's default is read further down.
            if (ProcessType.Instance.ImportProcessType == ImportProcessType.ImportInvoice || ProcessType.Instance.ImportProcessType == ImportProcessType.ImportUBLInvoice || ProcessType.Instance.ImportProcessType == ImportProcessType.ExpenseClaim || ProcessType.Instance.ImportProcessType == ImportProcessType.ApproveInvoice || ProcessType.Instance.ImportProcessType == ImportProcessType.ShowWorkflowInvoice || ProcessType.Instance.ImportProcessType == ImportProcessType.EditWorkflowInvoice)
            {
                //BTWKosten
                BTWSoort = 1;
            }
            else
            {
                //BTWLevering
                BTWSoort = 2;
            }

            // The using block disposes the connection on every return path, including the returns
            // from inside the try.
            using (OdbcConnection conn = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (OdbcCommand odbcCommand = conn.CreateCommand())
                    {
                        // ODBC binds parameters by position, not by name, so the order of the two
                        // AddWithValue calls must match the two "?" marks: percentage first, then
                        // BtwSoort.
                        odbcCommand.CommandText = @"SELECT tabBtw.BtwCode FROM KingSystem.tabBtw, KingSystem.tabRekeningSchema WHERE (tabBtw.BtwPercentage = ?) AND (tabBtw.BtwRksGID = tabRekeningSchema.RksGID) AND (tabBtw.BtwSoort = ?) AND (tabRekeningSchema.IsRksGeblokkeerd = 0)";
                        odbcCommand.Parameters.AddWithValue("KingVattarriff", KingVattarriff);
                        odbcCommand.Parameters.AddWithValue("BtwSoort", BTWSoort);

                        conn.Open();

                        // All matching codes are collected first because the choice below depends
                        // on how many there are. The list keeps the order in which the driver
                        // returns rows, since the query has no ORDER BY.
                        List<string> KingVattarriffList = new List<string>();
                        using (OdbcDataReader reader = odbcCommand.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                KingVattarriffList.Add(reader.GetValue(0).ToString());
                            }
                        }

                        // Example: tariff 21 returns codes "2" and "5". If the relation's default
                        // is "5" and GetPercentage("5") equals 21, "5" is returned. If the
                        // default's percentage is some other value, or there is no default, "2" is
                        // returned as the first row.
                        if (KingVattarriffList.Count > 1)
                        {
                            if (!string.IsNullOrWhiteSpace(CreditorNumber))
                            {
                                string KingVATCode = null;
                                // Purchase invoices (workflow ones included) and expense claims look up the creditor's
                                // default through GetDefaultKingVATCode, and every other process
                                // type the debtor's through GetDefaultKingVATCodeSalesInvoice.
                                // This mirrors the BtwSoort choice above.
                                if (ProcessType.Instance.ImportProcessType == ImportProcessType.ImportInvoice || ProcessType.Instance.ImportProcessType == ImportProcessType.ImportUBLInvoice || ProcessType.Instance.ImportProcessType == ImportProcessType.ExpenseClaim || ProcessType.Instance.ImportProcessType == ImportProcessType.ApproveInvoice || ProcessType.Instance.ImportProcessType == ImportProcessType.ShowWorkflowInvoice || ProcessType.Instance.ImportProcessType == ImportProcessType.EditWorkflowInvoice)
                                {
                                    KingVATCode = GetDefaultKingVATCode(CreditorNumber.Trim());
                                }
                                else
                                {
                                    KingVATCode = GetDefaultKingVATCodeSalesInvoice(CreditorNumber.Trim());
                                }
                                if (!string.IsNullOrWhiteSpace(KingVATCode))
                                {
                                    var percentage = GetPercentage(KingVATCode);

                                    if (percentage == KingVattarriff)
                                    {
                                        return KingVATCode;
                                    }
                                    else
                                    {
                                        return KingVattarriffList.FirstOrDefault();
                                    }
                                }
                                else
                                {
                                    return KingVattarriffList.FirstOrDefault();
                                }
                            }
                            else
                            {
                                return KingVattarriffList.FirstOrDefault();
                            }
                        }
                        else if (KingVattarriffList.Count == 1)
                        {
                            // With exactly one match, the relation's default is not consulted at
                            // all, even if it points to a different code.
                            return KingVattarriffList.FirstOrDefault();
                        }
                        else
                        {
                            // No code of this percentage and kind exists on an unblocked ledger
                            // account.
                            return "";
                        }

                    }
                }
                catch (OdbcException ex)
                {
                    // Errors are logged, not rethrown. Control leaves the catch and reaches the
                    // final return "", the same value as no match.
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("GetKingVATCodeRow", ex);
                    }
                }
                catch (InvalidOperationException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("GetKingVATCodeRow", ex);
                    }
                }
            }
            return "";
        }

        /// <summary>
        /// Derives a VAT code only from the relation's default code, without querying tabBtw.
        /// Unlike GetKingVATCodeRow, only ImportInvoice and ExpenseClaim use the creditor default
        /// here; every other process type, including UBL and workflow invoices, reads the
        /// sales-invoice default. A null tariff gives "", a company without VAT gives "NVT", and a
        /// blank relation number gives "".
        /// </summary>
        public string GetKingVATCode(decimal? KingVattarriff, string CreditorNumber, bool NoneVATCompany)
        {
            if (KingVattarriff == null)
            {
                return "";
            }
            else if (NoneVATCompany == true)
            {
                return "NVT";
            }

            string KingVATCode = null;
            if (!string.IsNullOrWhiteSpace(CreditorNumber))
            {
                if (ProcessType.Instance.ImportProcessType == ImportProcessType.ImportInvoice || ProcessType.Instance.ImportProcessType == ImportProcessType.ExpenseClaim)
                {
                    KingVATCode = GetDefaultKingVATCode(CreditorNumber);
                }
                else
                {
                    KingVATCode = GetDefaultKingVATCodeSalesInvoice(CreditorNumber);
                }
            }
            else
            {
                return "";
            }

            var percentage = GetPercentage(KingVATCode);

            if (!string.IsNullOrWhiteSpace(KingVATCode))
            {
                if (percentage == KingVattarriff)
                {
                    // "notset" is handled as no default: whether or not its percentage matches, it
                    // yields "".
                    if (KingVATCode != "notset")
                    {
                        return KingVATCode;
                    }
                    else
                    {
                        return "";
                    }
                }
                else
                {
                    if (KingVATCode != "notset")
                    {
                        // When the default code's percentage differs from the tariff, the code is
                        // parsed as a number and returned negated. For example, a default "21"
                        // whose percentage is not KingVattarriff gives "-21", so a mismatch comes
                        // back with a leading minus sign.
                        return Convert.ToString(Convert.ToDouble(KingVATCode) * -1);
                    }
                    else
                    {
                        return "";
                    }
                }
            }
            else
            {
                return "";
            }
        }

        /// <summary>
        /// Reports whether a journal line already exists with the same invoice reference, relation
        /// number and credit flag in the invoice's year. Any blank input, an unparsable date or a
        /// caught database error returns false, so only a database hit gives true.
        /// </summary>
        public static bool CheckInvoiceDouble(string InvoiceDate, string ExternalInvoiceID, string CreditorNumber, bool IsCreditBoeking)
        {
            // The non-short-circuit | evaluates all three checks. Each check is null-safe, so the
            // result is the same as with ||.
            if(string.IsNullOrWhiteSpace(ExternalInvoiceID) | string.IsNullOrWhiteSpace(InvoiceDate) | string.IsNullOrWhiteSpace(CreditorNumber))
            {
                return false;
            }

            // While an open item is being deleted for a booked invoice, that invoice is not
            // counted as its own duplicate. The match is on the external ID only.
            if(ProcessType.Instance.ImportProcessType == ImportProcessType.DeleteOPForBSInvoices && ExportToKingConfig.Instance.DeleteThisInvoice != null)
            {
                if(ExportToKingConfig.Instance.DeleteThisInvoice.ExternalInvoiceID == ExternalInvoiceID)
                {
                    return false;
                }
            }

            DateTime date = new DateTime();
            // DateTime.TryParse uses the current culture, so the accepted date formats follow the
            // machine's regional settings.
            if(!DateTime.TryParse(InvoiceDate, out date))
            {
                return false;
            }

            using (OdbcConnection conn = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (OdbcCommand odbcCommand = conn.CreateCommand())
                    {
                        // YEARS(JrFactuurDatum) compares only the year: any journal line from the
                        // same year with the same reference, relation and credit flag counts,
                        // whatever its day. The four values are bound by position in the order
                        // they are added below.
                        odbcCommand.CommandText = "SELECT JrBoekStukNummer FROM KingSystem.tabJournaalRegel WHERE YEARS(JrFactuurDatum) = ? AND (JrReferentie = ?) AND (JrRksInvoer = ?) AND (IsCreditBoeking = ?)";

                        odbcCommand.Parameters.AddWithValue("JrFactuurDatum", date.Year);
                        odbcCommand.Parameters.AddWithValue("JrReferentie", ExternalInvoiceID.Trim());
                        odbcCommand.Parameters.AddWithValue("JrRksInvoer", CreditorNumber.Trim());
                        // The credit flag is sent as the integer 1 or 0 rather than as a bool.
                        if (IsCreditBoeking == true)
                        {
                            odbcCommand.Parameters.AddWithValue("IsCreditBoeking", 1);
                        }
                        else
                        {
                            odbcCommand.Parameters.AddWithValue("IsCreditBoeking", 0);
                        }

                        conn.Open();

                        using (OdbcDataReader reader = odbcCommand.ExecuteReader())
                        {
                            // The first row read is enough: the method returns true at once
                            // without reading further rows.
                            while (reader.Read())
                            {
                                return true;
                            }
                        }
                    }
                }
                catch (OdbcException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("CheckInvoiceDouble", ex);
                    }
                }
                catch (InvalidOperationException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("CheckInvoiceDouble", ex);
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Reports whether the journal already has an entry with this item number in the given day
        /// book within the invoice date's year. Item numbers longer than 10 characters, checked
        /// before trimming, or a blank day book code return false without any query, as do caught
        /// database errors. Example: "ABCDEFGHIJK" has 11 characters and gives false.
        /// </summary>
        public static bool CheckItemNumberDouble(DateTime InvoiceDate, string ItemNumber, string KingDagboekCode)
        {
            if (!string.IsNullOrWhiteSpace(ItemNumber) && ItemNumber.Length <= 10 && !string.IsNullOrWhiteSpace(KingDagboekCode) && !string.IsNullOrWhiteSpace(Convert.ToString(InvoiceDate)))
            {
                using (OdbcConnection conn = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (OdbcCommand odbcCommand = conn.CreateCommand())
                        {
                            // Values are bound by position: the year, the trimmed item number,
                            // then the trimmed day book code.
                            odbcCommand.CommandText = "SELECT JpGID FROM KingSystem.tabJournaalPost WHERE YEARS(BoekDatum) = ? AND (BoekstukNummer = ?) AND (JpDgbCode = ?)";

                            odbcCommand.Parameters.AddWithValue("InvoiceDateYear", InvoiceDate.Year);
                            odbcCommand.Parameters.AddWithValue("ItemNumber", ItemNumber.Trim());
                            odbcCommand.Parameters.AddWithValue("KingDagboekCode", KingDagboekCode.Trim());

                            conn.Open();

                            using (OdbcDataReader reader = odbcCommand.ExecuteReader())
                            {
                                while (reader.Read())
                                {
                                    return true;
                                }
                            }
                        }
                    }
                    catch (OdbcException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("CheckItemNumberDouble", ex);
                        }
                    }
                    catch (InvalidOperationException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("CheckItemNumberDouble", ex);
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Returns a Dutch message when the period containing InvoiceDate, or its financial year,
        /// is blocked, and "" otherwise. DateTime.MinValue, a date with no matching period and a
        /// caught database error all return "", the same as an open date.
        /// </summary>
        public static string DateIsBlocked(DateTime InvoiceDate)
        {
            if (!string.IsNullOrWhiteSpace(Convert.ToString(InvoiceDate)) && InvoiceDate != DateTime.MinValue)
            {
                using (OdbcConnection conn = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (OdbcCommand odbcCommand = conn.CreateCommand())
                        {
                            odbcCommand.CommandText = "SELECT tabPeriode.PerIsGeblokkeerd, tabBoekjaar.BjIsGeblokkeerd FROM KingSystem.tabPeriode LEFT OUTER JOIN KingSystem.tabBoekjaar ON KingSystem.tabPeriode.PerBjGID = KingSystem.tabBoekjaar.BjGID WHERE (? >= tabPeriode.BeginDatum) AND (? <= tabPeriode.EindDatum)";

                            // The date is passed twice because the WHERE clause has two positional
                            // "?" marks, one for each end of the period range. It is sent as
                            // "yyyy-M-d" text for the database to compare against BeginDatum and
                            // EindDatum.
                            odbcCommand.Parameters.AddWithValue("InvoiceDate", InvoiceDate.ToString("yyyy-M-d"));
                            odbcCommand.Parameters.AddWithValue("InvoiceDate", InvoiceDate.ToString("yyyy-M-d"));

                            conn.Open();

                            using (OdbcDataReader reader = odbcCommand.ExecuteReader())
                            {
                                while (reader.Read())
                                {
                                    // Only the first matching period row is examined. The period
                                    // flag is checked before the year flag, so a row with both set
                                    // returns the period message. A flag counts as set only when
                                    // its text is exactly "1"; a null year flag from the outer
                                    // join reads as "".
                                    if (reader.GetValue(0).ToString() == "1")
                                    {
                                        return "Er mag niet worden geboekt op deze datum, deze is geblokkeerd in King.";
                                    }
                                    if (reader.GetValue(1).ToString() == "1")
                                    {
                                        return "Er mag niet worden geboekt in dit boekjaar, deze is geblokkeerd in King.";
                                    }
                                    return "";
                                }
                            }
                        }
                    }
                    catch (OdbcException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("DateIsBlocked", ex);
                        }
                    }
                    catch (InvalidOperationException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("DateIsBlocked", ex);
                        }
                    }
                }
            }
            return "";
        }

        /// <summary>
        /// Reports whether InvoiceDate falls inside any period defined in King, using the same
        /// range query as DateIsBlocked. Only a successful query with no rows yields false;
        /// DateTime.MinValue and caught database errors fall through to true.
        /// </summary>
        public static bool DateIsAvailable(DateTime InvoiceDate)
        {
            if (!string.IsNullOrWhiteSpace(Convert.ToString(InvoiceDate)) && InvoiceDate != DateTime.MinValue)
            {
                using (OdbcConnection conn = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (OdbcCommand odbcCommand = conn.CreateCommand())
                        {
                            odbcCommand.CommandText = "SELECT tabPeriode.BeginDatum, tabPeriode.EindDatum FROM KingSystem.tabPeriode LEFT OUTER JOIN KingSystem.tabBoekjaar ON KingSystem.tabPeriode.PerBjGID = KingSystem.tabBoekjaar.BjGID WHERE (? >= tabPeriode.BeginDatum) AND (? <= tabPeriode.EindDatum)";

                            odbcCommand.Parameters.AddWithValue("InvoiceDate", InvoiceDate.ToString("yyyy-M-d"));
                            odbcCommand.Parameters.AddWithValue("InvoiceDate", InvoiceDate.ToString("yyyy-M-d"));

                            conn.Open();

                            using (OdbcDataReader reader = odbcCommand.ExecuteReader())
                            {
                                // HasRows answers the question without reading the start and end
                                // dates that the query selects.
                                return reader.HasRows;
                            }
                        }
                    }
                    catch (OdbcException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("DateIsAvailable", ex);
                        }
                    }
                    catch (InvalidOperationException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("DateIsAvailable", ex);
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Returns the VAT number of the relation linked with function id 'B' in tabNawFile. There
        /// is no try/catch here, so connection and query exceptions reach the caller.
        /// </summary>
        public static string GetAdmiFinancialVAT()
        {
            using (OdbcConnection conn = new OdbcConnection(ConnectionString))
            {
                using (OdbcCommand odbcCommand = conn.CreateCommand())
                {
                    odbcCommand.CommandText = "SELECT tabNaw.NawBtwNummer FROM KingSystem.tabNaw LEFT OUTER JOIN KingSystem.tabNawFile ON tabNaw.NawGid = tabNawFile.NawFilNawGid WHERE (tabNawFile.NawFilFonId = 'B')";

                    conn.Open();

                    // ExecuteScalar gives the first column of the first row, or null when there is
                    // no row; Convert.ToString turns both null and DBNull into "".
                    var obj = odbcCommand.ExecuteScalar();

                    return Convert.ToString(obj);
                }
            }
        }

        /// <summary>
        /// Returns the main-address name of the relation with function id 'B', the same selection
        /// as GetAdmiFinancialVAT but read from vwNawEnContacten. DISTINCT collapses duplicate
        /// names from the contact join, and ExecuteScalar keeps only the first. No rows gives "",
        /// and exceptions are not caught here.
        /// </summary>
        public static string GetAdmiDescription()
        {
            using (OdbcConnection conn = new OdbcConnection(ConnectionString))
            {
                using (OdbcCommand odbcCommand = conn.CreateCommand())
                {
                    odbcCommand.CommandText = "SELECT DISTINCT KingSystem.vwNawEnContacten.HoofdAdrNaam FROM KingSystem.vwNawEnContacten LEFT OUTER JOIN KingSystem.tabNawFile ON vwNawEnContacten.NawGid = tabNawFile.NawFilNawGid WHERE (tabNawFile.NawFilFonId = 'B')";

                    conn.Open();

                    var obj = odbcCommand.ExecuteScalar();

                    return Convert.ToString(obj);
                }
            }
        }

        /// <summary>
        /// Reports whether the ledger account whose RksNummer equals the trimmed input has
        /// IsRksGeblokkeerd set to "1". A blank number, no such account or any caught exception
        /// returns false, the same as an unblocked account.
        /// </summary>
        public static bool IsCreditorLedgerBlocked(string Ledgernumber)
        {
            if (!string.IsNullOrWhiteSpace(Ledgernumber))
            {
                using (OdbcConnection conn = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (OdbcCommand odbcCommand = conn.CreateCommand())
                        {
                            odbcCommand.CommandText = "SELECT IsRksGeblokkeerd FROM KingSystem.tabRekeningSchema WHERE (tabRekeningSchema.RksNummer = ?)";

                            odbcCommand.Parameters.AddWithValue("Ledgernumber", Ledgernumber.Trim());

                            conn.Open();

                            var LedgerNumberStatus = odbcCommand.ExecuteScalar();

                            // ExecuteScalar returns null only when no row matches. A NULL column
                            // comes back as DBNull, which is not null; its text "" compares as not
                            // blocked.
                            if (LedgerNumberStatus != null)
                            {
                                //check status
                                if (LedgerNumberStatus.ToString() == "1")
                                {
                                    return true;
                                }
                                return false;
                            }
                        }
                    }
                    catch (OdbcException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("IsCreditorLedgerBlocked", ex);
                        }
                    }
                    catch (Exception ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("IsCreditorLedgerBlocked", ex);
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Reports whether a ledger account exists whose RksInvoer equals the trimmed input;
        /// IsCreditorLedgerBlocked matches on RksNummer instead. Any first row counts as existing,
        /// even one with a NULL value, while a blank input, no row or any caught exception returns
        /// false.
        /// </summary>
        public static bool CheckLedgerNumberExists(string Ledgernumber)
        {
            if (!string.IsNullOrWhiteSpace(Ledgernumber))
            {
                using (OdbcConnection conn = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (OdbcCommand odbcCommand = conn.CreateCommand())
                        {
                            odbcCommand.CommandText = "SELECT RksInvoer FROM KingSystem.tabRekeningSchema WHERE (tabRekeningSchema.RksInvoer = ?)";

                            odbcCommand.Parameters.AddWithValue("Ledgernumber", Ledgernumber.Trim());

                            conn.Open();

                            var LedgerNumber = odbcCommand.ExecuteScalar();

                            if (LedgerNumber != null)
                            {
                                return true;
                            }
                            return false;
                        }
                    }
                    catch (OdbcException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("CheckLedgerNumberExists", ex);
                        }
                    }
                    catch (Exception ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("CheckLedgerNumberExists", ex);
                        }
                    }
                }
            }

            // Reached for a blank ledger number and after a caught exception.
            return false;
        }
    }
}
