/*
 * One split row of an invoice, tied to its parent by InvoiceGUID, with its own currency, ledger,
 * VAT and booking date. Amounts are strings, so any sum over rows needs parsing first.
 */
namespace PortalModel
{
    public class PortalSplitRow
    {
        public long ID { get; set; }
        public string InvoiceGUID { get; set; }
        public string LineCurrencyCode { get; set; }
        public string LineTotal { get; set; }
        public string LedgerDescription { get; set; }
        public string VATDescription { get; set; }
        public string LineVATTotal { get; set; }
        public string RowDescription { get; set; }
        public bool VATIncluded { get; set; }
        public string RowBookingDate { get; set; }
        public string LineType { get; set; }
        public string LineInvoiceReference { get; set; }
    }
}
