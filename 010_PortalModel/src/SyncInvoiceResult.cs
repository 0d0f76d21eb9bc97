/*
 * Reports one invoice's sync outcome, with a Success flag, an error text, a separate StopSync
 * flag, and lists of SyncApproverResult and InvoiceStatus entries returned alongside.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace PortalModel
{
    public class SyncInvoiceResult
    {
        public string InvoiceGUID { get; set; }
        public bool Success { get; set; }
        public bool StopSync { get; set; }
        public string ErrorMessage { get; set; }
        public int DocumentCount { get; set; }
        public DateTime LastUpdated { get; set; }
        public List<SyncApproverResult> ApproverGUIDCollection { get; set; }
        public List<InvoiceStatus> InvoiceStatusCollection { get; set; }

    }
}
