/*
 * Reads lookup data from a King accounting database over ODBC, plus the King install folder from
 * the Windows registry, and returns it as lists and scalars for selection controls and VAT
 * handling. Each database method opens its own OdbcConnection from the shared connection string
 * and runs one fixed, parameterised query. It maps each row into a model object whose "combined"
 * style text joins the key and its description. ODBC and invalid-operation failures are logged
 * when error logging is enabled and are not rethrown, so callers get a partial or empty result
 * instead. Most list loaders then insert a placeholder at index 0. LoadDebtors is the one instance
 * member; the rest are static.
 */
using SELVINIA.Common.Interfaces;
using SELVINIA.Common.Model;
using SELVINIA.Common.Singletons;
using SELVINIA.Helpers;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Odbc;
using System.Linq;
using System.Text.RegularExpressions;
using static SELVINIA.Enums.Enums;

namespace SELVINIA.Common
{
    public partial class KingDatabase : IKingDatabase
    {
        /// <summary>
        /// Read from ODBCSingleton on every access, so each method connects with whatever
        /// connection string the singleton holds at the moment it is called.
        /// </summary>
        private static string ConnectionString { get { return ODBCSingleton.Instance.ConnectionString; } }

        /// <summary>
        /// Walks HKLM\Software\Quadrant\King and every subkey under it, looking at each value whose
        /// name contains "Installdir". Returns the last non-blank match found, or "" when a key is
        /// missing or nothing matches. Registry.LocalMachine follows the process's registry view,
        /// so a 32-bit process on a 64-bit system reads the redirected branch.
        /// </summary>
        public static string GetKingInstallDir()
        {
            var result = "";

            var software = Registry.LocalMachine.OpenSubKey("Software");
            if (software != null)
            {
                var quadrant = software.OpenSubKey("Quadrant");
                if (quadrant != null)
                {
                    var king = quadrant.OpenSubKey("King");
                    if (king != null)
                    {
                        RegistryKey regKey = null;

                        // The result is overwritten on each match, so with several installed
                        // subkeys the one enumerated last wins.
                        foreach (var subKeyName in king.GetSubKeyNames())
                        {
                            regKey = king.OpenSubKey(subKeyName);
                            if (regKey != null)
                            {
                                foreach (var valueName in regKey.GetValueNames())
                                {
                                    try
                                    {
                                        // string.Contains is ordinal and case-sensitive, so a
                                        // value named "InstallDir" or "INSTALLDIR" is not picked
                                        // up, while "KingInstalldir" is.
                                        if (valueName.Contains("Installdir"))
                                        {
                                            // A blank or whitespace-only value is skipped, so an
                                            // earlier non-blank match is not replaced by an empty
                                            // one.
                                            if (!string.IsNullOrWhiteSpace(regKey.GetValue(valueName).ToString()))
                                            {
                                                result = regKey.GetValue(valueName).ToString();
                                            }
                                        }
                                    }
                                    catch (Exception ex)
                                    {
                                        // A failure reading one value is logged and the loop goes
                                        // on with the next value name, so one bad entry does not
                                        // stop the search.
                                        if (Logging.IsErrorLoggingEnabled()) _logger.Error("GetKingInstallDir", ex);
                                    }
                                }
                                // Each opened subkey is closed after its values are scanned,
                                // before the next subkey is opened into the same variable.
                                regKey.Close();
                            }
                        }
                        king.Close();
                    }
                    quadrant.Close();
                }
                software.Close();
            }

            return result;
        }

