/*
 * Holds one approver's place on an invoice's approval route, plus the small record sent back after
 * a sync. Each approver is tied to its invoice by InvoiceGUID and identified by ApprovalGUID,
 * while SELVINIAApproveInvoiceID links it to the id the calling side keeps; SyncApproverResult
 * carries those keys back together with a timestamp.
 */
using System;
using System.ComponentModel.DataAnnotations;

namespace PortalModel
{
    public class PortalApprover
    {
        public int ID { get; set; }
        public string ApprovalGUID { get; set; }
        public string InvoiceGUID { get; set; }
        public string AzureAccountName { get; set; }
        public string Name { get; set; }
        public string EmailAddress { get; set; }
        public string ApprovalStatus { get; set; }
        [DisplayFormat(DataFormatString = "{0:dd MMMM yyyy}")]
        public string ApproveBeforeDate { get; set; }
        /// <summary>
        /// Order, group and minimum-approver counts are doubles here, while InvoiceStatus in
        /// SyncRequest.cs types the matching fields as nullable ints.
        /// </summary>
        public double ApproveOrder { get; set; }
        public string Comments { get; set; }
        public string AddedDate { get; set; }
        public string LastUpdated { get; set; }
        public bool ApproverNotifiedViaMail { get; set; }
        public double ApproveGroup { get; set; }
        public double ApproveGroupOrder { get; set; }
        public double MinimumApprovers { get; set; }
        public string ForwardToApproverName { get; set; }

        public string ApproverCommentForNextApprover { get; set; }

        /// <summary>
        /// Nullable, so an absent value stays distinct from false.
        /// </summary>
        public bool? LockForwarding { get; set; }


        public bool? Archived { get; set; }

        public string CreatedByApproverComment { get; set; }
        public string ForwardedByApproverName { get; set; }
        public long SELVINIAApproveInvoiceID { get; set; }
    }
    /// <summary>
    /// Returned per approver after a sync so the caller can store the portal's ApprovalGUID against
    /// its own SELVINIAApproveInvoiceID.
    /// </summary>
    public class SyncApproverResult
    {
        public string ApproverAzureAccountID { get; set; }
        public string InvoiceGUID { get; set; }
        public string ApprovalGUID { get; set; }
        public DateTime LastUpdated { get; set; }
        public long SELVINIAApproveInvoiceID { get; set; }
    }
}
