/*
 * Reads goods-receipt history, buying-ledger mappings and a project journal code from an ODBC
 * database, mainly to offer a list of receipt lines to match against. GetBuyingLedgers returns a
 * list of group numbers with ledger numbers and names. GetWareHouseReceipts takes that list as
 * ledgerlist and uses it to label each receipt line with its ledger. It also fetches two
 * per-receipt totals through other members of the class to decide which lines are still open, and
 * it prices each line with CalculateWarehouseReceiptBuyingPrice. Each method opens its own
 * connection, logs OdbcException and InvalidOperationException through the shared static _logger,
 * and then returns what it has built so far.
 */
using SELVINIA.Common.Interfaces;
using SELVINIA.Common.Model;
using log4net;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Odbc;
using System.Linq;
using SELVINIA.Common.Singletons;

namespace SELVINIA.Common
{
    public partial class KingDatabase : IKingDatabase
    {
        #region Get Project Dagboek
        /// <summary>
        /// Get Project Dagboek
        /// </summary>
        /// <param name="ConnectionString"></param>
        /// <returns></returns>
        public static string GetProjectDagboek(string ConnectionString)
        {
            // Returns the code of the project journal. Only the first row is used, and an empty
            // string comes back when there is no row or the value is null.
            var CommandText = @"SELECT KingSystem.tabDagboek.DgbCode AS Expr1
                                      FROM KingSystem.tabProjectVastegegevens, KingSystem.tabDagboek
                                      WHERE KingSystem.tabProjectVastegegevens.ProjVastDgbGid = KingSystem.tabDagboek.DgbGID";

            // The using block disposes the connection even when the return inside the try leaves
            // early, so a successful call and a failed call both close it.
            using (OdbcConnection connection = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (OdbcCommand command = connection.CreateCommand())
                    {
                        // The text is set and the connection opened inside the try, so a failing
                        // Open is caught and logged like a failing query.
                        command.CommandText = CommandText;
                        connection.Open();
                        // ExecuteScalar yields the first column of the first row. The query has no
                        // ORDER BY, so when several project rows exist, the row order the database
                        // uses decides which journal code is returned.
                        object obj = command.ExecuteScalar();
                        if (null != obj && !(obj is System.DBNull))
                        {
                            return Convert.ToString(obj);
                        }
                    }
                }
                catch (OdbcException ex)
                {
                    // The exception is not rethrown. Exception types other than the two caught
                    // here, such as conversion errors, reach the caller instead.
                    if (SELVINIA.Helpers.Logging.IsErrorLoggingEnabled())
                        _logger.Error("GetProjectDagboek", ex);
                }
                catch (InvalidOperationException ex)
                {
                    // Same handling as the ODBC case: it is logged only when error logging is
                    // enabled, and control then falls through to the empty-string return.
                    if (SELVINIA.Helpers.Logging.IsErrorLoggingEnabled())
                        _logger.Error("GetProjectDagboek", ex);
                }
            }
            // Reached after an error that was logged, or when no value was found. Callers cannot
            // tell these two cases apart.
            return "";
        }
        #endregion

