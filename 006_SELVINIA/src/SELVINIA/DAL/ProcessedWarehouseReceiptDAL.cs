/*
 * Reads and writes rows of the ProcessedWarehouseReceipt table through LINQ to SQL. The same class
 * serves as the row carrier and as the access object, and its methods never use the instance's own
 * properties. Every read joins each receipt to its BatchScannedInvoice on ScannedInvoiceID and
 * filters on that invoice's FactuurStatus, so receipts with no matching invoice never come back.
 * Update and both deletes match on IDs alone, without that status check. Each method takes a
 * DataContext from DatabaseDAL.Context, disposes it when its using block ends, and rethrows any
 * exception unchanged.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Linq;
using System.Linq;

namespace SELVINIA.DAL
{
    /// <summary>
    /// Holds one receipt row in its properties. The query methods build new instances from database
    /// rows rather than filling this one, and the save and update methods take their values from
    /// the argument rather than from this instance.
    /// </summary>
    public class ProcessedWarehouseReceiptDAL
    {
        /// <summary>
        /// Database key. Callers that build an instance themselves leave it at 0, and
        /// SaveProcessedWarehouseReceipt ignores it because the insert does not copy it.
        /// </summary>
        public long ID { get; set; }

        /// <summary>
        /// Links the row to a BatchScannedInvoice, and every read joins on it to apply the
        /// FactuurStatus filter.
        /// </summary>
        public long ScannedInvoiceID { get; set; }

        public string ReceiptNumber { get; set; }

        public string ArticleNumber { get; set; }

        /// <summary>
        /// A null in the database is read back as 0, so a caller cannot tell a missing value from
        /// zero.
        /// </summary>
        public decimal InvoiceStock { get; set; }

        /// <summary>
        /// Follows the same null-to-0 rule as InvoiceStock.
        /// </summary>
        public decimal InvoicePrice { get; set; }

        /// <summary>
        /// Held as a string and matched by string equality in the queries, so a row stored with
        /// "01" does not match a lookup for "1".
        /// </summary>
        public string RowNumber { get; set; }

        /// <summary>
        /// Returns every receipt row for this receipt, article and row number across all invoices,
        /// ordered by ID, or an empty list when none match.
        /// </summary>
        public List<ProcessedWarehouseReceiptDAL> GetProcessedWarehouseReceiptByReceiptAndArticleNumberAndRowNumber(string ReceiptNumber, string ArticleNumber, string RowNumber, bool showNonProcessed)
        {
            var processedwarehousereceipts = new List<ProcessedWarehouseReceiptDAL>();
            // The using block disposes the context when it ends, so each query is materialised
            // with ToList inside the block before the result leaves the method.
            using (DataContext dc = DatabaseDAL.Context)
            {
                try
                {
                    // With true, rows on invoices with status Gearchiveerd are kept and only
                    // Verwijderen is dropped; with false, both statuses are dropped. A row on a
                    // Gearchiveerd invoice therefore appears only when the flag is true.
                    if(showNonProcessed == true)
                    {
                        processedwarehousereceipts = (from receipt in dc.GetTable<SQL.ProcessedWarehouseReceipt>()
                                                      join invoice in dc.GetTable<SQL.BatchScannedInvoice>() on receipt.ScannedInvoiceID equals invoice.ID
                                                      where receipt.ReceiptNumber == ReceiptNumber 
                                                      && receipt.ArticleNumber == ArticleNumber 
                                                      && receipt.RowNumber == RowNumber
                                                      && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Verwijderen
                                                      orderby receipt.ID
                                                      select new ProcessedWarehouseReceiptDAL()
                                                      {
                                                          ID = receipt.ID,
                                                          ScannedInvoiceID = receipt.ScannedInvoiceID,
                                                          ReceiptNumber = receipt.ReceiptNumber,
                                                          ArticleNumber = receipt.ArticleNumber,
                                                          InvoiceStock = receipt.InvoiceStock ?? 0,
                                                          InvoicePrice = receipt.InvoicePrice ?? 0,
                                                          RowNumber = receipt.RowNumber
                                                      }).ToList();

                        return processedwarehousereceipts;
                    }
                    else if(showNonProcessed == false)
                    {
                        // Uses the same projection as the branch above and differs only by the
                        // extra Gearchiveerd condition, so a change to the mapping has to be made
                        // in both branches.
                        processedwarehousereceipts = (from receipt in dc.GetTable<SQL.ProcessedWarehouseReceipt>()
                                                      join invoice in dc.GetTable<SQL.BatchScannedInvoice>() on receipt.ScannedInvoiceID equals invoice.ID
                                                      where receipt.ReceiptNumber == ReceiptNumber
                                                      && receipt.ArticleNumber == ArticleNumber
                                                      && receipt.RowNumber == RowNumber
                                                      && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Gearchiveerd
                                                      && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Verwijderen
                                                      orderby receipt.ID
                                                      select new ProcessedWarehouseReceiptDAL()
                                                      {
                                                          ID = receipt.ID,
                                                          ScannedInvoiceID = receipt.ScannedInvoiceID,
                                                          ReceiptNumber = receipt.ReceiptNumber,
                                                          ArticleNumber = receipt.ArticleNumber,
                                                          InvoiceStock = receipt.InvoiceStock ?? 0,
                                                          InvoicePrice = receipt.InvoicePrice ?? 0,
                                                          RowNumber = receipt.RowNumber
                                                      }).ToList();

                        return processedwarehousereceipts;
                    }
                }
                catch(Exception ex)
                {
                    throw;
                }
            }

            return processedwarehousereceipts;
        }

        /// <summary>
        /// Looks up a single row by invoice, receipt, article and row number, skipping invoices
        /// with status Gearchiveerd or Verwijderen.
        /// </summary>
        public ProcessedWarehouseReceiptDAL GetProcessedWarehouseReceiptByScannedInvoiceIDAndReceiptNumberAndArticleNumberAndRowNumber(string ReceiptNumber, string ArticleNumber, string RowNumber, long ScannedInvoiceID)
        {
            // The query result replaces this placeholder, so when nothing matches the method
            // returns null rather than an empty object.
            var processedwarehousereceipt = new ProcessedWarehouseReceiptDAL();
            using (DataContext dc = DatabaseDAL.Context)
            {
                try
                {
                    // Ordering by receipt.ID makes FirstOrDefault pick the lowest ID when several
                    // rows share the same four keys.
                    processedwarehousereceipt = (from receipt in dc.GetTable<SQL.ProcessedWarehouseReceipt>()
                                                 join invoice in dc.GetTable<SQL.BatchScannedInvoice>() on receipt.ScannedInvoiceID equals invoice.ID
                                                 where receipt.ScannedInvoiceID == ScannedInvoiceID 
                                                 && receipt.ReceiptNumber == ReceiptNumber
                                                 && receipt.ArticleNumber == ArticleNumber
                                                 && receipt.RowNumber == RowNumber
                                                 && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Gearchiveerd
                                                 && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Verwijderen
                                                 orderby receipt.ID
                                                 select new ProcessedWarehouseReceiptDAL()
                                                 {
                                                     ID = receipt.ID,
                                                     ScannedInvoiceID = receipt.ScannedInvoiceID,
                                                     ReceiptNumber = receipt.ReceiptNumber,
                                                     ArticleNumber = receipt.ArticleNumber,
                                                     InvoiceStock = receipt.InvoiceStock ?? 0,
                                                     InvoicePrice = receipt.InvoicePrice ?? 0,
                                                     RowNumber = receipt.RowNumber
                                                 }).FirstOrDefault();
                }
                catch (Exception ex)
                {
                    throw;
                }
            }

            return processedwarehousereceipt;
        }

        /// <summary>
        /// Returns all rows of one receipt on one invoice, for any article and row number, ordered
        /// by ID. It applies the same status exclusions as the single-row lookup.
        /// </summary>
        public List<ProcessedWarehouseReceiptDAL> GetProcessedWarehouseReceiptByReceiptNumberAndScannedInvoiceID(string ReceiptNumber, long ScannedInvoiceID)
        {
            var processedwarehousereceipts = new List<ProcessedWarehouseReceiptDAL>();
            using (DataContext dc = DatabaseDAL.Context)
            {
                try
                {
                    processedwarehousereceipts = (from receipt in dc.GetTable<SQL.ProcessedWarehouseReceipt>()
                                                  join invoice in dc.GetTable<SQL.BatchScannedInvoice>() on receipt.ScannedInvoiceID equals invoice.ID
                                                  where receipt.ReceiptNumber == ReceiptNumber && receipt.ScannedInvoiceID == ScannedInvoiceID
                                                  && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Gearchiveerd
                                                  && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Verwijderen
                                                  orderby receipt.ID
                                                  select new ProcessedWarehouseReceiptDAL()
                                                  {
                                                      ID = receipt.ID,
                                                      ScannedInvoiceID = receipt.ScannedInvoiceID,
                                                      ReceiptNumber = receipt.ReceiptNumber,
                                                      ArticleNumber = receipt.ArticleNumber,
                                                      InvoiceStock = receipt.InvoiceStock ?? 0,
                                                      InvoicePrice = receipt.InvoicePrice ?? 0,
                                                      RowNumber = receipt.RowNumber
                                                  }).ToList();                                    
                }
                catch (Exception ex)
                {
                    throw;
                }
            }

            return processedwarehousereceipts;
        }

        /// <summary>
        /// Returns only the receipt numbers on the invoice, each once;
        /// Distinct without orderby leaves their order to the database.
        /// </summary>
        public List<string> GetProcessedWarehouseReceiptNumbersByScannedInvoiceID(long ScannedInvoiceID)
        {
            var processedwarehousereceipt = new List<string>();
            using (DataContext dc = DatabaseDAL.Context)
            {
                try
                {
                    // The join still applies here, so the list is empty both when the invoice has
                    // no receipts and when its status is Gearchiveerd or Verwijderen.
                    processedwarehousereceipt = (from receipt in dc.GetTable<SQL.ProcessedWarehouseReceipt>()
                                                 join invoice in dc.GetTable<SQL.BatchScannedInvoice>() on receipt.ScannedInvoiceID equals invoice.ID
                                                 where receipt.ScannedInvoiceID == ScannedInvoiceID
                                                 && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Gearchiveerd
                                                 && invoice.FactuurStatus != (int)Enums.Enums.InvoiceStatus.Verwijderen
                                                 select receipt.ReceiptNumber).Distinct().ToList();
                }
                catch (Exception ex)
                {
                    throw;
                }
            }

            return processedwarehousereceipt;
        }


        /// <summary>
        /// Inserts a new row from the argument's values and returns its ID; the argument's own ID
        /// is never copied into the row.
        /// </summary>
        public long SaveProcessedWarehouseReceipt(ProcessedWarehouseReceiptDAL processedreceipt)
        {
            using (DataContext dc = DatabaseDAL.Context)
            {
                try
                {
                    // InvoiceStock and InvoicePrice come from non-nullable decimals, so a row
                    // saved here never holds null in those columns.
                    var ProcessedWarehouseReceipt = new SQL.ProcessedWarehouseReceipt
                    {
                        ScannedInvoiceID = processedreceipt.ScannedInvoiceID,
                        ReceiptNumber = processedreceipt.ReceiptNumber,
                        ArticleNumber = processedreceipt.ArticleNumber,
                        InvoiceStock = processedreceipt.InvoiceStock,
                        InvoicePrice = processedreceipt.InvoicePrice,
                        RowNumber = processedreceipt.RowNumber
                    };

                    dc.GetTable<SQL.ProcessedWarehouseReceipt>().InsertOnSubmit(ProcessedWarehouseReceipt);
                    dc.SubmitChanges();

                    // The ID is read only after SubmitChanges, because the insert reaches the
                    // database there and any value the mapping takes back from it is only then in
                    // place.
                    return ProcessedWarehouseReceipt.ID;
                }
                catch(Exception ex)
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Finds the row by ID alone, without the invoice status filter, and overwrites only
        /// InvoicePrice and InvoiceStock. Receipt, article, row number and the invoice link stay
        /// unchanged.
        /// </summary>
        public long UpdateProcessedWarehouseReceipt(ProcessedWarehouseReceiptDAL processedreceipt)
        {
            using (DataContext dc = DatabaseDAL.Context)
            {
                try
                {
                    var ProcessedWarehouseReceipt = dc.GetTable<SQL.ProcessedWarehouseReceipt>().Where(warehousereceipt => warehousereceipt.ID == processedreceipt.ID).FirstOrDefault();
                    // When no row has that ID, nothing is written and the method falls through to
                    // return 0.
                    if(ProcessedWarehouseReceipt != null)
                    {
                        ProcessedWarehouseReceipt.InvoicePrice = processedreceipt.InvoicePrice;
                        ProcessedWarehouseReceipt.InvoiceStock = processedreceipt.InvoiceStock;

                        dc.SubmitChanges();

                        // Returns the ID that was passed in, which confirms the row existed and
                        // was changed.
                        return ProcessedWarehouseReceipt.ID;
                    }
                }
                catch(Exception ex)
                {
                    throw;
                }
            }

            return 0;
        }

        /// <summary>
        /// Deletes one row by ID, whatever its invoice's status, and returns false when the ID
        /// matches no row.
        /// </summary>
        public bool DeleteProcessedWarehouseReceipt(long ProcessedWarehouseReceiptID)
        {
            using (DataContext dc = DatabaseDAL.Context)
            {
                try
                {
                    var ProcessedWarehouseReceipt = dc.GetTable<SQL.ProcessedWarehouseReceipt>().Where(warehousereceipt => warehousereceipt.ID == ProcessedWarehouseReceiptID).FirstOrDefault();
                    if(ProcessedWarehouseReceipt != null)
                    {
                        dc.GetTable<SQL.ProcessedWarehouseReceipt>().DeleteOnSubmit(ProcessedWarehouseReceipt);
                        dc.SubmitChanges();

                        return true;
                    }
                }
                catch(Exception ex)
                {
                    throw;
                }
            }

            return false;
        }

        /// <summary>
        /// Deletes every receipt row linked to the invoice, without checking the invoice's status.
        /// </summary>
        public bool DeleteProcessedWarehouseReceiptByScannedInvoiceID(long ScannedInvoiceID)
        {
            using (DataContext dc = DatabaseDAL.Context)
            {
                try
                {
                    // ToList loads all matching rows into memory before any of them is queued for
                    // deletion.
                    var ProcessedWarehouseReceipt = dc.GetTable<SQL.ProcessedWarehouseReceipt>().Where(warehousereceipt => warehousereceipt.ScannedInvoiceID == ScannedInvoiceID).ToList();
                    foreach(var warehousereceipt in ProcessedWarehouseReceipt)
                    {
                        dc.GetTable<SQL.ProcessedWarehouseReceipt>().DeleteOnSubmit(warehousereceipt);
                        // SubmitChanges runs once per row, so each delete is sent on its own.
                        // Unless a surrounding transaction exists, rows deleted before a failure
                        // stay deleted and the exception propagates.
                        dc.SubmitChanges();
                    }
                }
                catch(Exception ex)
                {
                    throw;
                }
            }

            // Returns true whether or not any rows existed, so true does not mean something was
            // deleted; failures surface only as exceptions.
            return true;
        }

    }
}