        /// <summary>
        /// Returns the unblocked VAT codes for either purchase or sales, chosen from the process
        /// type, ordered by percentage. The list is always prefixed with an "NVT" entry at 0%,
        /// which GetPercentage also maps to 0.
        /// </summary>
        public static List<KingVATCode> LoadKingVATCodes(ImportProcessType process)
        {
            var vatcodes = new List<KingVATCode>();

            try
            {
                // Determine BtwSoort (1=Purchase / 2=Sale).
                int btwsoort = 0;
                // Every comparison is evaluated because of '|'. Only the purchase process types,
                // the two imports and the workflow's (approval, shown and edited invoices), map to
                // 1; every other process type, including any added later, is treated as sales.
                if (process == ImportProcessType.ImportInvoice |
                   process == ImportProcessType.ImportUBLInvoice |
                   process == ImportProcessType.ApproveInvoice |
                   process == ImportProcessType.ShowWorkflowInvoice |
                   process == ImportProcessType.EditWorkflowInvoice)
                {
                    btwsoort = 1;  // BtwSoort = 1 for purchase (inkoop).
                }
                else
                {
                    btwsoort = 2;  // BtwSoort = 2 for sale (verkoop).
                }

                // The inner try catches ODBC and invalid-operation errors from opening and
                // reading. The outer try catches everything else, such as a malformed connection
                // string rejected by the OdbcConnection constructor or a conversion error while
                // mapping a row.
                using (var conn = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            // Joins each VAT code to its ledger account through BtwRksGID = RksGID
                            // and keeps only codes whose account is not blocked. A code whose
                            // account is blocked or missing is therefore left out of the list.
                            cmd.CommandText = "SELECT tabBtw.BtwCode, tabBtw.BtwPercentage, tabRekeningSchema.RksNaam, tabRekeningSchema.IsRksGeblokkeerd " +
                                              "FROM KingSystem.tabBtw, KingSystem.tabRekeningSchema " +
                                              "WHERE tabBtw.BtwRksGID = tabRekeningSchema.RksGID AND (tabBtw.BtwSoort = ?) AND (tabRekeningSchema.IsRksGeblokkeerd = 0) " +
                                              "ORDER BY tabBtw.BtwPercentage";

                            // SQL ODBC Parameter:
                            cmd.Parameters.AddWithValue("BtwSoort", btwsoort);

                            // The connection is opened only after the command and its parameter
                            // are set up. Because it opens inside the inner try, a connection
                            // failure is logged rather than thrown.
                            conn.Open();

                            using (var reader = cmd.ExecuteReader())
                            {
                                while (reader.Read())
                                {
                                    // A NULL percentage becomes 0, but the description formats the
                                    // raw column values. For example, code "5" with 21 and account
                                    // name "Sales" gives "5 - 21% - Sales", and a NULL percentage
                                    // prints as "5 - % - Sales". Decimal formatting follows the
                                    // current culture.
                                    vatcodes.Add(new KingVATCode
                                    {
                                        vatcode = reader.GetValue(0).ToString(),
                                        vatpercentage = Convert.IsDBNull(reader.GetValue(1)) ? 0 : Convert.ToDecimal(reader.GetValue(1)),
                                        description = string.Format("{0} - {1}% - {2}", reader.GetValue(0), reader.GetValue(1), reader.GetValue(2)),
                                    });
                                }
                            }
                        }
                    }
                    catch (OdbcException odbcException)
                    {
                        if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadKingVATCodes", odbcException);
                    }
                    catch (InvalidOperationException invalidOperation)
                    {
                        if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadKingVATCodes", invalidOperation);
                    }
                }
            }
            catch (Exception err)
            {
                // If a row fails to convert here, the rows already added are kept, and the method
                // still returns them with the NVT entry in front.
                if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadKingVATCodes", err);
            }

            // Add an extra blank record to the list.
            vatcodes.Insert(0, new KingVATCode { vatcode = "NVT", vatpercentage = 0, description = "NVT - Niet van toepassing" });