        #region Get BuyingLedgers
        /// <summary>
        /// Get BuyingLedgers
        /// </summary>
        /// <returns></returns>
        public static List<BuyingLedger> GetBuyingLedgers(string ConnectionString)
        {
            // Joins three tables and keeps only rows whose GrpSoortParSoort is '90'. Each row
            // pairs a group number with a ledger number and ledger name, in columns 0, 1 and 2.
            string Commandtext = @"SELECT KingSystem.tabOpbrengstGroep.OpbrGrpNummer, KingSystem.tabRekeningSchema.RksNummer, KingSystem.tabRekeningSchema.RksNaam
                                            FROM   KingSystem.tabOpbrengstGroepSoort, KingSystem.tabOpbrengstGroep, KingSystem.tabRekeningSchema
                                            WHERE  KingSystem.tabOpbrengstGroepSoort.GrpSoortGrpGId = KingSystem.tabOpbrengstGroep.OpbrGrpGId AND
                                                   KingSystem.tabOpbrengstGroepSoort.GrpSoortRksGID = KingSystem.tabRekeningSchema.RksGID AND
                                                   (KingSystem.tabOpbrengstGroepSoort.GrpSoortParSoort = '90')";

            // Created before the try so that both catch blocks can return the rows added before a
            // failure.
            List<BuyingLedger> Ledgers = new List<BuyingLedger>();

            // A new connection is opened for each call, and no state is kept between calls.
            using (OdbcConnection connection = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (OdbcCommand command = connection.CreateCommand())
                    {
                        command.CommandText = Commandtext;
                        connection.Open();
                        // The reader is disposed before the command and the connection, in reverse
                        // order of the using blocks.
                        using (OdbcDataReader reader = command.ExecuteReader())
                        {
                            // One BuyingLedger is added for each row. A query with no rows leaves
                            // the list empty.
                            while (reader.Read())
                            {
                                // The group number goes through Convert.ToInt32, while the two
                                // text columns use ToString, which turns a NULL (DBNull) into an
                                // empty string.
                                Ledgers.Add(new BuyingLedger()
                                {
                                    BuyingGroupNumber = Convert.ToInt32(reader.GetValue(0)),
                                    BuyingledgerNumber = reader.GetValue(1).ToString(),
                                    BuyingledgerName = reader.GetValue(2).ToString()
                                });
                            }
                        }
                    }
                }
                catch (OdbcException ex)
                {
                    // The error is logged but not rethrown, so the caller cannot tell a failure
                    // from a short result.
                    if (SELVINIA.Helpers.Logging.IsErrorLoggingEnabled())
                        _logger.Error("GetBuyingLedgers", ex);
                    // Returns the rows read before the failure. This is an empty list when the
                    // query fails before its first row.
                    return Ledgers;
                }
                catch (InvalidOperationException ex)
                {
                    if (SELVINIA.Helpers.Logging.IsErrorLoggingEnabled())
                        _logger.Error("GetBuyingLedgers", ex);
                    // Same partial-result rule as the ODBC case above.
                    return Ledgers;
                }
            }

