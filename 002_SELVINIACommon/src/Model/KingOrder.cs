/*
 * Holds one King order row: quantities ordered, still to receive and received, price and
 * price-per, item and creditor, plus supplier information, a row value and invoice-related fields.
 * It does not derive from ObjectBase, and no property raises change notification.
 */
using SELVINIA.DAL;

namespace SELVINIA.Common.Model
{
    public class KingOrder
    {
        public int OrderNumber { get; set; }
        public string OrderReference { get; set; }
        public int OrderRow { get; set; }
        public int TotalOrdered { get; set; }
        public int TotalToReceive { get; set; }
        public int TotalReceived { get; set; }
        public string ItemCode { get; set; }
        public string ItemDescription { get; set; }
        public decimal OrderedPrice { get; set; }
        public decimal OrderedPricePer { get; set; }
        public bool Processed { get; set; }
        public string CreditorNumber { get; set; }
        public string CreditorName { get; set; }

        public ItemSupplierInformation SupplierInformation { get; set; }
        public decimal RowValue { get; set; }
        public bool FoundOnInvoice { get; set; }
        public decimal StockInvoicedOnInvoice { get; set; }
    }
}
