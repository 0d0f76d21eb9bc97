/*
 * Looks up default VAT, currency and ledger values for articles, creditors and debtors in the
 * KingSystem schema over ODBC, and substitutes fixed fallbacks when a lookup finds nothing or
 * throws a handled exception. Each method opens its own connection, binds the trimmed input to a
 * positional `?` parameter, and reads one row or one scalar. Caught errors go to the shared
 * `_logger` only when `Logging` reports error logging enabled. The method then continues to its
 * fallback value. The ledger lookup chains two queries on the same table and, failing those, picks
 * a configured counter-account chosen by the current import process type.
 */
using SELVINIA.Common.Interfaces;
using SELVINIA.Common.Singletons;
using static SELVINIA.Enums.Enums;
using SELVINIA.Helpers;
using log4net;
using System;
using System.Data.SqlClient;
using System.Data.Linq;
using System.Data;
using System.Data.Odbc;

namespace SELVINIA.Common
{
    public partial class KingDatabase : IKingDatabase
    {
        /// <summary>
        /// Get KingSoftware defined VAT for a product.
        /// </summary>
        /// <param name="ArtCode">Product code</param>
        /// <param name="ConnectionString">Connection string</param>
        /// <returns>VAT code and tariff</returns>
        public static (string VATCode, decimal Tariff) GetItemDefaultKingVATCodeAndTarriff(string ArtCode, string ConnectionString)
        {
            // The using block disposes the connection even when the method returns from inside the
            // reader block.
            using (OdbcConnection scon = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (OdbcCommand scmd = scon.CreateCommand())
                    {
                        // ODBC binds `?` placeholders by position, so the name given to
                        // AddWithValue does not matter but the order of added parameters does.
                        scmd.CommandText = "SELECT tabArtikel.ArtBtwCodeInkoop, tabBtw.BtwPercentage FROM KingSystem.tabArtikel LEFT OUTER JOIN KingSystem.tabBtw ON KingSystem.tabArtikel.ArtBtwCodeInkoop = KingSystem.tabBtw.BtwCode WHERE (tabArtikel.ArtCode = ?)";
                        // A null ArtCode throws here, inside the try, and the general handler
                        // turns it into ("notset", 0).
                        scmd.Parameters.AddWithValue("ArtCode", ArtCode.Trim());
                        scon.Open();
                        using (OdbcDataReader reader = scmd.ExecuteReader())
                        {
                            // Only the first matching row is used; when there is no row, control
                            // falls through to the final return.
                            if (reader.Read())
                            {
                                // Because of the LEFT OUTER JOIN, an article whose VAT code has no
                                // tabBtw row still returns its code but with Tariff 0. A NULL code
                                // gives "notset".
                                return (VATCode: Convert.IsDBNull(reader.GetValue(0)) ? "notset" : reader.GetValue(0).ToString(), Tariff: Convert.IsDBNull(reader.GetValue(1)) ? decimal.Zero : Convert.ToDecimal(reader.GetValue(1)));
                            }
                        }
                    }
                }
                catch (OdbcException ex)
                {
                    // Unlike the general handler, this path does not return; it reaches the final
                    // return and yields the same ("notset", 0).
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
                    return (VATCode: "notset", Tariff: Decimal.Zero);
                }
            }
            return (VATCode: "notset", Tariff: Decimal.Zero);
        }

