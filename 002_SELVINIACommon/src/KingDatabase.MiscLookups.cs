/*
 * Reads lookup data from KingSystem tables over ODBC and turns each result into plain values,
 * strings, tuples or small model lists. Each method opens its own OdbcConnection and command
 * inside using blocks and binds the ? markers in the SQL by position, so calls share no connection
 * or reader state. Most methods use KingDatabase.ConnectionString. The two warehouse-receipt
 * methods and GetNumberOfDecimals take a connection string argument, and CalculateCurrencyValue,
 * the only instance method, uses ODBCSingleton. Errors are logged when error logging is enabled
 * and turn into a fallback result: an empty or partial list, an empty string, 0 or a default enum
 * value.
 */
#pragma warning disable CS1591, CS0659, CS0169, CS0114, CS1570, CS1584, IDE1006
using System;
using System.Collections.Generic;
using System.Data.Odbc;
using System.Linq;
using log4net;
using SELVINIA.Helpers;
using SELVINIA.Common.Interfaces;
using SELVINIA.Common.Singletons;
using SELVINIA.Common.Model;
using static SELVINIA.Enums.Enums;

namespace SELVINIA.Common
{
    /// <summary>
    /// functies voor diverse db actions
    /// </summary>
    public partial class KingDatabase : IKingDatabase
    {
        /// logfunctie voor deze class
        private static ILog _logger = LogManager.GetLogger("KingDatabase");