            // Reached after all rows were read. The list is empty when no group matched the '90'
            // filter.
            return Ledgers;
        }
        #endregion


        #region CalculateWarehouseReceiptBuyingPrice
        /// <summary>
        /// CalculateWarehouseReceiptBuyingPrice
        /// </summary>
        /// <param name="BuyingPrice">BuyingPrice</param>
        /// <param name="ItemBuyingDiscountPercentage">ItemBuyingDiscountPercentage</param>
        /// <param name="ItemBuyingDiscountValue">ItemBuyingDiscountValue</param>
        /// <returns>The price with discount</returns>
        private static decimal CalculateWarehouseReceiptBuyingPrice(decimal BuyingPrice, decimal ItemBuyingDiscountPercentage, decimal ItemBuyingDiscountValue)
        {
            // A discount amount takes precedence, and the percentage is used only when the amount
            // is 0. Both are never applied together.
            decimal WorksheetBuyingPrice = BuyingPrice;
            //subtract discount value 
            if (ItemBuyingDiscountValue != 0)
                WorksheetBuyingPrice = decimal.Round((BuyingPrice - ItemBuyingDiscountValue), 3);
            //subtract discount percentage
            else if (ItemBuyingDiscountPercentage != 0)
                WorksheetBuyingPrice = decimal.Round((BuyingPrice - ((BuyingPrice / 100) * ItemBuyingDiscountPercentage)), 3);
            // With neither discount set, BuyingPrice comes back unrounded. For example, a price of
            // 20 with a percentage of 15 gives 20 - (20 / 100) * 15 = 17.000, and with a discount
            // value of 2.5 it gives 17.5. decimal.Round uses round-half-to-even by default, so
            // 1.2345 becomes 1.234.
            return WorksheetBuyingPrice;
        }
        #endregion

        /// <summary>
        /// Returns the goods receipt lines for one creditor from the last WarehouseReceiptMonths
        /// months, with the "GEENMATCH" line always at index 0. On an empty creditor or ledger
        /// number, or on a database error, only that line or the lines read so far come back.
        /// </summary>
        public List<WarehouseReceipt> GetWareHouseReceipts(string CreditorNumber, string LedgerNumber, List<BuyingLedger> ledgerlist, string ConnectionString, List<string> WarehouseReceiptIDExcludeList)
        {
            // The list exists even when the guard below fails, so the placeholder line is always
            // inserted and the method never returns an empty list.
            List<WarehouseReceipt> warehouseReceipts = new List<WarehouseReceipt>();
            // Both numbers must be non-blank. Otherwise no database work is done at all and only
            // the placeholder comes back.
            if (!string.IsNullOrWhiteSpace(CreditorNumber) && !string.IsNullOrWhiteSpace(LedgerNumber))
            {
                // Each Info call is guarded, so the interpolated message is only built when
                // logging is enabled.
                if (SELVINIA.Helpers.Logging.IsLoggingEnabled())
                    _logger.Info($"      Get receipt booked total of warehouseReceipts for CreditorNumber {CreditorNumber} with LedgerNumber {LedgerNumber}");
                // Both helper results are fetched once, before the main query, so every receipt
                // line can be checked in memory. Each is searched by WarehouseReceiptID, and its
                // RemainingTotal is text that gets parsed later.
                var ReceiptsBooked = GetReceiptBookedTotalForWarehouseReceipt(CreditorNumber, LedgerNumber, ConnectionString);
                if (SELVINIA.Helpers.Logging.IsLoggingEnabled())
                    _logger.Info($"      Finished getting receipt booked total of warehouseReceipt");

                if (SELVINIA.Helpers.Logging.IsLoggingEnabled())
                    _logger.Info($"      Get remaining totals of warehouseReceipts for CreditorNumber {CreditorNumber} with LedgerNumber {LedgerNumber}");
                // The exclude list is passed only to this lookup. The main query below does not
                // filter on it, so it can only change RemainingItems and through that which lines
                // are kept.
                var RemainingItems = GetRemainingForWarehouseReceipt(CreditorNumber, LedgerNumber, ConnectionString, WarehouseReceiptIDExcludeList);
                if (SELVINIA.Helpers.Logging.IsLoggingEnabled())
                    _logger.Info($"      Finished getting remaining totals of warehouseReceipt");
                

                // The rows are read by column name, so every name used with reader[...] below must
                // stay in this SELECT. Sorting by receipt number and then line number keeps each
                // receipt's lines together and in line order in the result.
                string Commandtext = @"SELECT KingSystem.tabMagazijnOntvangstHistKop.MohkNummer, KingSystem.tabMagazijnontvangstHistRegel.MohrRegelnr,
                            KingSystem.tabMagazijnontvangstHistRegel.MohrRegelSoort, KingSystem.tabMagazijnontvangstHistRegel.MohrArtCode,
                            KingSystem.tabMagazijnontvangstHistRegel.MohrArtOms, KingSystem.tabMagazijnontvangstHistRegel.MohrAantal,
                            KingSystem.tabMagazijnontvangstHistRegel.MohrInkoopprijs, KingSystem.tabMagazijnOntvangstHistKop.MohkPakbonnummerLeverancier,
                            KingSystem.tabMagazijnOntvangstHistKop.MohkFactuurnummer, KingSystem.tabMagazijnontvangstHistRegel.MohrArtCodeBijLeverancier,
                            KingSystem.tabMagazijnOntvangstHistAdres.MohaNawFilNummer, KingSystem.tabMagazijnOntvangstHistAdres.MohaNaam1,
                            KingSystem.tabMagazijnOntvangstHistKop.MohkOntvangstDatum, KingSystem.tabMagazijnontvangstHistRegel.MohrArtKostprijsEx,
                            KingSystem.tabMagazijnontvangstHistRegel.MohrInkoopEenheid, KingSystem.tabMagazijnontvangstHistRegel.MohrKortingBedrag,
                            KingSystem.tabMagazijnontvangstHistRegel.MohrKortingPercentage, KingSystem.tabMagazijnontvangstHistRegel.MohrKortingSoort,
                            KingSystem.tabMagazijnontvangstHistRegel.MohrVoorraadEenhedenInInkoopEenheid,
                            KingSystem.tabMagazijnontvangstHistRegel.MohrArtOpmerking, KingSystem.tabMagazijnontvangstHistRegel.MohrArtDefaultEanCode,
                            KingSystem.tabMagazijnontvangstHistRegel.MohrOpbrGrpNummer, KingSystem.tabMagazijnOntvangstHistKop.MohkValCode,
                            KingSystem.tabMagazijnontvangstHistRegel.MohrOpm, KingSystem.tabMagazijnontvangstHistRegel.MohrAantalInkoopEenheden,
                            KingSystem.tabMagazijnontvangstHistRegel.MohrArtOmsEenheid,  KingSystem.tabMagazijnontvangstHistRegel.MohrPrijsPer,
                            KingSystem.tabMagazijnontvangstHistRegel.MohrInkoopprijsPer, KingSystem.tabMagazijnontvangstHistRegel.MohrBstKopNummer,
                            KingSystem.tabMagazijnontvangstHistRegel.MohrBstKopReferentie, KingSystem.tabMagazijnOntvangstHistKop.MohkfbGid
                            FROM  KingSystem.tabMagazijnOntvangstHistAdres, KingSystem.tabMagazijnOntvangstHistKop, KingSystem.tabMagazijnontvangstHistRegel
                            WHERE KingSystem.tabMagazijnOntvangstHistAdres.MohaMohkGid = KingSystem.tabMagazijnOntvangstHistKop.MohkGid AND
                                  KingSystem.tabMagazijnOntvangstHistKop.MohkGid = KingSystem.tabMagazijnontvangstHistRegel.MohrMohkGid AND
                                  (KingSystem.tabMagazijnOntvangstHistAdres.MohaNawFilNummer = ?) AND
                                  (KingSystem.tabMagazijnOntvangstHistKop.MohkOntvangstDatum >= ?)
                            ORDER BY KingSystem.tabMagazijnOntvangstHistKop.MohkNummer, KingSystem.tabMagazijnontvangstHistRegel.MohrRegelnr";

                // The connection exists only inside the guard, so a blank creditor or ledger
                // number never opens one.
                using (OdbcConnection connection = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (OdbcCommand command = connection.CreateCommand())
                        {
                            // This message repeats the pair being searched, just before the query
                            // runs, which helps match it to later "Found" lines in the log.
                            if (SELVINIA.Helpers.Logging.IsLoggingEnabled())
                                _logger.Info($"      Look into combination CreditorNumber {CreditorNumber} with LedgerNumber {LedgerNumber}");

                            // Looks back one month when the setting is 0 or cannot be read. With a
                            // setting of 6 and today being 15 May, receipts from 15 November
                            // onward are read.
                            int NumberOfMonthsCheckBack = -1;
                            try
                            {
                                // The setting is negated so that AddMonths goes back in time. Only
                                // a nonzero value replaces the default of -1.
                                if (KingConfigSingleton.Instance.WarehouseReceiptMonths != 0)
                                    NumberOfMonthsCheckBack = KingConfigSingleton.Instance.WarehouseReceiptMonths * -1;
                            }
                            catch (Exception ex)
                            {
                                // When the setting throws, the one-month default stays in effect
                                // and the query still runs.
                                if (SELVINIA.Helpers.Logging.IsErrorLoggingEnabled())
                                    _logger.Error("WarehouseReceiptMonths not set", ex);

                            }
                            // The ODBC driver binds "?" placeholders by position, so these two
                            // parameters must stay in the order of the WHERE clause. Their names
                            // are not used for matching.
                            command.Parameters.AddWithValue("MohaNawFilNummer", CreditorNumber?.Trim());
                            // The date is sent as text in year-month-day order without zero
                            // padding, e.g. 2024-3-7, and the driver has to accept this format.
                            command.Parameters.AddWithValue("MohkOntvangstDatum", System.DateTime.Today.AddMonths(NumberOfMonthsCheckBack).ToString("yyyy-M-d"));
                            // Parameters are added before execution, and the command text can be
                            // set in any order relative to them.
                            command.CommandText = Commandtext;
                            // Open is inside the try, so a connection failure is logged by the
                            // catch blocks below and the method still returns the placeholder.
                            connection.Open();
                            // The reader is accessed through its name indexer. A column missing
                            // from the SELECT raises IndexOutOfRangeException, which these catch
                            // blocks do not handle.
                            using (var reader = command.ExecuteReader())
                            {
                                // Each row is one receipt line and produces at most one
                                // WarehouseReceipt.
                                while (reader.Read())
                                {
                                    // A failure while building the log line must not skip the
                                    // receipt line, so it is swallowed here.
                                    try
                                    {
                                        // Only this log line sits inside the empty catch, so a
                                        // failure in the conversions further down is not swallowed
                                        // by it.
                                        if (SELVINIA.Helpers.Logging.IsLoggingEnabled())
                                            _logger.Info($"      Found warehousereceipt ID {reader["MohkNummer"]?.ToString()} - Factuur/ref {reader["MohkFactuurnummer"]?.ToString()} - Pakbon {reader["MohkPakbonnummerLeverancier"]?.ToString()} - Artikelnr. {reader["MohrArtCode"]?.ToString()}");
                                    }
                                    catch { }

                                    // All lines of one receipt share this key, so they get the
                                    // same open amount and the same keep-or-skip decision.
                                    string WorksheetID = reader["MohkNummer"]?.ToString();

                                    decimal RemainingForReceipt = 0;
                                    decimal RemainingForReceiptTotal = 0;
                                    // These start at zero so that a missing entry or a failed
                                    // parse leaves zero instead of a stale value from the previous
                                    // row.
                                    decimal RemainingForReceiptBooked = 0;
                                    // A receipt with no entry in ReceiptsBooked or RemainingItems
                                    // leaves its TryParse target at zero, and so does a
                                    // RemainingTotal string that does not parse in the current
                                    // culture.
                                    decimal.TryParse(ReceiptsBooked.FirstOrDefault(x => x.WarehouseReceiptID == WorksheetID)?.RemainingTotal, out RemainingForReceiptTotal);
                                    // A zero here cannot show whether the receipt was missing from
                                    // RemainingItems. The Any check below settles that separately.
                                    decimal.TryParse(RemainingItems.FirstOrDefault(x => x.WarehouseReceiptID == WorksheetID)?.RemainingTotal, out RemainingForReceiptBooked);

                                    // The booked total minus the remaining total gives the amount
                                    // still open for this receipt, e.g. 250.00 - 100.00 = 150.00.
                                    RemainingForReceipt = RemainingForReceiptTotal - RemainingForReceiptBooked;

                                    // A line is kept when something is still open, or when the
                                    // receipt has no entry in RemainingItems at all. A receipt
                                    // that is listed there and nets to exactly zero is left out.
                                    if (RemainingForReceipt != 0 || !(RemainingItems.Any(x => x.WarehouseReceiptID == WorksheetID)))
                                    {

                                        // ItemBuyingPrice takes MohrInkoopprijs, then
                                        // MohrArtKostprijsEx, then 0. ItemBuyingPricePer defaults
                                        // to 1 when NULL. The VAT fields are set to the fixed
                                        // values 0 and 99999 rather than read from the row.
                                        // ItemBuyingUnit and ItemBuyingUnitAtSupplier both start
                                        // as MohrInkoopEenheid.
                                        ItemSupplierInformation Supplier = new ItemSupplierInformation()
                                        {
                                            EANCode = reader["MohrArtDefaultEanCode"]?.ToString(),
                                            ItemBuyingDiscountPercentage = Convert.IsDBNull(reader["MohrKortingPercentage"]) ? 0 : Convert.ToDecimal(reader["MohrKortingPercentage"]),
                                            ItemBuyingDiscountType = Convert.IsDBNull(reader["MohrKortingSoort"]) ? 0 : Convert.ToInt32(reader["MohrKortingSoort"]),
                                            ItemBuyingDiscountValue = Convert.IsDBNull(reader["MohrKortingBedrag"]) ? 0 : Convert.ToDecimal(reader["MohrKortingBedrag"]),
                                            ItemBuyingNote = reader["MohrArtOpmerking"]?.ToString(),
                                            ItemBuyingPrice = Convert.IsDBNull(reader["MohrInkoopprijs"]) ? (Convert.IsDBNull(reader["MohrArtKostprijsEx"]) ? 0 : Convert.ToDecimal(reader["MohrArtKostprijsEx"])) : Convert.ToDecimal(reader["MohrInkoopprijs"]),
                                            ItemBuyingPricePer = Convert.IsDBNull(reader["MohrPrijsPer"]) ? 1 : Convert.ToDecimal(reader["MohrPrijsPer"]),
                                            ItemBuyingUnit = reader["MohrInkoopEenheid"]?.ToString(),
                                            ItemBuyingUnitAtSupplier = reader["MohrInkoopEenheid"]?.ToString(),
                                            ItemCodeAtSupplier = reader["MohrArtCodeBijLeverancier"]?.ToString(),
                                            ItemCostPriceEx = Convert.IsDBNull(reader["MohrArtKostprijsEx"]) ? 0 : Convert.ToDecimal(reader["MohrArtKostprijsEx"]),
                                            ItemStockUnitsInBuyingUnit = Convert.IsDBNull(reader["MohrVoorraadEenhedenInInkoopEenheid"]) ? 0 : Convert.ToInt32(reader["MohrVoorraadEenhedenInInkoopEenheid"]),
                                            ItemSupplierDescription = reader["MohrArtOms"]?.ToString(),
                                            ItemVATPercentage = 0,
                                            ItemVATType = 99999,
                                            SeparateBuyingPrice = false,
                                            SupplierIsDefault = false
                                        };
                                        //Receipt in voorraadeenheden, inkoop of artikeleenheid ophalen
                                        decimal ReceivedStock = 0;
                                        // A MohrInkoopprijsPer of 0 means the quantity is counted
                                        // in buying units, so the price applies per single unit.
                                        // Any other value, or null, uses MohrAantal and the item's
                                        // own unit description.
                                        if ((Convert.IsDBNull(reader["MohrInkoopprijsPer"]) ? 1 : Convert.ToInt32(reader["MohrInkoopprijsPer"])) == 0)
                                        {
                                            // The count of buying units is used as the received
                                            // quantity, and NULL counts as 0.
                                            ReceivedStock = Convert.IsDBNull(reader["MohrAantalInkoopEenheden"]) ? 0 : Convert.ToDecimal(reader["MohrAantalInkoopEenheden"]);
                                            // This overrides the MohrPrijsPer value from the
                                            // initializer, so in this branch the price is always
                                            // per single unit.
                                            Supplier.ItemBuyingPricePer = 1;
                                        }
                                        else
                                        {
                                            // MohrAantal becomes the received quantity. Only
                                            // ItemBuyingUnit switches to the item's unit
                                            // description, while ItemBuyingUnitAtSupplier keeps
                                            // MohrInkoopEenheid.
                                            ReceivedStock = Convert.IsDBNull(reader["MohrAantal"]) ? 0 : Convert.ToDecimal(reader["MohrAantal"]);
                                            Supplier.ItemBuyingUnit = reader["MohrArtOmsEenheid"]?.ToString();
                                        }
                                        //Receipt inkoop prijs met eventuele korting (kan inkoopprijs zijn, maar als die 0 is een kostprijs)
                                        decimal BuyingPrice = CalculateWarehouseReceiptBuyingPrice(Convert.IsDBNull(reader["MohrInkoopprijs"]) ? (Convert.IsDBNull(reader["MohrArtKostprijsEx"]) ? 0 : Convert.ToDecimal(reader["MohrArtKostprijsEx"])) : Convert.ToDecimal(reader["MohrInkoopprijs"]), Supplier.ItemBuyingDiscountPercentage, Supplier.ItemBuyingDiscountValue);
                                        //for custom need to get vrrub aankoopgrootboek
                                        string PurchaseLedgerNumber = "";
                                        // The ledger number from the item's free field is looked
                                        // up only when that custom option is active. Otherwise it
                                        // stays an empty string.
                                        if (CustomDevSingleton.Instance.IsPrideVikCustomDevActive())
                                        {
                                            // Runs once for each kept line. With the option
                                            // active, a receipt with many lines triggers as many
                                            // lookups, and the result is stored as returned.
                                            PurchaseLedgerNumber = GetItemVrijerubriekValue(reader["MohrArtCode"]?.ToString(), KingConfigSingleton.Instance.CustomDev_VRBuyingLedgerNumber, ConnectionString);
                                        }

                                        warehouseReceipts.Add(new WarehouseReceipt()
                                        {
                                            CreditorName = reader["MohaNaam1"]?.ToString(),
                                            CreditorNumber = reader["MohaNawFilNummer"]?.ToString(),
                                            DeliveryNoteNumber = reader["MohkPakbonnummerLeverancier"]?.ToString(),
                                            InvoiceReferenceNumber = reader["MohkFactuurnummer"]?.ToString(),
                                            ItemCode = reader["MohrArtCode"]?.ToString(),
                                            ItemCodeWithSupplier = reader["MohrArtCodeBijLeverancier"]?.ToString(),
                                            ItemDescription = reader["MohrArtOms"]?.ToString(),
                                            ProcessedWarehouseReceipt = true,
                                            ReceivedStock = ReceivedStock,
                                            RowNumber = Convert.ToInt32(reader["MohrRegelnr"]).ToString("000"),
                                            RowType = reader["MohrRegelSoort"]?.ToString(),
                                            WareHouseReceiptID = reader["MohkNummer"]?.ToString(),
                                            RowValue = ReceivedStock * BuyingPrice,
                                            ReceivedDate = Convert.IsDBNull(reader["MohkOntvangstDatum"]) ? DateTime.MinValue : (DateTime)reader["MohkOntvangstDatum"],
                                            BuyingledgerNumber = Convert.IsDBNull(reader["MohrOpbrGrpNummer"]) ? null : ledgerlist.FirstOrDefault(x => x.BuyingGroupNumber == Convert.ToInt32(reader["MohrOpbrGrpNummer"]))?.BuyingledgerNumber,
                                            BuyingledgerName = Convert.IsDBNull(reader["MohrOpbrGrpNummer"]) ? null : ledgerlist.FirstOrDefault(x => x.BuyingGroupNumber == Convert.ToInt32(reader["MohrOpbrGrpNummer"]))?.BuyingledgerName,
                                            VVP = Convert.IsDBNull(reader["MohrArtKostprijsEx"]) ? 0 : Convert.ToDecimal(reader["MohrArtKostprijsEx"]),
                                            KingVATCode = "0",
                                            KingTarriff = 0,
                                            StillToProcess = RemainingForReceipt,
                                            AlreadyBooked = RemainingForReceiptBooked != 0 ? true : false,
                                            CurrencyCode = reader["MohkValCode"]?.ToString(),
                                            BuyingPrice = BuyingPrice,
                                            SupplierInformation = Supplier,
                                            PurchaseLedgerNumber = PurchaseLedgerNumber,
                                            PurchaseComment = reader["MohrOpm"]?.ToString(),
                                            OrderNumber = Convert.IsDBNull(reader["MohrBstKopNummer"]) ? 0 : Convert.ToInt64(reader["MohrBstKopNummer"]),
                                            OrderReference = reader["MohrBstKopReferentie"]?.ToString(),
                                            WareHouseReceiptType = Convert.IsDBNull(reader["MohkfbGid"]) ? "MAG" : "LEV"
                                        });
                                    }
                                }
                            }
                        }
                    }
                    catch (OdbcException ex)
                    {
                        // Reading stops at the first error, and the lines already added are kept.
                        // The placeholder is still inserted afterwards, so the caller gets a
                        // partial list without any sign of the failure.
                        if (SELVINIA.Helpers.Logging.IsErrorLoggingEnabled())
                            _logger.Error("GetWareHouseReceipts", ex);
                    }
                    catch (InvalidOperationException ex)
                    {
                        // Handled the same way as the ODBC case: it is logged, not rethrown, and
                        // the partial list is kept.
                        if (SELVINIA.Helpers.Logging.IsErrorLoggingEnabled())
                            _logger.Error("GetWareHouseReceipts", ex);
                    }
                }
            }

            //Add dummy line if there was no valid match so user has a selection option
            warehouseReceipts.Insert(0, new WarehouseReceipt()
            {
                BuyingPrice = 0,
                CreditorName = "",
                CreditorNumber = CreditorNumber?.Trim(),
                DeliveryNoteNumber = "",
                InvoiceReferenceNumber = "GEENMATCH",
                ItemCode = "",
                ItemCodeWithSupplier = "",
                ItemDescription = "",
                ProcessedWarehouseReceipt = false,
                ReceivedStock = 0,
                RowNumber = "-1",
                RowType = "",
                WareHouseReceiptID = "GEENMATCH",
                RowValue = 0,
                SupplierInformation = new ItemSupplierInformation()
                {
                    EANCode = "",
                    ItemBuyingDiscountPercentage = 0,
                    ItemBuyingDiscountType = 0,
                    ItemBuyingDiscountValue = 0,
                    ItemBuyingNote = "",
                    ItemBuyingPrice = 0,
                    ItemBuyingPricePer = 1,
                    ItemBuyingUnit = "",
                    ItemBuyingUnitAtSupplier = "",
                    ItemCodeAtSupplier = "",
                    ItemCostPriceEx = 0,
                    ItemStockUnitsInBuyingUnit = 1,
                    ItemSupplierDescription = "",
                    ItemVATPercentage = 0,
                    ItemVATType = 0,
                    SeparateBuyingPrice = false,
                    SupplierIsDefault = false
                },
                ReceivedDate = DateTime.MinValue,
                BuyingledgerNumber = "",
                BuyingledgerName = "",
                VVP = 0,
                KingVATCode = "NVT",
                KingTarriff = 0,
                StillToProcess = 0,
                CurrencyCode = "Eur",
                PurchaseComment = "",
                PurchaseLedgerNumber = "",
                OrderNumber = 0,
                OrderReference = ""
            });

            // The placeholder is inserted last at index 0, so real lines start at index 1. It can
            // be told apart by ProcessedWarehouseReceipt being false, RowNumber "-1", KingVATCode
            // "NVT" and CurrencyCode "Eur". Its ItemStockUnitsInBuyingUnit is 1 and its
            // ReceivedDate is DateTime.MinValue.
            return warehouseReceipts;
        }
    }
}
