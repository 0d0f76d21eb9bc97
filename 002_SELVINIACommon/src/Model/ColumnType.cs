/*
 * Numbers column kinds from 1 upward, with Unknown pinned at 99.
 */
namespace SELVINIA.Common.Model
{
    public enum ColumnType
    {
        BuyersItemIdentification = 1,
        /// <summary>
        /// Implicit values follow on from 1, so InvoicedQuantity is 2 and TaxAmount is 9.
        /// </summary>
        InvoicedQuantity,
        ItemTaxPercentage,
        LineExtensionAmount,
        PriceAmount,
        SellersItemDescription,
        SellersItemIdentification,
        TaxableAmount,
        TaxAmount,
        Unknown = 99
    }
}
