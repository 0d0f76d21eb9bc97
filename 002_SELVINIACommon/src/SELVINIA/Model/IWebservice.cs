/*
 * Declares webservice operations that validate settings and block, unblock, comment on, update or
 * delete an invoice in King, each given a WebserviceSettings.
 */
using System;

namespace SELVINIA.Model
{
    public interface IWebservice
    {
        /// <summary>
        /// Returns a string rather than a pair of flags, and also takes two passwords and the
        /// workflow switch.
        /// </summary>
        string IsWebServiceValid(SELVINIA.Common.WebserviceSettings settings, string PasswordOsp, string PasswordRemoveInvoice, bool WorkflowEnabled);
        /// <summary>
        /// This call and the other invoice calls return two booleans, and the implementation
        /// decides what each element means.
        /// </summary>
        Tuple<bool, bool> BlockInvoiceInKing(SELVINIA.Common.WebserviceSettings settings);
        Tuple<bool, bool> UnblockInvoiceInKing(SELVINIA.Common.WebserviceSettings settings);
        Tuple<bool, bool> UpdateCommentInKing(SELVINIA.Common.WebserviceSettings settings, long InvoiceID, string OriginalApprovalStatus, string ApprovalStatus, string InvoiceComments, bool UserHasOverWritten);
        Tuple<bool, bool> UpdateInvoiceInKing(SELVINIA.Common.WebserviceSettings settings, string Comment, string JournalBookYearDate);
        Tuple<bool, bool> DeleteInvoiceInKing(SELVINIA.Common.WebserviceSettings settings, string JournalBookYearDate, string BookingNumber, string JournalPostNumber);
    }
}
