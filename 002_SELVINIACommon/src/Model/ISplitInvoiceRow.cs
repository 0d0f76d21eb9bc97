/*
 * Describes a split invoice row and the operations that create, save, delete and fetch such rows
 * by invoice or creditor. The row holds amounts, a VAT tariff and code, ledger numbers, and
 * editing and approver-tracking state.
 */
using System;
using System.Collections.Generic;
using SELVINIA.DAL;
using System.Data.Common;
using System.Data.Linq;
using SELVINIA.Helpers;

namespace SELVINIA.Common.Model
{
    public interface ISplitInvoiceRow
    {
        bool DoNotPerformKingChecks { get; set; }
        string ExtraLineLedgerNumber { get; set; }
        long ID { get; set; }
        bool isDirty { get; set; }
        string LineInvoiceReference { get; set; }
        string LineKingVATCode { get; set; }
        string LineLedgerNumber { get; set; }
        decimal? LineTotal { get; set; }
        string LineType { get; set; }
        decimal? LineVATTarriff { get; set; }
        decimal? LineVATTotal { get; set; }
        bool RememberForThisCreditor { get; set; }
        /// <summary>
        /// A non-nullable DateTime, so an unset row holds DateTime.MinValue.
        /// </summary>
        DateTime RowBookingDate { get; set; }
        string RowDescription { get; set; }
        long ScannedInvoiceID { get; set; }
        bool SkipInvoice { get; set; }
        bool UserIsEditing { get; set; }
        bool VATIncluded { get; set; }
        bool ApproverEdited { get; set; }
        string EditedSplitRowFields { get; set; }
        long EditedByApproverID { get; set; }


        /// <summary>
        /// The collection is passed by ref, so an implementation may replace the caller's instance.
        /// The trailing optional arguments default to null, 0 and false.
        /// </summary>
        SplitInvoiceRow AddNewSplitInvoiceRow(Invoice invoice, ref FullyObservableCollection<SplitInvoiceRow> splitinvoicecollection, bool SavedInvoiceRow, bool VATIncluded, string LineType, bool? SetRememberForThisCreditor = null, long InvoiceID = 0, bool CalculateWithoutVAT = false, bool KeywordMatched = false);
        SplitInvoiceRow CreateSplitInvoiceRow(SplitInvoiceRow splitrow);
        bool DeleteSplitInvoiceRow(long splitinvoicerowid);
        List<SplitInvoiceRow> GetSavedSplitInvoicesByCreditorID(int kingconfigid, string creditornumber);
        List<SplitInvoiceRow> GetSplitInvoicesByInvoiceID(long scannedinvoiceid, bool CheckForApproverEdited, bool UserIsEditing, bool DoNotPerformKingChecks);
        /// <summary>
        /// Takes an int where the other lookups take a long invoice ID, so a long ID needs an
        /// explicit cast.
        /// </summary>
        List<SplitInvoiceRow> GetSplitInvoicesByInvoiceID_History(int scannedinvoiceid);
        /// <summary>
        /// The approver-tracking switch and approver ID are passed as arguments, separately from
        /// the row's own EditedByApproverID property.
        /// </summary>
        SplitInvoiceRow UpdateOrCreateSplitInvoice(SplitInvoiceRow splitrow, bool TrackApproverChanges, long EditedByApproverID);
    }
}
