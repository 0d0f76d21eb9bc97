/*
 * Static lookups against the KingSystem schema over ODBC. They map a chamber-of-commerce number,
 * IBAN or VAT number to a NawFilNummer, fetch IBANs, names, search codes and VAT codes for a
 * number, or check that a number exists. Each method opens its own connection from the shared
 * ConnectionString (the VAT-and-percentage lookup takes one as an argument), runs one query with a
 * positional ? parameter, and closes the connection through using. Most failures are logged
 * through _logger, when Logging.IsErrorLoggingEnabled allows it, and become a fallback value ("",
 * false, "notset" or an empty list) rather than an exception. The name, existence and search-code
 * lookups read ProcessType.Instance.ImportProcessType to choose between the debtor view and the
 * creditor view.
 */
using System;
using System.Collections.Generic;
using System.Data.Odbc;
using System.Linq;
using SELVINIA.Helpers;
using log4net;
using SELVINIA.DAL;
using SELVINIA.Common.Interfaces;
using SELVINIA.Enums;
using static SELVINIA.Enums.Enums;
using SELVINIA.Common.Singletons;

namespace SELVINIA.Common
{
    public partial class KingDatabase : IKingDatabase
    {
        #region Static methods

        /// <summary>
        /// Returns the NawFilNummer of the creditor whose tabNaw record has the given KvK number,
        /// or "" when the input is blank, nothing matches or the query fails. Only OdbcException
        /// and InvalidOperationException are caught; any other exception reaches the caller.
        /// </summary>
        public static string GetCreditorBasedOnKvkNumber(string KvkNumber)
        {
            // Blank or null input skips the database and falls through to the final return "".
            if (!string.IsNullOrWhiteSpace(KvkNumber))
            {

                using (var conn = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            // ODBC binds parameters by position, not by name, so this single ?
                            // takes the one value added below. When several creditors share a KvK
                            // number, ExecuteScalar returns only the first row, and the query sets
                            // no order.
                            cmd.CommandText = @"SELECT vwKMBCredStam.NawFilNummer FROM KingSystem.tabNaw RIGHT OUTER JOIN KingSystem.vwKMBCredStam ON KingSystem.tabNaw.NawGid = KingSystem.vwKMBCredStam.NawGidje WHERE tabNaw.NawKvkNummer = ?";

                            // Trimming makes leading or trailing whitespace in the input
                            // irrelevant. Inner spaces are kept.
                            cmd.Parameters.AddWithValue("KvkNumber", KvkNumber.Trim());


                            conn.Open();

                            // ExecuteScalar gives null when no row matches and DBNull when the row
                            // holds a NULL.
                            var result = cmd.ExecuteScalar();


                            // Convert.IsDBNull(null) is false, so a missing row also takes this
                            // branch. Convert.ToString(null) yields "", so both "no row" and "NULL
                            // value" end up as "".
                            if (!Convert.IsDBNull(result))
                            {

                                return Convert.ToString(result);
                            }
                            else
                            {
                                return "";
                            }
                        }
                    }
                    catch (OdbcException ex)
                    {
                        // The error is logged and swallowed. Control leaves the using block and
                        // reaches the return "" at the end.
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("GetCreditorBasedOnKvkNumber", ex);
                        }
                    }
                    catch (InvalidOperationException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("GetCreditorBasedOnKvkNumber", ex);
                        }
                    }
                }
            }
            // Reached for blank input and after any caught exception.
            return "";
        }

        /// <summary>
        /// Finds the NawFilNummer of the creditor that owns a bank account flagged as IBAN with
        /// exactly this account number. Returns "" for blank input, no match or a caught error.
        /// </summary>
        public static string FindCreditorBasedOnIBAN(string Iban)
        {
            // Spaces are stripped before matching, so "NL00 BANK 0000 0000 00" and
            // "NL00BANK000000000000" look up the same row. The stored value must itself be saved
            // without spaces to match.
            if (!string.IsNullOrWhiteSpace(Iban))
            {
                //Remove spaces
                Iban = Iban.Replace(" ", "");

                using (var conn = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            // The WHERE on tabNawRekening columns drops creditor rows without an
                            // account, so only creditors with a matching IBAN row can be returned.
                            // When several creditors share the IBAN, the first row returned wins.
                            cmd.CommandText = @"SELECT vwKMBCredStam.NawFilNummer FROM KingSystem.vwKMBCredStam LEFT OUTER JOIN KingSystem.tabNawRekening ON KingSystem.vwKMBCredStam.NawGidje = KingSystem.tabNawRekening.NawRekNawGid WHERE (tabNawRekening.NawRekIsIBAN = '1') AND (tabNawRekening.NawRekBankRekening = ?)";

                            // Trim still matters after the space removal because it also strips
                            // tabs and line breaks at the ends.
                            cmd.Parameters.AddWithValue("Iban", Iban.Trim());

                            conn.Open();

                            // Convert.ToString turns both null (no row) and DBNull into "", so one
                            // whitespace check covers every "not found" case.
                            var result = Convert.ToString(cmd.ExecuteScalar());

                            if (!string.IsNullOrWhiteSpace(result))
                            {
                                return result;
                            }
                            else
                            {
                                return "";
                            }
                        }
                    }
                    catch (OdbcException ex)
                    {
                        // Same handling as the other lookups: log when enabled, then fall through
                        // to return "".
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("FindCreditorBasedOnIBAN", ex);
                        }
                    }
                    catch (InvalidOperationException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("FindCreditorBasedOnIBAN", ex);
                        }
                    }
                }

            }
            return "";
        }

        /// <summary>
        /// Collects every IBAN-flagged account number of the given creditor, with spaces removed.
        /// The list is empty for blank input, for a creditor without IBAN accounts, or when the
        /// query fails before any row is read.
        /// </summary>
        public static List<string> FindIBANBasedOnCreditor(string CreditorNumber)
        {
            // The list is created before the guard so callers always get a non-null list.
            var ibans = new List<string>();

            if (!string.IsNullOrWhiteSpace(CreditorNumber))
            {
                using (var conn = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = @"SELECT tabNawRekening.NawRekBankRekening FROM KingSystem.vwKMBCredStam LEFT OUTER JOIN KingSystem.tabNawRekening ON KingSystem.vwKMBCredStam.NawGidje = KingSystem.tabNawRekening.NawRekNawGid WHERE (vwKMBCredStam.NawFilNummer = ?) AND (tabNawRekening.NawRekIsIBAN = '1')";

                            // Unlike the other lookups, the creditor number is passed without
                            // Trim, so surrounding whitespace makes the match fail.
                            cmd.Parameters.AddWithValue("CreditorNumber", CreditorNumber);
                            conn.Open();

                            using (var dr = cmd.ExecuteReader())
                            {
                                while (dr.Read())
                                {
                                    // Spaces are stripped so the values have the same shape that
                                    // FindCreditorBasedOnIBAN expects as input. A NULL account
                                    // number becomes "" through DBNull.ToString().
                                    ibans.Add(dr.GetValue(0).ToString().Replace(" ", ""));
                                }
                            }
                        }
                    }
                    catch (OdbcException ex)
                    {
                        // When reading fails partway through, the IBANs already added stay in the
                        // returned list.
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("FindCreditorBasedOnIBAN", ex);
                        }
                    }
                    catch (InvalidOperationException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("FindCreditorBasedOnIBAN", ex);
                        }
                    }
                }

            }
            return ibans;
        }

        /// <summary>
        /// Maps a VAT number to a creditor NawFilNummer. It first tries the number with its country
        /// prefix, then again with country codes removed. Returns "" for null input, for input that
        /// is empty or only "NL", when neither query matches, or on any error.
        /// </summary>
        public static string CheckVATNumberExists(string VatNumber)
        {
            try
            {
                // A null VAT number skips all work and reaches the final return "".
                if (VatNumber != null)
                {
                    // Removing every "NL" and comparing to "" rejects "" and inputs made only of
                    // "NL". Whitespace-only input still passes and is queried.
                    if (VatNumber.Replace("NL", "") != "")
                    {
                        //We haven't received full VAT number
                        if (!VatNumber.Contains("NL") && VatNumber.Length < 13)
                        {
                            //We are processing only dutch currently
                            if (!VatNumber.Contains("DE") && !VatNumber.Contains("GB") && !VatNumber.Contains("FR"))
                            {
                                // Bare numbers get a Dutch prefix. For example "123456789B01" (12
                                // characters, no country code) becomes "NL123456789B01". An input
                                // of 13 or more characters without a code is left as it is. The
                                // Contains checks are case-sensitive, so "nl" does not count as a
                                // prefix.
                                VatNumber = "NL" + VatNumber;
                            }
                        }

                        // temp stays null if the first query throws, which lets the second attempt
                        // still run.
                        string temp = null;

                        using (var db = new OdbcConnection(ConnectionString))
                        {
                            try
                            {
                                using (var cmd = db.CreateCommand())
                                {
                                    // The first attempt compares the prefixed number against
                                    // FinGegnawBtwNummer exactly.
                                    cmd.CommandText = @"SELECT vwKMBCredStam.NawFilNummer AS NawNummer FROM KingSystem.vwKMBCredStam WHERE (vwKMBCredStam.FinGegnawBtwNummer = ?)";

                                    // Dots and spaces are removed, so "NL 1234.56.789 B01" is sent
                                    // as "NL123456789B01".
                                    cmd.Parameters.AddWithValue("VatNumber", VatNumber.Replace(".", "").Replace(" ", ""));

                                    db.Open();

                                    // Convert.ToString turns a missing row or NULL into "", which
                                    // the whitespace check below treats as not found.
                                    temp = Convert.ToString(cmd.ExecuteScalar());
                                }

                            }
                            catch (OdbcException ex)
                            {
                                if (Logging.IsErrorLoggingEnabled())
                                {
                                    _logger.Error("CheckVATNumberExists", ex);
                                }
                            }
                            catch (InvalidOperationException ex)
                            {
                                if (Logging.IsErrorLoggingEnabled())
                                {
                                    _logger.Error("CheckVATNumberExists", ex);
                                }
                            }
                        }

                        // A hit on the prefixed form returns at once, and the second query is
                        // skipped.
                        if (!string.IsNullOrWhiteSpace(temp))
                        {
                            return temp;
                        }

                        try
                        {
                            using (var db = new OdbcConnection(ConnectionString))
                            {
                                try
                                {
                                    using (var cmd = db.CreateCommand())
                                    {
                                        // The second attempt covers records whose VAT number is
                                        // stored without a country code.
                                        cmd.CommandText = @"SELECT vwKMBCredStam.NawFilNummer AS NawNummer FROM KingSystem.vwKMBCredStam WHERE (vwKMBCredStam.FinGegnawBtwNummer = ?)";

                                        // Replace removes every occurrence of NL, DE, GB and FR,
                                        // not only the leading one. "NL123456789B01" is sent as
                                        // "123456789B01", but any of these letter pairs inside the
                                        // number is removed as well.
                                        cmd.Parameters.AddWithValue("VatNumber", VatNumber.Replace(".", "").Replace(" ", "").Replace("NL", "").Replace("DE", "").Replace("GB", "").Replace("FR", ""));

                                        db.Open();
                                        temp = Convert.ToString(cmd.ExecuteScalar());
                                    }

                                }
                                catch (OdbcException ex)
                                {
                                    if (Logging.IsErrorLoggingEnabled())
                                    {
                                        _logger.Error("CheckVATNumberExists", ex);
                                    }
                                }
                                catch (InvalidOperationException ex)
                                {
                                    if (Logging.IsErrorLoggingEnabled())
                                    {
                                        _logger.Error("CheckVATNumberExists", ex);
                                    }
                                }

                            }

                            // If this attempt also finds nothing, execution continues to the final
                            // return "".
                            if (!string.IsNullOrWhiteSpace(temp))
                            {
                                return temp;
                            }
                        }
                        catch (Exception ex)
                        {
                            // This outer catch handles errors outside the inner try, such as a
                            // failure while the second connection is being created.
                            if (Logging.IsErrorLoggingEnabled())
                            {
                                _logger.Error("CheckVATNumberExists", ex);
                            }
                        }

                    }
                }

            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled())
                {
                    // The outermost handler catches any exception in the method, so
                    // CheckVATNumberExists never throws to its caller.
                    _logger.Error("CheckVATNumberExists", ex);
                }
                return "";
            }
            return "";
        }

        /// <summary>
        /// Returns the VAdrNaam1 name of the given number from the debtor or creditor view. Returns
        /// "" for blank input, when no row matches or when a caught error occurs.
        /// </summary>
        public static string GetCompanyName(string CreditorNumber)
        {
            if (string.IsNullOrWhiteSpace(CreditorNumber))
            {
                return "";
            }

            // result stays null only if an exception is caught before the assignment.
            // Convert.ToString never yields null.
            string result = null;
            using (var conn = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        // CommandText is reset and then set in both branches below, so one of the
                        // two queries always runs.
                        cmd.CommandText = "";

                        // For the Customers and prestashop_customers import types the number is
                        // looked up in the debtor view vwKMBDebStam. For every other import type
                        // it is looked up in the creditor view.
                        if (ProcessType.Instance.ImportProcessType == ImportProcessType.Customers || ProcessType.Instance.ImportProcessType == ImportProcessType.prestashop_customers)
                        {
                            cmd.CommandText = @"SELECT vwKMBDebStam.VAdrNaam1 FROM KingSystem.vwKMBDebStam WHERE (vwKMBDebStam.NawFilNummer = ?)";
                            cmd.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());
                        }
                        else
                        {
                            cmd.CommandText = @"SELECT vwKMBCredStam.VAdrNaam1 FROM KingSystem.vwKMBCredStam WHERE (vwKMBCredStam.NawFilNummer = ?)";
                            cmd.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());
                        }

                        conn.Open();

                        // A missing row or a NULL name both become "" here.
                        result = Convert.ToString(cmd.ExecuteScalar());
                    }
                }
                catch (OdbcException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("GetCompanyName", ex);
                    }
                }
                catch (InvalidOperationException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("GetCompanyName", ex);
                    }

                }
            }
            // After a caught error, result is null and the caller gets "" just as for an unknown
            // number.
            if (result != null)
            {
                return result;
            }
            return "";
        }

        /// <summary>
        /// Reports whether the number has a row in the debtor or creditor view, chosen by import
        /// type as in GetCompanyName. Blank input and caught errors give false.
        /// </summary>
        public static bool CheckCreditorExists(string CreditorNumber)
        {
            if (string.IsNullOrWhiteSpace(CreditorNumber))
            {
                return false;
            }

            string result = null;
            using (var conn = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = "";

                        // Uses the same view choice as GetCompanyName, so under a customer import
                        // this checks debtors, not creditors.
                        if (ProcessType.Instance.ImportProcessType == ImportProcessType.Customers || ProcessType.Instance.ImportProcessType == ImportProcessType.prestashop_customers)
                        {
                            cmd.CommandText = @"SELECT vwKMBDebStam.VAdrNaam1 FROM KingSystem.vwKMBDebStam WHERE (vwKMBDebStam.NawFilNummer = ?)";
                            cmd.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());
                        }
                        else
                        {
                            cmd.CommandText = @"SELECT vwKMBCredStam.VAdrNaam1 FROM KingSystem.vwKMBCredStam WHERE (vwKMBCredStam.NawFilNummer = ?)";
                            cmd.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());
                        }

                        conn.Open();

                        var scalar = cmd.ExecuteScalar();
                        // Only a missing row (null from ExecuteScalar) stays null. A row whose
                        // VAdrNaam1 is NULL becomes "", which is non-null, so the number still
                        // counts as existing.
                        result = scalar == null ? null : Convert.ToString(scalar);
                    }
                }
                catch (OdbcException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("CheckCreditorExists", ex);
                    }
                }
                catch (InvalidOperationException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("CheckCreditorExists", ex);
                    }

                }
            }
            // result is null both for a missing row and after a caught exception, so both give
            // false.
            if (result != null)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the NawFilZoekCode search code of the number from the debtor or creditor view,
        /// chosen by import type. Returns "" for blank input, no row, a NULL code or a caught
        /// error.
        /// </summary>
        public static string GetCompanyShortCode(string CreditorNumber)
        {
            if (string.IsNullOrWhiteSpace(CreditorNumber))
            {
                return "";
            }

            string result = null;
            using (var conn = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = "";

                        if (ProcessType.Instance.ImportProcessType == ImportProcessType.Customers || ProcessType.Instance.ImportProcessType == ImportProcessType.prestashop_customers)
                        {
                            cmd.CommandText = @"SELECT vwKMBDebStam.NawFilZoekCode FROM KingSystem.vwKMBDebStam WHERE (vwKMBDebStam.NawFilNummer = ?)";
                            cmd.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());
                        }
                        else
                        {
                            cmd.CommandText = @"SELECT vwKMBCredStam.NawFilZoekCode FROM KingSystem.vwKMBCredStam WHERE (vwKMBCredStam.NawFilNummer = ?)";
                            cmd.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());
                        }

                        conn.Open();

                        // A missing row and a NULL code both become "" through Convert.ToString.
                        result = Convert.ToString(cmd.ExecuteScalar());
                    }
                }
                catch (OdbcException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("GetCompanyShortCode", ex);
                    }
                }
                catch (InvalidOperationException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("GetCompanyShortCode", ex);
                    }

                }
            }
            // result is null only when an exception interrupted the query, which is then reported
            // as "".
            if (result != null)
            {
                return result;
            }
            return "";
        }

        /// <summary>
        /// Returns the creditor's default FinGegBTWCode. Returns "notset" when the code is NULL or
        /// a query error occurs, and "" when no creditor row matches.
        /// </summary>
        public static string GetDefaultKingVATCode(string CreditorNumber)
        {
            // There is no blank check here. A null CreditorNumber makes Trim throw inside the try,
            // and the general catch turns that into "notset".
            string result = null;
            using (var conn = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = @"SELECT vwKMBCredStam.FinGegBTWCode AS BTWCode FROM KingSystem.vwKMBCredStam LEFT OUTER JOIN KingSystem.tabBtw ON KingSystem.vwKMBCredStam.FinGegBTWCode = KingSystem.tabBtw.BtwCode WHERE (vwKMBCredStam.NawFilNummer = ?)";

                        cmd.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());

                        conn.Open();

                        var DBResult = cmd.ExecuteScalar();

                        // A NULL code returns "notset" directly. A missing row gives null from
                        // ExecuteScalar instead, which is not DBNull and becomes "" below.
                        if (Convert.IsDBNull(DBResult))
                        {
                            return "notset";
                        }
                        result = Convert.ToString(DBResult);
                    }
                }
                catch (OdbcException ex)
                {
                    // After an OdbcException result stays null, so the method ends with "notset".
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("GetDefaultKingVATCode", ex);
                    }
                }
                catch (Exception ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("GetDefaultKingVATCode", ex);
                    }
                    // Any other exception, including a null argument, returns "notset" at once
                    // after logging.
                    return "notset";
                }
            }
            if (result != null)
            {
                return result;
            }
            return "notset";
        }

        /// <summary>
        /// Same lookup as GetDefaultKingVATCode, but always against the debtor view vwKMBDebStam,
        /// regardless of the import type.
        /// </summary>
        public static string GetDefaultKingVATCodeSalesInvoice(string CreditorNumber)
        {
            string result = null;
            using (var conn = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = @"SELECT vwKMBDebStam.FinGegBTWCode AS BTWCode FROM KingSystem.vwKMBDebStam LEFT OUTER JOIN KingSystem.tabBtw ON KingSystem.vwKMBDebStam.FinGegBTWCode = KingSystem.tabBtw.BtwCode WHERE (vwKMBDebStam.NawFilNummer = ?)";

                        cmd.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());

                        conn.Open();

                        // There is no DBNull check here, so a NULL code and a missing row both
                        // come back as "" rather than "notset".
                        result = Convert.ToString(cmd.ExecuteScalar());
                    }
                }
                catch (OdbcException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("GetDefaultKingVATCodeSalesInvoice", ex);
                    }
                }
                catch (Exception)
                {
                    // Exceptions other than OdbcException, such as a null CreditorNumber, return
                    // "notset" without being logged.
                    return "notset";
                }
            }
            if (result != null)
            {
                return result;
            }
            return "notset";
        }


        /// <summary>
        /// Returns the creditor's default VAT code together with the matching tabBtw.BtwPercentage
        /// in one query. It uses the ConnectionString passed in, which hides the shared one inside
        /// this method.
        /// </summary>
        public static (string FinGegBTWCode, decimal BtwPercentage) GetDefaultKingVATCodeAndTarriff(string CreditorNumber, string ConnectionString)
        {
            using (var conn = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        // The LEFT OUTER JOIN keeps the creditor row even when its code has no
                        // tabBtw entry. The percentage is then NULL.
                        cmd.CommandText = @"SELECT vwKMBCredStam.FinGegBTWCode, tabBtw.BtwPercentage FROM KingSystem.vwKMBCredStam LEFT OUTER JOIN KingSystem.tabBtw ON KingSystem.vwKMBCredStam.FinGegBTWCode = KingSystem.tabBtw.BtwCode WHERE (vwKMBCredStam.NawFilNummer = ?)";

                        cmd.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());

                        conn.Open();

                        using (var dr = cmd.ExecuteReader())
                        {
                            // Only the first row is read. When no creditor matches, execution
                            // skips to the final ("notset", 0).
                            if (dr.Read())
                            {
                                // Each column falls back on its own. A code with no tabBtw row
                                // gives (code, 0), and a NULL code with a known percentage gives
                                // ("notset", percentage).
                                return
                                    (
                                    !Convert.IsDBNull(dr.GetValue(0))?dr.GetValue(0).ToString():"notset",
                                    !Convert.IsDBNull(dr.GetValue(1)) ? Convert.ToDecimal(dr.GetValue(1)) : 0);
                            }
                        }

                    }
                }
                catch (OdbcException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        // After an OdbcException execution falls out of the using block and
                        // returns ("notset", 0) at the end.
                        _logger.Error("GetDefaultKingVATCode", ex);
                    }
                }
                catch (Exception ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("GetDefaultKingVATCode", ex);
                    }
                    // Any other exception, including a null CreditorNumber reaching Trim, returns
                    // the same fallback pair after logging.
                    return ("notset", 0);
                }
            }
            // Reached when no row matched or an OdbcException was caught.
            return ("notset", 0);
        }

        #endregion
    }
}
