/*
 * Holds the purchase data of one item at one supplier: the supplier's item code and EAN, cost
 * price and VAT, buying price, unit and discount, and whether this supplier is the default. It
 * derives from ObjectBase and has no logic of its own, so nothing here works out one value from
 * another.
 */
using System;
using SELVINIA.Helpers;
using SELVINIA.DAL;
using SELVINIA.Common.Model;

namespace SELVINIA.Common.Model
{
    // Informatie over de artikelen per leverancier.
    public class ItemSupplierInformation: ObjectBase
    {
        public String ItemCodeAtSupplier { get; set; }
        public String EANCode { get; set; }
        public bool SeparateBuyingPrice { get; set; }
        public decimal ItemCostPriceEx { get; set; }
        public decimal ItemVATPercentage { get; set; }
        public int ItemVATType { get; set; } 
    
        public decimal ItemBuyingPrice { get; set; }
        public decimal ItemBuyingPricePer { get; set; }
        public String ItemBuyingUnit { get; set; }
        public String ItemBuyingUnitAtSupplier { get; set; }
        /// <summary>
        /// The discount is kept both as a value and as a percentage, with an int type beside them;
        /// nothing in this class picks between them.
        /// </summary>
        public decimal ItemBuyingDiscountValue { get; set; }
        public decimal ItemBuyingDiscountPercentage { get; set; }
        public int ItemBuyingDiscountType { get; set; }
        public int ItemStockUnitsInBuyingUnit { get; set; }
        public String ItemSupplierDescription { get; set; }
        public String ItemBuyingNote { get; set; }
        public bool SupplierIsDefault { get; set; }
    }
}
