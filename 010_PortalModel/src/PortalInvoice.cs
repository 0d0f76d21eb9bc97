/*
 * Describes one invoice as shown in the portal: creditor, amounts, booking and due dates, where
 * its PDF lives, and its approval state. An invoice owns three child lists, Approvercollection of
 * PortalApprover, SplitRowCollection of PortalSplitRow and ApprovalCollection of Approval, and
 * each of those child types carries an InvoiceGUID of its own. PreviousInvoiceGUID and
 * NextInvoiceGUID refer to other invoices by GUID. Approval is a shorter per-step record with a
 * numeric status.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace PortalModel
{
    public class PortalInvoice
    {
        public int ID { get; set; }
        public string CreditorNumber { get; set; }
        public string CreditorName { get; set; }
        public string ExternalCustomerID { get; set; }
        public string ExternalInvoiceID { get; set; }
        public string InvoiceDescription { get; set; }
        /// <summary>
        /// Amounts are strings, so any parsing or rounding is left to the code that reads them.
        /// </summary>
        public string InvoiceTotal { get; set; }
        public string VATDescription { get; set; }
        public string InvoiceVATTotal { get; set; }
        public string JournalRowDescription { get; set; }
        public string LedgerDescription { get; set; }
        public string PaymentDescription { get; set; }
        public string CurrencyCode { get; set; }
        public string DAIngelezen { get; set; }
        public string FAIngelezen { get; set; }
        public string KingPDFLocation { get; set; }
        public string KingAdministratieCode { get; set; }
        public string InvoiceBookingDate
        {
            get;
            set;
        }
        public string InvoiceCostBookingDate
        {
            get;
            set;
        }
        /// <summary>
        /// InvoiceDate is text, while SortInvoiceDate below holds a DateTime that can be compared
        /// directly.
        /// </summary>
        [DisplayFormat(DataFormatString = "{0:dd MMMM yyyy}")]
        public string InvoiceDate { get; set; }

        [DisplayFormat(DataFormatString = "{0:dd MMMM yyyy}")]
        public string InvoiceDueDate { get; set; }
        public bool? DirectDebitInvoice { get; set; }
        /// <summary>
        /// Stored as an int, unlike the string ApprovalStatus further down and the string
        /// InvoiceStatus in InvoiceUploaded.
        /// </summary>
        public int InvoiceStatus { get; set; }
        public string AzureAccountName { get; set; }
        public string AzureAccountObjectID { get; set; }
        public DateTime SortInvoiceDate { get; set; }

        public long ApproverID { get; set; }
        public string PreviousInvoiceGUID { get; set; }
        public string NextInvoiceGUID { get; set; }
        public string InvoiceGUID { get; set; }
        public string OnlinePDFLocation { get; set; }
        public List<PortalApprover> Approvercollection { get; set; }
        public List<PortalSplitRow> SplitRowCollection { get; set; }
        public List<Approval> ApprovalCollection { get; set; }

        public string ApproveComments { get; set; }
        public string ApprovalStatus { get; set; }
        [DisplayFormat(DataFormatString = "{0:dd MMMM yyyy}")]
        public DateTime ApproveBeforeDate { get; set; }
        public string ImageLocation { get; set; }
        public string ProcessorQuestion { get; set; }

        /// <summary>
        /// Nullable long, so an invoice with no forward target can leave it unset.
        /// </summary>
        public long? ForwardToApproverID { get; set; }
        public string ForwardToApproverName { get; set; }

        public string ApproverCommentForNextApprover { get; set; }

        public bool? LockForwarding { get; set; }


        public bool? Archived { get; set; }

        public string CreatedByApproverComment { get; set; }
        public string ForwardedByApproverName { get; set; }
        public string ApprovalGUID { get; set; }
        /// <summary>
        /// The same Version type is carried by SyncRequest and the update messages.
        /// </summary>
        public Version SELVINIAVersion { get; set; }

    }
    public class Approval {
        public string InvoiceGUID { get; set; }
        public string ApproverName { get; set; }
        /// <summary>
        /// Status is an int here but a string in PortalApprover.
        /// </summary>
        public int ApprovalStatus { get; set; }
        public DateTime LastUpdated { get; set; }
        public string Comments { get; set; }

        public long? CreateByApproverID_FK { get; set; }
        public string CreatedByApproverComment { get; set; }

        public bool? Archived { get; set; }
        public double? ApproveOrder { get; set; }
    }
}
