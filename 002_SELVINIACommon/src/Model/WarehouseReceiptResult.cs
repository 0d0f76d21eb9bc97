/*
 * Summarizes one warehouse receipt: its header fields, its rows as a list of WarehouseReceipt, and
 * counters for rows, matches and quantity still to process. Only WorkWithThisReceipt raises a
 * change notification when it is set.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;

namespace SELVINIA.Common.Model
{
    public class WarehouseReceiptResult : ObjectBase
    {
        /// <summary>
        /// used in our repository to check the creditno
        /// </summary>
        public string ReceiptNumber { get; set; }
        public string ReceiptType { get; set; }
        public DateTime Created { get; set; }

        /// <summary>
        /// not used in our repository
        /// </summary>
        public string ExternalWarehouseReceiptNumber { get; set; }
        public string InvoiceReferenceNumber { get; set; }
        public string OrderNumber { get; set; }
        public string OrderReference { get; set; }
        public List<WarehouseReceipt> WarehouseReceipt { get; set; }
        /// <summary>
        /// These counters are stored values, not derived here from the WarehouseReceipt list, so
        /// whatever fills the list must keep them in step.
        /// </summary>
        public int TotalRows { get; set; }
        public int FoundMatches { get; set; }
        public int MissingMatches { get; set; }
        public decimal StillToProcess { get; set; }
        public bool AlreadyBooked { get; set; }
        public string CurrencyCode { get; set; }
        public bool UserEdited { get; set; }

        private bool _WorkWithThisReceipt = false;
        public bool WorkWithThisReceipt
        {
            get { return _WorkWithThisReceipt; }
            set
            {
                _WorkWithThisReceipt = value;
                OnPropertyChanged("WorkWithThisReceipt");
            }
        }
    }
}
