/*
 * Keeps one lazily created instance through which callers share data for processing warehouse
 * receipts. It holds a scanned invoice ID, creditor details, an external receipt number, UBL,
 * Excel and PDF locations, a cost booking date, a receipt list and decimal counts for prices and
 * stock.
 */
using System;
using System.Collections.Generic;
using SELVINIA.Common.Model;

namespace SELVINIA.Common.Singletons
{
    public sealed class ProcessWarehouseReceipt
    {
        public static ProcessWarehouseReceipt Instance { get { return lazy.Value; } }

        private ProcessWarehouseReceipt() { }

        private static readonly Lazy<ProcessWarehouseReceipt> lazy = new Lazy<ProcessWarehouseReceipt>(() => new ProcessWarehouseReceipt());

        #region instance fields
        public Int64 ScannedInvoiceID { get; set; }

        public string CreditorNumber { get; set; }

        public string CreditorName { get; set; }

        public string ExternalWarehouseReceiptNumber { get; set; }

        public string UBLLocation { get; set; }

        public string ExcelLocation { get; set; }

        public string PDFLocation { get; set; }

        /// <summary>
        /// Holds DateTime.MinValue until a caller sets a date.
        /// </summary>
        public DateTime InvoiceCostBookingDate { get; set; }

        /// <summary>
        /// Null until a caller assigns a list; nothing here creates it.
        /// </summary>
        public List<WarehouseReceipt> WarehouseReceipts { get; set; }

        public int PriceDecimals { get; set; }

        public int StockDecimals { get; set; }

        #endregion
    }
}
