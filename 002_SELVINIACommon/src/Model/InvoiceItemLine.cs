/*
 * Carries one invoice line: quantity, prices, tax and line amounts, seller and buyer item
 * identifiers, names and the packing slip number. It has only auto-properties and no logic, and
 * unlike most models here it does not derive from ObjectBase.
 */
using SELVINIA.Helpers;
using SELVINIA.DAL;

namespace SELVINIA.Common.Model
{
    public class InvoiceItemLine
    {
        public int LineID { get; set; }
        public decimal InvoicedQuantity { get; set; }
        public decimal PriceAmount { get; set; }
        public decimal TaxAmount { get; set; }
        public decimal TaxableAmount { get; set; }
        public decimal ItemTaxPercentage { get; set; }
        public decimal LineExtensionAmount { get; set; }

        public string SellersItemIdentification { get; set; }
        public string BuyersItemIdentification { get; set; }
        public string SellersItemDescription { get; set; }
        public string SellersItemName { get; set; }
        public string PackingSlipNumber { get; set; }

        /// <summary>
        /// These three sit beside the invoice data and are not filled by anything in this class.
        /// </summary>
        public bool FoundOnOrder { get; set; }
        public decimal StockDifference { get; set; }
        public decimal PriceDifference { get; set; }
           
    }
}