        /// <summary>
        /// Returns one entry per receipt number holding the summed JrValutaBedrag of its matching
        /// non-credit journal lines, skipping receipts whose number text appears in
        /// WarehouseReceiptIDExcludeList. The list is created before the try, so an OdbcException
        /// or InvalidOperationException returns whatever rows were added before the failure, or an
        /// empty list.
        /// </summary>
        public static List<KingDatabase.RemainingForWarehouseReceipt> GetRemainingForWarehouseReceipt(string CreditorNumber, string LedgerNumber, string ConnectionString, List<string> WarehouseReceiptIDExcludeList)
        {
            // A journal line belongs to a receipt when JrReferentie equals MohkFactuurnummer and
            // OmsJournaalRegel contains MohkNummer cast to CHAR. The three ? markers are, in
            // order, MohaNawFilNummer, RksInvoer and the lowest MohkOntvangstDatum. Only lines
            // with IsCreditBoeking = 0 from journals whose DagboekSoort is not 5 are summed, and
            // the sums are grouped per MohkNummer.
            string query = "SELECT        KingSystem.tabMagazijnOntvangstHistKop.MohkNummer, SUM(KingSystem.tabJournaalRegel.JrValutaBedrag) AS Expr1\r\n                                            FROM           KingSystem.tabMagazijnOntvangstHistKop, KingSystem.tabMagazijnOntvangstHistAdres, KingSystem.tabJournaalRegel, KingSystem.tabRekeningSchema, KingSystem.tabDagboek\r\n                                            WHERE          KingSystem.tabMagazijnOntvangstHistKop.MohkMohaGidLeverancier = KingSystem.tabMagazijnOntvangstHistAdres.MohaGid AND\r\n                                                           KingSystem.tabMagazijnOntvangstHistKop.MohkFactuurnummer = KingSystem.tabJournaalRegel.JrReferentie AND\r\n                                                           (KingSystem.tabJournaalRegel.OmsJournaalRegel LIKE '%' + CAST(KingSystem.tabMagazijnOntvangstHistKop.MohkNummer as CHAR) + '%') AND\r\n                                                           KingSystem.tabJournaalRegel.JrRksGID = KingSystem.tabRekeningSchema.RksGID AND\r\n                                                           KingSystem.tabDagboek.DgbCode = KingSystem.tabJournaalRegel.JrDgbCode AND KingSystem.tabDagboek.DagboekSoort <> 5 AND\r\n                                                           (KingSystem.tabMagazijnOntvangstHistAdres.MohaNawFilNummer = ?) AND (KingSystem.tabRekeningSchema.RksInvoer = ?) AND (KingSystem.tabJournaalRegel.IsCreditBoeking = 0) AND\r\n                                                           (KingSystem.tabMagazijnOntvangstHistKop.MohkOntvangstDatum >= ?)\r\n                                            GROUP BY KingSystem.tabMagazijnOntvangstHistKop.MohkNummer";

            using (OdbcConnection connection = new OdbcConnection(ConnectionString))
            {
                List<KingDatabase.RemainingForWarehouseReceipt> remainingList = new List<KingDatabase.RemainingForWarehouseReceipt>();
                try
                {
                    using (OdbcCommand command = connection.CreateCommand())
                    {
                        // Sets the look-back in months. It stays -1 unless WarehouseReceiptMonths
                        // is non-zero, and then it is that setting negated, because AddMonths
                        // needs a negative count to go back. A setting of 6 gives -6, so only
                        // receipts dated from six months before today onward are read. A failure
                        // reading the setting is logged and the default is kept.
                        int receiptmonths = -1;
                        try
                        {
                            if (KingConfigSingleton.Instance.WarehouseReceiptMonths != 0)
                                receiptmonths = KingConfigSingleton.Instance.WarehouseReceiptMonths * -1;
                        }
                        catch (Exception ex)
                        {
                            if (Logging.IsErrorLoggingEnabled()) _logger.Error("WarehouseReceiptMonths not set", ex);
                        }
                        // ODBC fills ? markers by position, so these three calls must stay in
                        // marker order. CreditorNumber fills MohaNawFilNummer, LedgerNumber fills
                        // RksInvoer and the date fills MohkOntvangstDatum, whatever names are
                        // passed here.
                        command.Parameters.AddWithValue("RksInvoer", CreditorNumber);
                        command.Parameters.AddWithValue("RksInvoer", LedgerNumber);
                        // The cutoff date is sent as text with a four-digit year and with month
                        // and day not zero-padded.
                        command.Parameters.AddWithValue("MohkOntvangstDatum", DateTime.Today.AddMonths(receiptmonths).ToString("yyyy-M-d"));
                        command.CommandText = query;
                        connection.Open();
                        using (OdbcDataReader dr = command.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                // An empty exclude list skips the scan. Otherwise the receipt
                                // number, as text, is compared for exact string equality with
                                // every excluded ID, and the row is dropped on any match.
                                if (WarehouseReceiptIDExcludeList.Count == 0 || !WarehouseReceiptIDExcludeList.Any(x => x == dr.GetValue(0)?.ToString()))
                                {
                                    KingDatabase.RemainingForWarehouseReceipt remaining = new KingDatabase.RemainingForWarehouseReceipt();
                                    // Both columns are kept as their ToString text and
                                    // RemainingTotal is not parsed here. A SQL NULL comes back as
                                    // DBNull, whose text is an empty string.
                                    remaining.WarehouseReceiptID = dr.GetValue(0)?.ToString();
                                    remaining.RemainingTotal = dr.GetValue(1)?.ToString();
                                    remainingList.Add(remaining);
                                }
                            }
                        }
                    }
                }
                catch (OdbcException ex)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("GetRemainingForWarehouseReceipt", ex);
                }
                catch (InvalidOperationException ex)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("GetRemainingForWarehouseReceipt", ex);
                }
                // Returned both after a normal read and after a logged exception, so a caller
                // cannot tell an empty match from a failure by the list alone.
                return remainingList;
            }
        }

        /// <summary>
        /// Uses the same look-back and marker order as GetRemainingForWarehouseReceipt, but it sums
        /// credit lines (IsCreditBoeking = 1). It ties those lines to a receipt by
        /// MohkBoekstukNummer equal to JrBoekStukNummer instead of by text in the line description,
        /// and it has no exclude list.
        /// </summary>
        public static List<KingDatabase.RemainingForWarehouseReceipt> GetReceiptBookedTotalForWarehouseReceipt(string CreditorNumber, string LedgerNumber, string ConnectionString)
        {
            // The markers bind, in order, MohaNawFilNummer, RksInvoer and the lowest
            // MohkOntvangstDatum, matching the order of the three AddWithValue calls below.
            string query = "SELECT        KingSystem.tabMagazijnOntvangstHistKop.MohkNummer, SUM(KingSystem.tabJournaalRegel.JrValutaBedrag) AS Expr1\r\n                                            FROM           KingSystem.tabMagazijnOntvangstHistKop, KingSystem.tabMagazijnOntvangstHistAdres, KingSystem.tabJournaalRegel, KingSystem.tabRekeningSchema, KingSystem.tabDagboek\r\n                                            WHERE          KingSystem.tabMagazijnOntvangstHistKop.MohkMohaGidLeverancier = KingSystem.tabMagazijnOntvangstHistAdres.MohaGid AND\r\n                                                           KingSystem.tabMagazijnOntvangstHistKop.MohkFactuurnummer = KingSystem.tabJournaalRegel.JrReferentie AND\r\n                                                           KingSystem.tabMagazijnOntvangstHistKop.MohkBoekstukNummer = KingSystem.tabJournaalRegel.JrBoekStukNummer AND\r\n                                                           KingSystem.tabJournaalRegel.JrRksGID = KingSystem.tabRekeningSchema.RksGID AND\r\n                                                           KingSystem.tabDagboek.DgbCode = KingSystem.tabJournaalRegel.JrDgbCode AND KingSystem.tabDagboek.DagboekSoort <> 5 AND\r\n                                                           (KingSystem.tabMagazijnOntvangstHistAdres.MohaNawFilNummer = ?) AND (KingSystem.tabRekeningSchema.RksInvoer = ?) AND (KingSystem.tabJournaalRegel.IsCreditBoeking = 1) AND\r\n                                                           (KingSystem.tabMagazijnOntvangstHistKop.MohkOntvangstDatum >= ?)\r\n                                            GROUP BY KingSystem.tabMagazijnOntvangstHistKop.MohkNummer";

            using (OdbcConnection connection = new OdbcConnection(ConnectionString))
            {
                List<KingDatabase.RemainingForWarehouseReceipt> remainingList = new List<KingDatabase.RemainingForWarehouseReceipt>();
                try
                {
                    using (OdbcCommand command = connection.CreateCommand())
                    {
                        // Follows the same rule as the other receipt query: one month back unless
                        // WarehouseReceiptMonths is non-zero, in which case its negated value is
                        // used.
                        int receiptmonths = -1;
                        try
                        {
                            if (KingConfigSingleton.Instance.WarehouseReceiptMonths != 0)
                                receiptmonths = KingConfigSingleton.Instance.WarehouseReceiptMonths * -1;
                        }
                        catch (Exception ex)
                        {
                            if (Logging.IsErrorLoggingEnabled()) _logger.Error("WarehouseReceiptMonths not set", ex);
                        }
                        command.Parameters.AddWithValue("RksInvoer", CreditorNumber);
                        command.Parameters.AddWithValue("RksInvoer", LedgerNumber);
                        command.Parameters.AddWithValue("MohkOntvangstDatum", DateTime.Today.AddMonths(receiptmonths).ToString("yyyy-M-d"));
                        command.CommandText = query;
                        connection.Open();
                        using (OdbcDataReader dr = command.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                // Every grouped row is kept, so the result has exactly one entry
                                // per MohkNummer the query returns.
                                KingDatabase.RemainingForWarehouseReceipt remaining = new KingDatabase.RemainingForWarehouseReceipt();
                                remaining.WarehouseReceiptID = dr.GetValue(0)?.ToString();
                                remaining.RemainingTotal = dr.GetValue(1)?.ToString();
                                remainingList.Add(remaining);
                            }
                        }
                    }
                }
                catch (OdbcException ex)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("GetReceiptBookedTotalForWarehouseReceipt", ex);
                }
                catch (InvalidOperationException ex)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("GetReceiptBookedTotalForWarehouseReceipt", ex);
                }
                return remainingList;
            }
        }

        /// opmerkingen halen uit King van deze factuur
        public static string GetKingInvoiceComments(string CreditorNumber, string ExternalInvoiceID)
        {
            // Looks up OspOpmerking for the open item whose OspRksInvoer and OsPFactuurNummer
            // equal the trimmed creditor and invoice numbers, in that marker order. ExecuteScalar
            // gives the first row's column, or null when no row matches. A null result, a null
            // argument (Trim throws inside the try) or a query error all end in the catch and
            // return an empty string, and so does a blank comment.
            using (OdbcConnection connection = new OdbcConnection(KingDatabase.ConnectionString))
            {
                try
                {
                    string query = "SELECT OspOpmerking FROM KingSystem.tabOpenstaandePost\r\n                                            WHERE (tabOpenstaandePost.OspRksInvoer = ?) AND (tabOpenstaandePost.OsPFactuurNummer = ?)";
                    using (OdbcCommand command = connection.CreateCommand())
                    {
                        command.CommandText = query;
                        command.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());
                        command.Parameters.AddWithValue("ExternalInvoiceID", ExternalInvoiceID.Trim());
                        connection.Open();
                        string kingInvoiceComments = command.ExecuteScalar().ToString();
                        return !String.IsNullOrWhiteSpace(kingInvoiceComments) ? kingInvoiceComments : String.Empty;
                    }
                }
                catch (Exception ex)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("GetKingInvoiceComments", ex);
                    return String.Empty;
                }
            }
        }

        /// <summary>
        /// Returns AldArtCodeBijLeverancier for the article whose ArtCode equals the trimmed
        /// ItemCode and the supplier whose NawFilNummer equals the trimmed CreditorNumber. When
        /// several detail rows match, ExecuteScalar takes the first one the database returns. No
        /// match, a blank value or any exception returns originalItemCode unchanged.
        /// </summary>
        public static string GetItemCodeAtSupplier(string ItemCode, string CreditorNumber, string originalItemCode)
        {
            using (OdbcConnection connection = new OdbcConnection(KingDatabase.ConnectionString))
            {
                try
                {
                    // Join path: tabArtikel to tabArtikelLeverancier by ArtGid, then to
                    // vwKMBCredStam by NawGidje, then to tabArtikelLeverancierDetail by ArtLevGid.
                    // The markers bind NawFilNummer first, then ArtCode.
                    string query = "SELECT KingSystem.tabArtikelLeverancierDetail.AldArtCodeBijLeverancier\r\n                                            FROM KingSystem.tabArtikel, KingSystem.tabArtikelLeverancier, KingSystem.vwKMBCredStam, KingSystem.tabArtikelLeverancierDetail\r\n                                            WHERE KingSystem.tabArtikel.ArtGid = KingSystem.tabArtikelLeverancier.ArtLevArtGid AND KingSystem.tabArtikelLeverancier.ArtLevNawGid = KingSystem.vwKMBCredStam.NawGidje AND\r\n                                            KingSystem.tabArtikelLeverancier.ArtLevGid = KingSystem.tabArtikelLeverancierDetail.AldArtLevGid AND (KingSystem.vwKMBCredStam.NawFilNummer = ?) AND\r\n                                            (KingSystem.tabArtikel.ArtCode = ?)";
                    using (OdbcCommand command = connection.CreateCommand())
                    {
                        command.CommandText = query;
                        command.Parameters.AddWithValue("NawFilNummer", CreditorNumber.Trim());
                        command.Parameters.AddWithValue("ArtCode", ItemCode.Trim());
                        connection.Open();
                        string newItemCode = command.ExecuteScalar()?.ToString();
                        string result = !String.IsNullOrWhiteSpace(newItemCode) ? newItemCode.ToString() : originalItemCode;
                        return result;
                    }
                }
                catch (Exception ex)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("GetItemCodeAtSupplier", ex);
                    return originalItemCode;
                }
            }
        }

        /// plaatsnaam bij postcode uit King halen
        public static string GetCityNameFromPostalCode(string PostalCode)
        {
            // A null or blank code, or one shorter than four characters, returns an empty string
            // without opening a connection. The length test uses the untrimmed string, while the
            // value sent is Left(4) of the trimmed one.
            if (!String.IsNullOrWhiteSpace(PostalCode) && PostalCode.Length >= 4)
            {
                using (OdbcConnection connection = new OdbcConnection(KingDatabase.ConnectionString))
                {
                    try
                    {
                        // Finds a place whose BeginPostcode to EindePostcode range contains the
                        // value. The same value is bound to both markers because ODBC markers are
                        // positional. A value V matches rows with BeginPostcode <= V <=
                        // EindePostcode, and if several ranges match, the first row returned wins.
                        string query = "SELECT PtnNaam FROM KingSystem.tabPlaatsNaam WHERE (tabPlaatsNaam.EindePostcode >= ?) AND (tabPlaatsNaam.BeginPostcode <= ?)";
                        using (OdbcCommand command = connection.CreateCommand())
                        {
                            command.CommandText = query;
                            command.Parameters.AddWithValue("PostalCode", PostalCode.Trim().Left(4));
                            command.Parameters.AddWithValue("PostalCode", PostalCode.Trim().Left(4));
                            connection.Open();
                            // With no matching row ExecuteScalar gives null, so ToString throws
                            // and the catch logs it and returns an empty string, the same as for
                            // connection or query errors.
                            string cityName = command.ExecuteScalar().ToString();
                            return !String.IsNullOrWhiteSpace(cityName) ? cityName : String.Empty;
                        }
                    }
                    catch (Exception ex)
                    {
                        if (Logging.IsErrorLoggingEnabled()) _logger.Error("GetCityNameFromPostalCode", ex);
                        return String.Empty;
                    }
                }
            }
            else
            {
                return String.Empty;
            }
        }

        /// bedrag valuta omrekenen vanuit valuta
        public decimal CalculateCurrencyValue(decimal Value, string CurrencyCode, DateTime BookingDate, bool CalculateToEuro)
        {
            // Converts Value with the rate of the period that contains BookingDate. Towards euro
            // it divides by KrsEenheid and then by KrsKoersTovEuro; otherwise it divides by
            // KrsEenheid and multiplies by KrsKoersTovEuro. For example Value 100, KrsEenheid 1
            // and KrsKoersTovEuro 1.25 give 80 towards euro and 125 the other way. The result
            // stays 0 for a blank CurrencyCode, a zero or negative Value, or when no period row
            // matches.
            decimal result = 0.0M;
            if (!String.IsNullOrWhiteSpace(CurrencyCode) && !String.IsNullOrWhiteSpace(BookingDate.ToString()) && Value > 0.0M)
            {
                using (OdbcConnection connection = new OdbcConnection(ODBCSingleton.Instance.ConnectionString))
                {
                    try
                    {
                        using (OdbcCommand command = connection.CreateCommand())
                        {
                            // Rows come from tabValutaKoers for the currency with ValCode = ?,
                            // joined to tabPeriode by period number and book-year GID, and kept
                            // only for periods whose BeginDatum and EindDatum enclose the booking
                            // date. The date string is bound twice, once for each range marker.
                            command.CommandText = "SELECT        KingSystem.tabValutaKoers.KrsEenheid, KingSystem.tabValutaKoers.KrsKoersTovEuro\r\n                                                FROM KingSystem.tabValutaKoers, KingSystem.tabValuta, KingSystem.tabPeriode\r\n                                                WHERE         KingSystem.tabValutaKoers.KrsValNummer = KingSystem.tabValuta.ValNummer AND\r\n                                                              KingSystem.tabValutaKoers.ValPerNr = KingSystem.tabPeriode.PerNr AND\r\n                                                              KingSystem.tabValutaKoers.ValBjGID = KingSystem.tabPeriode.PerBjGID AND\r\n                                                              (KingSystem.tabValuta.ValCode = ?) AND\r\n                                                              (? >= tabPeriode.BeginDatum) AND(? <= tabPeriode.EindDatum)";
                            command.Parameters.AddWithValue("CurrencyCode", CurrencyCode);
                            command.Parameters.AddWithValue("BookingDate", BookingDate.ToString("yyyy-M-d"));
                            command.Parameters.AddWithValue("BookingDate", BookingDate.ToString("yyyy-M-d"));
                            connection.Open();
                            using (OdbcDataReader dr = command.ExecuteReader())
                            {
                                // Each matching row overwrites result, so the last row read with a
                                // non-zero unit and rate decides the value. A row with a zero unit
                                // or rate leaves the earlier result in place.
                                while (dr.Read())
                                {
                                    decimal ExchangeUnit = 0.0M;
                                    // A column whose text does not parse as decimal, including
                                    // DBNull, which gives empty text, ends the method with 0 at
                                    // once, even if an earlier row had already set result.
                                    if (!Decimal.TryParse(dr.GetValue(0)?.ToString(), out ExchangeUnit))
                                        return 0.0M;
                                    decimal ExchangeRateEuro = 0.0M;
                                    if (!Decimal.TryParse(dr.GetValue(1)?.ToString(), out ExchangeRateEuro))
                                        return 0.0M;
                                    if (ExchangeUnit != 0.0M && ExchangeRateEuro != 0.0M)
                                    {
                                        try
                                        {
                                            // Neither divisor can be zero here because both were
                                            // checked above, but a very small KrsEenheid or rate
                                            // can still push the decimal result past its range and
                                            // throw.
                                            if (CalculateToEuro) result = Value / ExchangeUnit / ExchangeRateEuro; else result = Value / ExchangeUnit * ExchangeRateEuro;
                                        }
                                        catch (Exception ex)
                                        {
                                            if (Logging.IsErrorLoggingEnabled()) _logger.Error("CalculateCurrencyValue", ex);
                                            throw new ArgumentException("Fout bij berekenen wisselkoers", ex);
                                        }
                                    }
                                }
                            }
                        }
                    }
                    catch (Exception)
                    {
                        // Any exception inside the connection block, whether a failed Open, a
                        // query error or the ArgumentException raised above, ends here and returns
                        // 0, so callers receive 0 rather than an exception.
                        return 0.0M;
                    }
                }
            }
            return result;
        }

        /// aantal decimalen details bij King ophalen
        public static (int, int) GetNumberOfDecimals(string ConnectionString)
        {
            (int, int) decimalTuple = (0, 0);
            // Reads ArtVastDecimalenAantallen and ArtVastDecimalenPrijzen from the
            // tabArtikelVasteGegevens row with ArtVastSoort = 2 and returns them in that order.
            // The tuple starts at (0, 0), and with several rows the last one wins. If
            // Convert.ToInt32 throws on a DBNull after Item1 was set, the exception is logged and
            // the tuple returned keeps that new Item1.
            using (OdbcConnection connection = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (OdbcCommand command = connection.CreateCommand())
                    {
                        command.CommandText = "SELECT tabArtikelVasteGegevens.ArtVastDecimalenAantallen, tabArtikelVasteGegevens.ArtVastDecimalenPrijzen\r\n                                             FROM KingSystem.tabArtikelVasteGegevens WHERE KingSystem.tabArtikelVasteGegevens.ArtVastSoort = 2";
                        connection.Open();
                        using (OdbcDataReader dr = command.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                decimalTuple.Item1 = Convert.ToInt32(dr.GetValue(0));
                                decimalTuple.Item2 = Convert.ToInt32(dr.GetValue(1));
                            }
                        }
                        // Returning inside the using blocks disposes the reader, command and
                        // connection first. The return after the outer using is reached only after
                        // a logged exception.
                        return decimalTuple;
                    }
                }
                catch (Exception ex)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("GetNumerOfDecimals", ex);
                }
            }
            return decimalTuple;
        }

        /// projecten uit king ophalen
        public static List<KingProject> LoadKingProjects()
        {
            // Reads every ProjCode and ProjOmschr from tabProject, then inserts a blank entry at
            // index 0 whether or not the query succeeded. A failed query therefore yields a list
            // holding only that blank entry.
            List<KingProject> kingProjects = new List<KingProject>();
            using (OdbcConnection connection = new OdbcConnection(KingDatabase.ConnectionString))
            {
                try
                {
                    using (OdbcCommand command = connection.CreateCommand())
                    {
                        command.CommandText = "SELECT ProjCode, ProjOmschr FROM KingSystem.tabProject";
                        connection.Open();
                        using (OdbcDataReader dr = command.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                KingProject kingProject = new KingProject();
                                // GetValue returns DBNull for a NULL column and its ToString is
                                // empty, so NULL codes or descriptions become empty strings.
                                kingProject.ProjectCode = dr.GetValue(0).ToString();
                                kingProject.ProjectDescription = dr.GetValue(1).ToString();
                                kingProjects.Add(kingProject);
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("GetNumerOfDecimals", ex);
                }
            }
            // Added after reading so it sits ahead of every project, with an empty code and
            // description.
            KingProject selectKingProject = new KingProject();
            selectKingProject.ProjectCode = String.Empty;
            selectKingProject.ProjectDescription = String.Empty;
            kingProjects.Insert(0, selectKingProject);
            return kingProjects;
        }

        /// subprojecten uit King ophalen
        public static List<KingSubProject> LoadKingSubProjects(string ProjectCode)
        {
            // Loads the tabProjectBoom nodes with PbLevel above 1 for the project whose ProjCode
            // equals ProjectCode, each with the project code, PbZoekcode and PbOmschr. A blank
            // entry is inserted first regardless of errors, so an unknown code returns a list
            // holding only that entry.
            List<KingSubProject> kingSubProjects = new List<KingSubProject>();
            using (OdbcConnection connection = new OdbcConnection(KingDatabase.ConnectionString))
            {
                try
                {
                    using (OdbcCommand command = connection.CreateCommand())
                    {
                        command.CommandText = "SELECT tabProject.ProjCode, tabProjectBoom.PbZoekcode, tabProjectBoom.PbOmschr\r\n                                            FROM KingSystem.tabProjectBoom, KingSystem.tabProject\r\n                                            WHERE tabProjectBoom.PbProjGid = tabProject.ProjGid AND tabProject.ProjCode = ? AND tabProjectBoom.PbLevel > 1";
                        // ProjectCode is bound as given, without the Trim used by the lookups
                        // above.
                        command.Parameters.AddWithValue("ProjectCode", ProjectCode);
                        connection.Open();
                        using (OdbcDataReader dr = command.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                KingSubProject kingSubProject = new KingSubProject();
                                kingSubProject.ProjectCode = dr.GetValue(0).ToString();
                                kingSubProject.SubProjectCode = dr.GetValue(1).ToString();
                                kingSubProject.SubProjectDescription = dr.GetValue(2).ToString();
                                kingSubProjects.Add(kingSubProject);
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("GetNumerOfDecimals", ex);
                }
            }
            KingSubProject selectKingSubProject = new KingSubProject();
            selectKingSubProject.SubProjectCode = String.Empty;
            selectKingSubProject.ProjectCode = String.Empty;
            selectKingSubProject.SubProjectDescription = String.Empty;
            kingSubProjects.Insert(0, selectKingSubProject);
            return kingSubProjects;
        }

        /// projecttarieven uit King ophalen
        public static List<KingProjectTariff> LoadKingProjectTariffs()
        {
            // Reads project articles with pArtSoort '1' and pArtBerekenVerkoopprijsObv '1', taking
            // ArtCode, pArtDoorbelastPercentage and ArtOms for each tariff. It then inserts a
            // blank entry with a 0 percentage at index 0.
            List<KingProjectTariff> kingProjectTariffs = new List<KingProjectTariff>();
            using (OdbcConnection connection = new OdbcConnection(KingDatabase.ConnectionString))
            {
                try
                {
                    using (OdbcCommand command = connection.CreateCommand())
                    {
                        command.CommandText = "SELECT tabArtikel.ArtCode, tabProjectArtikel.pArtDoorbelastPercentage, tabArtikel.ArtOms\r\n                                            FROM KingSystem.tabProjectArtikel, KingSystem.tabArtikel\r\n                                            WHERE tabProjectArtikel.pArtArtgid = tabArtikel.ArtGid AND\r\n                                                (tabProjectArtikel.pArtSoort = '1') AND (tabProjectArtikel.pArtBerekenVerkoopprijsObv = '1')";
                        connection.Open();
                        using (OdbcDataReader dr = command.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                KingProjectTariff kingProjectTariff = new KingProjectTariff();
                                kingProjectTariff.TariffCode = dr.GetValue(0).ToString();
                                // GetDecimal throws on a NULL percentage. That ends the read in
                                // the catch and keeps only the tariffs added before that row, plus
                                // the blank entry.
                                kingProjectTariff.TariffPercentage = dr.GetDecimal(1);
                                kingProjectTariff.TariffDescription = dr.GetValue(2).ToString();
                                kingProjectTariffs.Add(kingProjectTariff);
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("GetNumerOfDecimals", ex);
                }
            }
            KingProjectTariff selectKingProjectTariff = new KingProjectTariff();
            selectKingProjectTariff.TariffCode = String.Empty;
            selectKingProjectTariff.TariffPercentage = 0.0M;
            selectKingProjectTariff.TariffDescription = String.Empty;
            kingProjectTariffs.Insert(0, selectKingProjectTariff);
            return kingProjectTariffs;
        }

        /// controleren of mutatiepost bad tijdens aanmaken RE bestaat
        public static string DoesProjectMutationpostExist(string Description)
        {
            // Returns, as text, the highest PbkVolgnummer among tabProjectBoekingsKop rows with
            // PbkHerkomst = 1 and PbkOms equal to Description, using TOP 1 with descending order.
            // Convert.ToString maps both a missing row (null) and a NULL value to an empty string.
            // An empty result therefore means no match or a logged failure, and any other string
            // means such a row exists.
            using (OdbcConnection connection = new OdbcConnection(KingDatabase.ConnectionString))
            {
                try
                {
                    using (OdbcCommand command = connection.CreateCommand())
                    {
                        command.CommandText = "SELECT TOP 1 PbkVolgnummer\r\n                                            FROM KingSystem.tabProjectBoekingsKop\r\n                                            WHERE (PbkHerkomst = 1) AND PbkOms = ?\r\n                                            ORDER BY PbkVolgnummer DESC";
                        command.Parameters.AddWithValue("Description", Description);
                        connection.Open();
                        return Convert.ToString(command.ExecuteScalar());
                    }
                }
                catch (Exception ex)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("DoesProjectMutationpostExist", ex);
                    return String.Empty;
                }
            }
        }

        /// instelling ophalen waarmee de referentie van een projectmutatie gevuld wordt
        public static ProjectReferenceField GetProjectMutationReferenceSetting()
        {
            // Reads ProjVastReferentieVullenMet from the first row of tabProjectVastegegevens and
            // parses its text into ProjectReferenceField, accepting a member name or a number. A
            // number with no named member still parses and is returned. No row, a NULL value
            // (empty text makes Enum.Parse throw) or any other failure falls through to
            // ProjectReferenceField.FactuurNummer.
            using (OdbcConnection connection = new OdbcConnection(KingDatabase.ConnectionString))
            {
                try
                {
                    using (OdbcCommand command = connection.CreateCommand())
                    {
                        command.CommandText = "SELECT ProjVastReferentieVullenMet FROM KingSystem.tabProjectVastegegevens";
                        connection.Open();
                        object result = command.ExecuteScalar();
                        if (result != null)
                            return (ProjectReferenceField)Enum.Parse(typeof(ProjectReferenceField), result.ToString());
                    }
                }
                catch (Exception ex)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("DoesProjectMutationpostExist", ex);
                }
            }
            return ProjectReferenceField.FactuurNummer;
        }

        /// controleren welke btw% hoog staat
        public static decimal GetVATHigh()
        {
            // Picks the highest btwpercentage among tabBtw rows with BtwRubriekAangifte = 1.
            // Convert.ToDecimal turns a missing row (null) into 0. A NULL column makes it throw,
            // and the catch then also returns 0, so 0 means no rate was found or an error
            // occurred.
            using (OdbcConnection connection = new OdbcConnection(KingDatabase.ConnectionString))
            {
                try
                {
                    using (OdbcCommand command = connection.CreateCommand())
                    {
                        command.CommandText = "SELECT TOP 1 btwpercentage\r\n                                            FROM KingSystem.tabBtw\r\n                                            Where BtwRubriekAangifte = 1\r\n                                            ORDER BY BtwPercentage DESC";
                        connection.Open();
                        return Convert.ToDecimal(command.ExecuteScalar());
                    }
                }
                catch (Exception ex)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("DoesProjectMutationpostExist", ex);
                    return 0.0M;
                }
            }
        }

        /// controleren welke btw% laag staat
        public static decimal GetVATLow()
        {
            // Works like GetVATHigh but for BtwRubriekAangifte = 2, again taking the highest
            // percentage in that group. It returns 0 when no row exists or on any error.
            using (OdbcConnection connection = new OdbcConnection(KingDatabase.ConnectionString))
            {
                try
                {
                    using (OdbcCommand command = connection.CreateCommand())
                    {
                        command.CommandText = "SELECT TOP 1 btwpercentage\r\n                                            FROM KingSystem.tabBtw\r\n                                            Where BtwRubriekAangifte = 2\r\n                                            ORDER BY BtwPercentage DESC";
                        connection.Open();
                        return Convert.ToDecimal(command.ExecuteScalar());
                    }
                }
                catch (Exception ex)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("DoesProjectMutationpostExist", ex);
                    return 0.0M;
                }
            }
        }

        /// <summary>
        /// Holds one grouped receipt row from the two warehouse-receipt queries: the MohkNummer
        /// text and the summed amount text, which is not converted to a number here.
        /// </summary>
        public class RemainingForWarehouseReceipt
        {
            public string WarehouseReceiptID { get; set; }
            public string RemainingTotal { get; set; }
        }

        /// <summary>
        /// Holds bookyearcode, invoicenumber, creditor and invoicedate, all as strings with no
        /// conversion or checks.
        /// </summary>
        internal class InvoiceInJournal
        {
            public string bookyearcode { get; set; }
            public string invoicenumber { get; set; }
            public string creditor { get; set; }
            public string invoicedate { get; set; }
        }
    }
}