        /// <summary>
        /// Get KingSoftware defined currency code for the creditor.
        /// </summary>
        public static string GetDefaultCurrencyCode(string Type, string CreditorNumber)
        {
            // The value stays null only if the query never assigns it. That signals the caller
            // should get the "Eur" fallback.
            string currencyCode = null;
            // A blank Type or number skips the database entirely and yields "Eur".
            if (!String.IsNullOrWhiteSpace(Type) && !String.IsNullOrWhiteSpace(CreditorNumber))
            {
                using (var con = new OdbcConnection(KingDatabase.ConnectionString))
                {
                    try
                    {
                        using (OdbcCommand cmd = con.CreateCommand())
                        {
                            // Only "CRED" and "DEB" set real SQL; any other Type leaves the
                            // command text empty.
                            cmd.CommandText = "";
                            if (Type == "CRED")
                            {
                                cmd.CommandText = "SELECT vwKMBCredStam.FinGegValCode AS ValutaCode FROM KingSystem.vwKMBCredStam LEFT OUTER JOIN KingSystem.tabValuta ON KingSystem.vwKMBCredStam.FinGegValCode = KingSystem.tabValuta.ValCode WHERE (vwKMBCredStam.NawFilNummer = ?)";
                                cmd.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());
                            }
                            else if (Type == "DEB")
                            {
                                // The debtor query reuses the parameter name "CreditorNumber";
                                // only position matters for ODBC binding.
                                cmd.CommandText = "SELECT vwKMBDebStam.FinGegValCode AS ValutaCode FROM KingSystem.vwKMBDebStam LEFT OUTER JOIN KingSystem.tabValuta ON KingSystem.vwKMBDebStam.FinGegValCode = KingSystem.tabValuta.ValCode WHERE (vwKMBDebStam.NawFilNummer = ?)";
                                cmd.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());
                            }
                            con.Open();
                            // Convert.ToString maps a missing row (null) or a NULL column (DBNull)
                            // to an empty string, so after this line currencyCode is not null.
                            currencyCode = Convert.ToString(cmd.ExecuteScalar());
                        }
                    }
                    catch (OdbcException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("GetDefaultCurrencyCode", ex);
                        }
                    }
                    catch (Exception ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error("GetDefaultCurrencyCode", ex);
                        }
                        return "Eur";
                    }
                }
                // This is null only when an OdbcException occurred before the assignment, in which
                // case "Eur" is returned below.
                if (currencyCode != null)
                {
                    return currencyCode;
                }
            }
            return "Eur";
        }

        /// <summary>
        /// Get KingSoftware defined ledger number for the creditor.
        /// </summary>
        public static string GetDefaultLedgerNumber(string CreditorNumber)
        {
            // A blank number returns "" at once, without consulting the configured defaults
            // further down.
            if (String.IsNullOrWhiteSpace(CreditorNumber))
            {
                return "";
            }

            string KingSoftwareLedgerNumber = null;
            using (OdbcConnection scon = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (OdbcCommand scmd = scon.CreateCommand())
                    {
                        // Step one finds the row whose RksInvoer equals the creditor number and
                        // reads its TegenRksGID, which identifies another row of the same table.
                        scmd.CommandText = "SELECT tabRekeningSchema.TegenRksGID FROM KingSystem.tabRekeningSchema WHERE (tabRekeningSchema.RksInvoer = ?)";
                        scmd.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());
                        scon.Open();
                        var result_tegenrksgid = scmd.ExecuteScalar();
                        // ExecuteScalar gives null for no row and DBNull for a NULL column; either
                        // one skips the second lookup.
                        if (!Convert.IsDBNull(result_tegenrksgid) && result_tegenrksgid != null)
                        {
                            // A second connection is used while the first remains open until the
                            // outer using ends.
                            using (OdbcConnection tcon = new OdbcConnection(ConnectionString))
                            {
                                using (OdbcCommand tcmd = tcon.CreateCommand())
                                {
                                    // Step two maps that GID back to its RksInvoer. Example:
                                    // creditor "1600" has TegenRksGID 42, and the row with RksGID
                                    // 42 has RksInvoer "4000", so "4000" is returned.
                                    tcmd.CommandText = "SELECT tabRekeningSchema.RksInvoer FROM KingSystem.tabRekeningSchema WHERE (tabRekeningSchema.RksGID  = ?)";
                                    tcmd.Parameters.AddWithValue("result_tegenrksgid", result_tegenrksgid);
                                    tcon.Open();
                                    var result_rksinvoer = tcmd.ExecuteScalar();
                                    if (!Convert.IsDBNull(result_rksinvoer) && result_rksinvoer != null)
                                    {
                                        KingSoftwareLedgerNumber = Convert.ToString(result_rksinvoer);
                                    }
                                }
                            }
                        }
                    }
                }
                catch (OdbcException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("GetDefaultLedgerNumber", ex);
                    }
                }
                catch (InvalidOperationException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error("GetDefaultLedgerNumber", ex);
                    }
                }
            }
            // Non-null only when both queries returned a value.
            if (KingSoftwareLedgerNumber != null)
            {
                return KingSoftwareLedgerNumber;
            }

            // Purchase order and purchase return imports read the SalesInvoice setting. If that
            // setting is off or blank, they do not fall back to the general DefaultTegenrekening.
            if (ProcessType.Instance.ImportProcessType == ImportProcessType.IMPORT_PURCHASE_ORDER ||
                    ProcessType.Instance.ImportProcessType == ImportProcessType.IMPORT_PURCHASE_RETURN)
            {
                // The flag must be exactly true and the account non-blank for the default to
                // apply.
                if (KingConfigSingleton.Instance.SetDefaultTegenrekeningSalesInvoice == true && !String.IsNullOrWhiteSpace(KingConfigSingleton.Instance.DefaultTegenrekeningSalesInvoice))
                {
                    return KingConfigSingleton.Instance.DefaultTegenrekeningSalesInvoice;
                }
            }
            else if (KingConfigSingleton.Instance.SetDefaultTegenrekening == true && !String.IsNullOrWhiteSpace(KingConfigSingleton.Instance.DefaultTegenrekening))
            {
                return KingConfigSingleton.Instance.DefaultTegenrekening;
            }

            // An empty string means neither the database nor the configuration provided a ledger
            // number.
            return "";
        }
    }
}
