namespace SELVINIA.Common.Model
{
    /// <summary>
    /// One VAT rate found on an invoice: the amount it applies to, the rate, the VAT amount and
    /// the VAT code of the accounting package.
    /// </summary>
    public class FoundInvoiceVATRow
    {
        public decimal? InvoiceLineTotal { get; set; }
        public decimal? InvoiceVATTarriff { get; set; }
        public decimal? InvoiceVATTotal { get; set; }
        public string KingVATCode { get; set; }
        public bool VATIncluded { get; set; }
    }
}
