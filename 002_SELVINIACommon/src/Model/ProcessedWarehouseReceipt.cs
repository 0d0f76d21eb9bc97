/*
 * Wraps the data-access class ProcessedWarehouseReceiptDAL in static methods that read, save,
 * update and delete receipt rows tied to a scanned invoice. Each read method creates a fresh DAL
 * object and fetches its records. It then copies every field into a new ProcessedWarehouseReceipt,
 * casting IDs to long and amounts to decimal. The write methods copy fields the other way onto a
 * DAL object and pass it to that object's own save or update method. No state is kept between
 * calls. Reads catch every exception, print its message and fall back to an empty list or null,
 * while save, update and delete let exceptions reach the caller.
 */
using SELVINIA.DAL;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SELVINIA.Common.Model
{
    /// <summary>
    /// Plain data holder whose seven properties mirror one stored row; the static methods below do
    /// all loading and storing.
    /// </summary>
    public class ProcessedWarehouseReceipt : ObjectBase
    {
        public long ID { get; set; }
        public long ScannedInvoiceID { get; set; }
        public string ReceiptNumber { get; set; }
        public string ArticleNumber { get; set; }
        public decimal InvoiceStock { get; set; }
        public decimal InvoicePrice { get; set; }
        /// <summary>
        /// Kept as a string, so the row number is passed to the DAL and matched exactly as given.
        /// </summary>
        public string RowNumber { get; set; }


        /// <summary>
        /// All four arguments go straight to the DAL query; showNonProcessed is only forwarded, so
        /// its effect on the result is decided there.
        /// </summary>
        public static List<ProcessedWarehouseReceipt> GetProcessedWarehouseReceiptByReceiptAndArticleNumberAndRowNumber(string ReceiptNumber, string ArticleNumber, string RowNumber, bool showNonProcessed)
        {
            ProcessedWarehouseReceiptDAL process = new ProcessedWarehouseReceiptDAL();
            List<ProcessedWarehouseReceipt> sourceList = new List<ProcessedWarehouseReceipt>();
            try
            {

                // The projection runs inside the try and is assigned only after ToList completes,
                // so an exception from the query or from any explicit cast leaves sourceList as
                // the empty list created above, discarding rows already converted.
                sourceList = process.GetProcessedWarehouseReceiptByReceiptAndArticleNumberAndRowNumber(ReceiptNumber, ArticleNumber, RowNumber, showNonProcessed).Select(x => new ProcessedWarehouseReceipt()
                {
                    ID = (long)x.ID,
                    ScannedInvoiceID = (long)x.ScannedInvoiceID,
                    ReceiptNumber = x.ReceiptNumber,
                    ArticleNumber = x.ArticleNumber,
                    InvoiceStock = (decimal)x.InvoiceStock,
                    InvoicePrice = (decimal)x.InvoicePrice,
                    RowNumber = x.RowNumber
                }).ToList();
            }
            catch (Exception ex)
            {
                // The error is only printed; callers get an empty list and cannot tell a failure
                // from a search with no matches.
                Console.WriteLine(ex.Message);
            }
            return sourceList;
        }

        /// <summary>
        /// Returns null both when the DAL finds no matching row and when the lookup or a cast
        /// throws.
        /// </summary>
        public static ProcessedWarehouseReceipt GetProcessedWarehouseReceiptByScannedInvoiceIDAndReceiptNumberAndArticleNumberAndRowNumber(string ReceiptNumber, string ArticleNumber, string RowNumber, long ScannedInvoiceID)
        {
            ProcessedWarehouseReceiptDAL process = new ProcessedWarehouseReceiptDAL();
            ProcessedWarehouseReceipt processedwarehousereceipt = null;
            try
            {
                var temp = process.GetProcessedWarehouseReceiptByScannedInvoiceIDAndReceiptNumberAndArticleNumberAndRowNumber(ReceiptNumber, ArticleNumber, RowNumber, ScannedInvoiceID);
                // Guards the copy so a missing record yields null instead of a
                // NullReferenceException from reading temp.
                if (temp != null)
                {

                    processedwarehousereceipt = new ProcessedWarehouseReceipt()
                    {
                        ID = (long)temp.ID,
                        ScannedInvoiceID = (long)temp.ScannedInvoiceID,
                        ReceiptNumber = temp.ReceiptNumber,
                        ArticleNumber = temp.ArticleNumber,
                        InvoiceStock = (decimal)temp.InvoiceStock,
                        InvoicePrice = (decimal)temp.InvoicePrice,
                        RowNumber = temp.RowNumber
                    };
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
            return processedwarehousereceipt;
        }

        public static List<ProcessedWarehouseReceipt> GetProcessedWarehouseReceiptByReceiptNumberAndScannedInvoiceID(string ReceiptNumber, long ScannedInvoiceID)
        {
            ProcessedWarehouseReceiptDAL process = new ProcessedWarehouseReceiptDAL();
            List<ProcessedWarehouseReceipt> sourceList = new List<ProcessedWarehouseReceipt>();
            try
            {

                // Same conversion as the receipt, article and row lookup: a failure anywhere in
                // the query or the casts leaves the list empty.
                sourceList = process.GetProcessedWarehouseReceiptByReceiptNumberAndScannedInvoiceID(ReceiptNumber, ScannedInvoiceID).Select(x => new ProcessedWarehouseReceipt()
                {
                    ID = (long)x.ID,
                    ScannedInvoiceID = (long)x.ScannedInvoiceID,
                    ReceiptNumber = x.ReceiptNumber,
                    ArticleNumber = x.ArticleNumber,
                    InvoiceStock = (decimal)x.InvoiceStock,
                    InvoicePrice = (decimal)x.InvoicePrice,
                    RowNumber = x.RowNumber
                }).ToList();
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
            return sourceList;
        }

        public static List<string> GetProcessedWarehouseReceiptNumbersByScannedInvoiceID(long ScannedInvoiceID)
        {
            ProcessedWarehouseReceiptDAL process = new ProcessedWarehouseReceiptDAL();
            List<string> sourceList = new List<string>();
            try
            {

                // Returns the DAL's list object directly without copying it.
                sourceList = process.GetProcessedWarehouseReceiptNumbersByScannedInvoiceID(ScannedInvoiceID);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
            return sourceList;
        }

        /// <summary>
        /// Copies every field except ID onto a new DAL object, saves it and stores the returned
        /// value in that object's ID, which is then returned. With a null argument nothing is saved
        /// and the new DAL object's ID is returned unchanged.
        /// </summary>
        public static Int64 SaveProcessedWarehouseReceipt(ProcessedWarehouseReceipt processedreceipt)
        {
            ProcessedWarehouseReceiptDAL process = new ProcessedWarehouseReceiptDAL();
            if (processedreceipt != null)
            {
                process.ScannedInvoiceID = processedreceipt.ScannedInvoiceID;
                process.ReceiptNumber = processedreceipt.ReceiptNumber;
                process.ArticleNumber = processedreceipt.ArticleNumber;
                process.InvoiceStock = processedreceipt.InvoiceStock;
                process.InvoicePrice = processedreceipt.InvoicePrice;
                process.RowNumber = processedreceipt.RowNumber;
                // The DAL object is both the receiver and the argument of its own save method.
                process.ID = process.SaveProcessedWarehouseReceipt(process);
            }
            return process.ID;
        }

        /// <summary>
        /// Unlike the save, ID is copied too, since it selects the row to change; the value
        /// returned by the DAL update then replaces it and is returned.
        /// </summary>
        public static Int64 UpdateProcessedWarehouseReceipt(ProcessedWarehouseReceipt processedreceipt)
        {
            ProcessedWarehouseReceiptDAL process = new ProcessedWarehouseReceiptDAL();
            if (processedreceipt != null)
            {
                process.ID = processedreceipt.ID;
                process.ScannedInvoiceID = processedreceipt.ScannedInvoiceID;
                process.ReceiptNumber = processedreceipt.ReceiptNumber;
                process.ArticleNumber = processedreceipt.ArticleNumber;
                process.InvoiceStock = processedreceipt.InvoiceStock;
                process.InvoicePrice = processedreceipt.InvoicePrice;
                process.RowNumber = processedreceipt.RowNumber;
                process.ID = process.UpdateProcessedWarehouseReceipt(process);
            }
            return process.ID;
        }

        /// <summary>
        /// There is no try/catch here, so a DAL exception reaches the caller rather than becoming
        /// false.
        /// </summary>
        public static bool DeleteProcessedWarehouseReceipt(long ProcessedWarehouseReceiptID)
        {
            ProcessedWarehouseReceiptDAL process = new ProcessedWarehouseReceiptDAL();
            return process.DeleteProcessedWarehouseReceipt(ProcessedWarehouseReceiptID);
        }

        /// <summary>
        /// Deletes by scanned invoice ID rather than by row ID; what the DAL removes and returns is
        /// decided there, and exceptions pass through as in the single delete.
        /// </summary>
        public static bool DeleteProcessedWarehouseReceiptByScannedInvoiceID(long ScannedInvoiceID)
        {
            ProcessedWarehouseReceiptDAL process = new ProcessedWarehouseReceiptDAL();
            return process.DeleteProcessedWarehouseReceiptByScannedInvoiceID(ScannedInvoiceID);
        }

    }
}