            // The NVT entry is inserted even after a failure, so the list is never empty and its
            // first item always has percentage 0.
            return vatcodes;
        }

        /// <summary>
        /// Returns every payment condition ordered by number, with a blank entry first. Errors are
        /// logged at both levels of try, and whatever was read before a failure is still returned.
        /// </summary>
        public static List<PaymentCondition> LoadPaymentConditions()
        {
            List<PaymentCondition> paymentConditions = new List<PaymentCondition>();

            try
            {
                using (var conn = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = "SELECT tabBetalingsConditie.BtcNummer, tabBetalingsConditie.BtcOms " +
                                              "FROM KingSystem.tabBetalingsConditie " +
                                              "ORDER BY tabBetalingsConditie.BtcNummer";

                            conn.Open();

                            using (var reader = cmd.ExecuteReader())
                            {
                                while (reader.Read())
                                {
                                    // Combined joins the number and description, for example "14 -
                                    // Netto 14 dagen".
                                    paymentConditions.Add(new PaymentCondition
                                    {
                                        ID = reader.GetValue(0).ToString(),
                                        Description = reader.GetValue(1).ToString(),
                                        Combined = string.Format("{0} - {1}", reader.GetValue(0), reader.GetValue(1)),
                                    });
                                }
                            }
                        }
                    }
                    catch (OdbcException odbcException)
                    {
                        if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadPaymentConditions", odbcException);
                    }
                    catch (InvalidOperationException invalidOperation)
                    {
                        if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadPaymentConditions", invalidOperation);
                    }
                }
            }
            catch (Exception err)
            {
                // Catches errors the inner handlers do not cover, such as a constructor failure on
                // a bad connection string.
                if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadPaymentConditions", err);
            }

            // Add an extra blank record to the list.
            paymentConditions.Insert(0, new PaymentCondition { ID = "", Description = "", Combined = "" });

            return paymentConditions;
        }

        /// <summary>
        /// Returns all creditors ordered by name, with a blank entry first. Unlike the VAT and
        /// payment loaders there is no outer catch, so exceptions other than OdbcException and
        /// InvalidOperationException reach the caller.
        /// </summary>
        public static List<Creditor> LoadCreditors(bool shortform = false)
        {
            List<Creditor> creditors = new List<Creditor>();

            using (var conn = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        // The LEFT OUTER JOIN keeps creditors whose BTW code has no tabBtw row;
                        // their percentage is then NULL. A BTW code that matches several tabBtw
                        // rows makes the creditor appear once per matching row.
                        cmd.CommandText = "SELECT vwKMBCredStam.VAdrNaam1 AS AdrNaam1, vwKMBCredStam.NawFilNummer AS NawNummer, vwKMBCredStam.FinGegBTWCode AS BTWCode, tabBtw.BtwPercentage, " +
                                          "vwKMBCredStam.FinGegnawBtwNummer AS BTWNummer, vwKMBCredStam.FinGegTegenRekening AS DefaultTegenrekening " +
                                          "FROM KingSystem.vwKMBCredStam LEFT OUTER JOIN KingSystem.tabBtw ON KingSystem.vwKMBCredStam.FinGegBTWCode = KingSystem.tabBtw.BtwCode " +
                                          "ORDER BY AdrNaam1";

                        conn.Open();

                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // The short form shows only name and number, for example "Acme -
                                // 1001". Both forms fill the same name and id fields.
                                if (shortform)
                                {
                                    creditors.Add(new Creditor
                                    {
                                        combined = string.Format("{0} - {1}", reader.GetValue(0), reader.GetValue(1)),
                                        companyname = reader.GetValue(0).ToString(),
                                        companyid = reader.GetValue(1).ToString()
                                    });
                                }
                                else
                                {
                                    // The long form adds BTW code and percentage, for example
                                    // "Acme - 1001 - 2 - 21%". With no matching VAT row the
                                    // percentage is empty, giving "Acme - 1001 - 2 - %".
                                    creditors.Add(new Creditor
                                    {
                                        combined = string.Format("{0} - {1} - {2} - {3}%", reader.GetValue(0), reader.GetValue(1), reader.GetValue(2), reader.GetValue(3)),
                                        companyname = reader.GetValue(0).ToString(),
                                        companyid = reader.GetValue(1).ToString()
                                    });
                                }
                            }
                        }
                    }
                }
                catch (OdbcException odbcException)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadCreditors", odbcException);
                }
                catch (InvalidOperationException invalidOperation)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadCreditors", invalidOperation);
                }
            }

            // Add an extra blank record to the list so that the combobox control will show a blank item in the
            // drop down list...
            creditors.Insert(0, new Creditor() { combined = "", companyname = "", companyid = "" });

            return creditors;
        }

        /// <summary>
        /// Instance counterpart of LoadCreditors for debtors, reading extra address fields. Its
        /// column order is 0 name 1, 1 name 2, 2 number, 3 BTW code, 4 percentage, 5 default contra
        /// account, 6 street, 7 house number, 8 city, and the index-based reads below depend on it.
        /// </summary>
        public List<Debtor> LoadDebtors(bool shortform = false)
        {
            List<Debtor> debtors = new List<Debtor>();

            using (var conn = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = "SELECT vwKMBDebStam.VAdrNaam1 AS AdrNaam1, vwKMBDebStam.VAdrNaam2 AS AdrNaam2, vwKMBDebStam.NawFilNummer AS NawNummer, vwKMBDebStam.FinGegBTWCode AS BTWCode, tabBtw.BtwPercentage, " +
                                          "vwKMBDebStam.FinGegTegenRekening AS DefaultTegenrekening, vwKMBDebStam.VAdrStraat AS VAdrStraat, vwKMBDebStam.VAdrHuisnummer AS VAdrHuisnummer, vwKMBDebStam.VAdrPlaats AS VAdrPlaats " +
                                          "FROM KingSystem.vwKMBDebStam LEFT OUTER JOIN KingSystem.tabBtw ON KingSystem.vwKMBDebStam.FinGegBTWCode = KingSystem.tabBtw.BtwCode " +
                                          "ORDER BY AdrNaam1";

                        conn.Open();

                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                if (shortform)
                                {
                                    // The short and long forms differ only in the combined text;
                                    // every other field is filled the same way in both.
                                    debtors.Add(new Debtor
                                    {
                                        combined = string.Format("{0} - {1}", reader.GetValue(0), reader.GetValue(2)),
                                        companyname = reader.GetValue(0).ToString(),
                                        companyname2 = reader.GetValue(1).ToString(),
                                        companyid = reader.GetValue(2).ToString(),
                                        defaultledger = reader.GetValue(5).ToString(),
                                        streetaddress = string.Format("{0} {1}", reader.GetValue(6), reader.GetValue(7)).Trim(),
                                        city = reader.GetValue(8).ToString()
                                    });
                                }
                                else
                                {
                                    // The long form shows name, number, BTW code and percentage,
                                    // for example "Acme - 2001 - 2 - 21%".
                                    debtors.Add(new Debtor
                                    {
                                        combined = string.Format("{0} - {1} - {2} - {3}%", reader.GetValue(0), reader.GetValue(2), reader.GetValue(3), reader.GetValue(4)),
                                        companyname = reader.GetValue(0).ToString(),
                                        companyname2 = reader.GetValue(1).ToString(),
                                        companyid = reader.GetValue(2).ToString(),
                                        defaultledger = reader.GetValue(5).ToString(),
                                        streetaddress = string.Format("{0} {1}", reader.GetValue(6), reader.GetValue(7)).Trim(),
                                        city = reader.GetValue(8).ToString()
                                    });
                                }
                            }
                        }
                    }
                }
                catch (OdbcException odbcException)
                {
                    // Only ODBC and invalid-operation errors are caught here; other exceptions
                    // propagate to the caller.
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadDebtors", odbcException);
                }
                catch (InvalidOperationException invalidOperation)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadDebtors", invalidOperation);
                }
            }

            // Add an extra blank record to the list so that the combobox control will show a blank item in the
            // drop down list...
            debtors.Insert(0, new Debtor { combined = "", companyname = "", companyid = "", companyname2 = "", defaultledger = "", streetaddress = "", city = "" });

            return debtors;
        }

        /// <summary>
        /// Builds the query from ValueType. "FAC" lists every unblocked account with DefaultSoort
        /// below 6. "GREK" lists the accounts matching a creditor's G-account value or the creditor
        /// number itself. Any other value runs no query. In every case a blank entry is inserted
        /// first.
        /// </summary>
        public static List<Ledger> LoadLedgerNumbers(string ValueType, string LedgerNumber = null, string CreditorNumber = null)
        {
            List<Ledger> ledgers = new List<Ledger>();

            using (var conn = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        switch (ValueType)
                        {
                            // FAC needs no parameters and ignores LedgerNumber and CreditorNumber.
                            case "FAC":
                                cmd.CommandText = "SELECT RksInvoer, RksNaam FROM KingSystem.tabRekeningSchema WHERE (IsRksGeblokkeerd = 0) AND (DefaultSoort < 6) " +
                                                  "ORDER BY RksNummer";
                                break;
                            case "GREK":
                                string gaccountnumber = "";
                                // Without a creditor number, or when no G-account value is found
                                // for it, no command text is assigned and only the placeholder is
                                // returned.
                                if (!string.IsNullOrWhiteSpace(CreditorNumber))
                                {
                                    // Looks up the creditor's value for the field named by
                                    // KingConfigSingleton's GAccountVRName. The creditor number is
                                    // already known to be non-blank here, so the trim cannot see
                                    // null.
                                    gaccountnumber = GetCreditorVrijerubriekValue(CreditorNumber?.Trim(), KingConfigSingleton.Instance.GAccountVRName);
                                    // Logs the found value even when it is empty, which shows why
                                    // a GREK lookup returned no rows.
                                    if (Logging.IsLoggingEnabled()) _logger.Info("  Found GAccount number [" + gaccountnumber + "]");

                                    if (!string.IsNullOrWhiteSpace(gaccountnumber))
                                    {
                                        cmd.CommandText = "SELECT RksInvoer, RksNaam FROM KingSystem.tabRekeningSchema WHERE (IsRksGeblokkeerd = 0) AND (RksInvoer = ? Or RksInvoer = ?) " +
                                                          "ORDER BY RksNummer";
                                        // ODBC parameters are positional, so the first added binds
                                        // the first "?" (the G-account number) and the second
                                        // binds the creditor number. Swapping these two lines
                                        // would swap the comparisons.
                                        cmd.Parameters.AddWithValue("gaccountnumber", gaccountnumber?.Trim());
                                        cmd.Parameters.AddWithValue("CreditorNumber", CreditorNumber?.Trim());
                                    }
                                }
                                break;
                            default:
                                cmd.CommandText = "";
                                break;
                        }

                        // The connection is opened even when no query will run, so an unreachable
                        // database is still logged in that case.
                        conn.Open();

                        // An empty command text means no query was selected, and the reader step
                        // is skipped.
                        if (cmd.CommandText != "")
                        {
                            using (var reader = cmd.ExecuteReader())
                            {
                                while (reader.Read())
                                {
                                    // Combined joins the entry code and account name, for example
                                    // "8000 - Omzet".
                                    ledgers.Add(new Ledger
                                    {
                                        rksnummer = reader.GetValue(0).ToString(),
                                        rksomschrijving = reader.GetValue(1).ToString(),
                                        combined = string.Format("{0} - {1}", reader.GetValue(0), reader.GetValue(1))
                                    });
                                }
                            }
                        }
                    }
                }
                catch (OdbcException odbcException)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadLedgerNumbers", odbcException);
                }
                catch (InvalidOperationException invalidOperation)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadLedgerNumbers", invalidOperation);
                }
            }

            // Add an extra blank record to the list so that the combobox control will show a blank item in the
            // drop down list...
            ledgers.Insert(0, new Ledger { rksnummer = "", rksomschrijving = "", combined = "" });

            return ledgers;
        }

        /// <summary>
        /// Returns the distinct currency codes with their names, ordered by code. Unlike the other
        /// loaders it adds no blank entry, so the list is empty when nothing is read or the query
        /// fails.
        /// </summary>
        public static List<Currency> LoadCurrencies()
        {
            List<Currency> currencies = new List<Currency>();

            using (var conn = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = "SELECT DISTINCT ValCode, OmsValuta " +
                                          "FROM KingSystem.tabValuta ORDER BY ValCode";

                        conn.Open();

                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                currencies.Add(new Currency
                                {
                                    currencycode = reader.GetValue(0).ToString(),
                                    currencyname = reader.GetValue(1).ToString(),
                                    combined = string.Format("{0} - {1}", reader.GetValue(0), reader.GetValue(1))
                                });
                            }
                        }
                    }
                }
                catch (OdbcException odbcException)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadCurrencies", odbcException);
                }
                catch (InvalidOperationException invalidOperation)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadCurrencies", invalidOperation);
                }
            }

            return currencies;
        }

        /// <summary>
        /// Returns all cost places ordered by code, with a blank entry first. Name already contains
        /// the code, for example "100 - Sales".
        /// </summary>
        public static List<CostPlace> LoadCostPlaces()
        {
            List<CostPlace> costplaces = new List<CostPlace>();

            using (var conn = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = "SELECT KstpCode, KstpNaam, KstpZoekcode " +
                                          "FROM KingSystem.tabKostenPlaats ORDER BY KstpCode";

                        conn.Open();

                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                costplaces.Add(new CostPlace
                                {
                                    KPNumber = reader.GetValue(0).ToString(),
                                    Name = string.Format("{0} - {1}", reader.GetValue(0).ToString(), reader.GetValue(1).ToString()),
                                    SearchCode = reader.GetValue(2)?.ToString()
                                });
                            }
                        }
                    }
                }
                catch (OdbcException odbcException)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadCostPlaces", odbcException);
                }
                catch (InvalidOperationException invalidOperation)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadCostPlaces", invalidOperation);
                }
            }

            // The placeholder is inserted even after a failure, so the list always has at least
            // this entry.
            costplaces.Insert(0, new CostPlace { KPNumber = "", Name = "", SearchCode = "" });

            return costplaces;
        }

        /// <summary>
        /// Same pattern as LoadCostPlaces, reading cost carriers from tabKostenDrager.
        /// </summary>
        public static List<CostCarrier> LoadCostCarriers()
        {
            List<CostCarrier> costcarriers = new List<CostCarrier>();

            using (var conn = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = "SELECT KstdCode, KstdNaam, KstdZoekcode " +
                                          "FROM KingSystem.tabKostenDrager ORDER BY KstdCode";

                        conn.Open();

                        using (var reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                costcarriers.Add(new CostCarrier
                                {
                                    KDNumber = reader.GetValue(0).ToString(),
                                    Name = string.Format("{0} - {1}", reader.GetValue(0).ToString(), reader.GetValue(1).ToString()),
                                    SearchCode = reader.GetValue(2)?.ToString()
                                });
                            }
                        }
                    }
                }
                catch (OdbcException odbcException)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadCostCarriers", odbcException);
                }
                catch (InvalidOperationException invalidOperation)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadCostCarriers", invalidOperation);
                }
            }

            // The blank cost carrier entry always ends up at index 0.
            costcarriers.Insert(0, new CostCarrier { KDNumber = "", Name = "", SearchCode = "" });

            return costcarriers;
        }

        /// <summary>
        /// Reads BtwBoeken for the given journal code and returns true when it is 0 and false for
        /// any other number. The initial true is kept when an ODBC or invalid-operation error
        /// occurs.
        /// </summary>
        public static bool BTWHulpRekeningWithCreditor(string kingDagboekCode)
        {
            bool hulprekeningwithcreditor = true;  // Default to TRUE, which means TOTALS BOOKING!
            using (var conn = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        // In Kingboeken wordt er gebruik gemaakt van 2 manieren voor het 
                        // boeken van BTW. We hebben het dan over het boeken volgens
                        // 'Totaalbedrag' of 'Volgens Percentage'
                        cmd.CommandText = "SELECT BtwBoeken FROM KingSystem.tabDagboek WHERE DgbCode = ?";

                        // SQL ODBC Parameter:
                        cmd.Parameters.AddWithValue("kingDagboekCode", kingDagboekCode);

                        conn.Open();

                        // When no journal row matches, ExecuteScalar returns null and
                        // Convert.ToInt32(null) gives 0, so an unknown journal code also yields
                        // true.
                        int btwboeken = Convert.ToInt32(cmd.ExecuteScalar());

                        hulprekeningwithcreditor = btwboeken == 0 ? true : false;
                    }
                }
                catch (OdbcException odbcException)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("BTWHulpRekeningWithCreditor", odbcException);
                }
                catch (InvalidOperationException invalidOperation)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("BTWHulpRekeningWithCreditor", invalidOperation);
                }
            }

            return hulprekeningwithcreditor;
        }

        /// <summary>
        /// Returns the VAT percentage for a King VAT code. "notset" gives -1, so callers can tell
        /// an unset code from a real 0%. "NVT", null or blank give 0. A code containing anything
        /// besides digits and spaces, such as "A1", gives 0 without a query.
        /// </summary>
        public static decimal GetPercentage(string KingVatCode)
        {
            // Check if empty (setting up a new order?)
            if (KingVatCode == "notset") { return -1; }

            // Check NVT.
            if (KingVatCode == "NVT" | string.IsNullOrWhiteSpace(KingVatCode)) { return 0; }

            // Everything should now be a number, check if it is!
            // Check if really a VAT-Code (Numeric only???)
            if (Regex.IsMatch(KingVatCode, @"^[0-9 ]+$"))
            {
                using (var conn = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            // Only a code linked to an unblocked account counts, matching the
                            // filter in LoadKingVATCodes. If several rows match, ExecuteScalar
                            // returns the first.
                            cmd.CommandText = "SELECT tabBtw.BtwPercentage FROM KingSystem.tabBtw, KingSystem.tabRekeningSchema " +
                                              "WHERE (tabBtw.BtwCode = ?) AND (tabBtw.BtwRksGID = tabRekeningSchema.RksGID) AND (tabRekeningSchema.IsRksGeblokkeerd = 0)";

                            // SQL ODBC Parameter:
                            cmd.Parameters.AddWithValue("KingVatCode", KingVatCode);

                            conn.Open();

                            // When no row matches, ExecuteScalar returns null and
                            // Convert.ToDecimal(null) gives 0. Returning inside the using blocks
                            // still disposes the command and connection.
                            return System.Convert.ToDecimal(cmd.ExecuteScalar());  // VatPercentage.
                        }
                    }
                    catch (OdbcException odbcException)
                    {
                        // After a logged error, control falls through to the final return, so a
                        // failure reads as 0%, the same as an unknown code.
                        if (Logging.IsErrorLoggingEnabled()) _logger.Error("GetPercentage", odbcException);
                    }
                    catch (InvalidOperationException invalidOperation)
                    {
                        if (Logging.IsErrorLoggingEnabled()) _logger.Error("GetPercentage", invalidOperation);
                    }
                }
            }

            // Nothing found...
            return 0;
        }
    }
}
