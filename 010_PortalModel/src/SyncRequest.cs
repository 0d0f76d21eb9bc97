/*
 * Defines the messages passed during sync: a sync request, invoice and approval status updates, a
 * full approver-list update, per-approval status records, and records of stored invoice files. All
 * but SyncRequest pick their invoice by InvoiceGUID, and most also carry a SELVINIAVersion. The
 * requests and updates name an Azure account by ID, and some by name as well.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace PortalModel
{
    /// <summary>
    /// Internal enum, so it is visible only within this assembly; its three members take the values
    /// 0, 1 and 2.
    /// </summary>
    enum AccountType 
    {
        UPLOAD,
        APPROVER,
        SELVINIA
    }
    public class SyncRequest
    {
        /// <summary>
        /// A DateTime here, whereas the update messages carry LastInvoicePortalSyncTime as a
        /// string.
        /// </summary>
        public DateTime LastInvoicePortalSyncTime { get; set; }
        public string AzureAccountID { get; set; }
        public int InvoiceType { get; set; }
        public string PostedBy { get; set; }
        public string KingAdministratieCode { get; set; }
        public Version SELVINIAVersion { get; set; }

        
    }
    /// <summary>
    /// Unlike UpdateApprovalStatus below, this carries no ApprovalGUID, so it addresses an invoice
    /// only by InvoiceGUID.
    /// </summary>
    public class UpdateInvoiceStatus {
        public int ApprovalStatus { get; set; }
        public string LastInvoicePortalSyncTime { get; set; }
        public string InvoiceGUID { get; set; }
        public string AzureAccountID { get; set; }
        public Version SELVINIAVersion { get; set; }
    }
    public class UpdateApprovalStatus
    {
        public int ApprovalStatus { get; set; }
        public string LastInvoicePortalSyncTime { get; set; }
        public string ApprovalGUID { get; set; }
        public string InvoiceGUID { get; set; }

        public string AzureAccountName { get; set; }
        public string AzureAccountID { get; set; }
        public Version SELVINIAVersion { get; set; }
    }
    /// <summary>
    /// Carries a full approver list for one invoice as PortalApprover items.
    /// </summary>
    public class UpdateApprovalList {
       
        public string InvoiceGUID { get; set; }
        public string AzureAccountID { get; set; }
        public Version SELVINIAVersion { get; set; }
        public List<PortalApprover> ApprovalList { get; set; }
    }
    /// <summary>
    /// Here order is a nullable double but group and minimum counts are nullable ints, and Archived
    /// is a plain bool unlike the nullable one on PortalApprover.
    /// </summary>
    public class InvoiceStatus {
        public string InvoiceGUID { get; set; }
        public string ApprovalGUID { get; set; }
        public string AzureAccountName { get; set; }
        public int ApprovalStatus { get; set; }
        public string Comments { get; set; }
        public DateTime LastUpdated { get; set; }

        public string ForwardToAzureAccountName { get; set; }
        public string createdByApproverAccountName { get; set; }
        public string CreatedByApproverComment { get; set; }

        public bool Archived { get; set; }
        
        public string ApproverCommentForNextApprover { get; set; }

        public DateTime AddedDate { get; set; }
        public DateTime ApproveBeforeDate { get; set; }
        public double? ApproveOrder { get; set; }
        public int? MinimumApprovers { get; set; }
        public int? ApproverGroup { get; set; }
        public int? ApproverGroupOrder { get; set; }
        public bool? LockForwarding { get; set; }

        public long? DbID { get; set; }
    }
    /// <summary>
    /// Record of an uploaded invoice file; InvoiceStatus is a string here.
    /// </summary>
    public class InvoiceUploaded
    {
        public string AzureAccountName { get; set; }
        public string AzureAccountID { get; set; }

        public string InvoiceGUID { get; set; }

        public string OnlinePDFLocation { get; set; }
        [DisplayFormat(DataFormatString = "{0:dd MMMM yyyy}")]
        public DateTime AddedDate { get; set; }
        [DisplayFormat(DataFormatString = "{0:dd MMMM yyyy}")]
        public DateTime LastUpdated { get; set; }

        public string InvoiceStatus { get; set; }

        public string FullAzureLocation { get; set; }
        public string OriginalName { get; set; }
    }
    /// <summary>
    /// Locates a stored invoice file by StorageLocation and StorageFolder, with its OriginalName,
    /// FileType and a Processed flag.
    /// </summary>
    public class UBLWebserviceInvoice
    {
        public string AzureAccountName { get; set; }

        public string InvoiceGUID { get; set; }

        public string StorageLocation { get; set; }

        public string StorageFolder { get; set; }

        public string OriginalName { get; set; }

        public string PostedBy { get; set; }

        public string FileType { get; set; }

        [DisplayFormat(DataFormatString = "{0:dd MMMM yyyy}")]
        public DateTime AddedDate { get; set; }

        [DisplayFormat(DataFormatString = "{0:dd MMMM yyyy}")]
        public DateTime LastUpdated { get; set; }
        public bool Processed { get; set; }


        public Version SELVINIAVersion { get; set; }
    }
}
