/*
 * Plain settings holder with two booleans and two text codes for warehouse-receipt booking; it has
 * no logic.
 */
namespace SELVINIA.Common.Model
{
    public class WarehouseReceiptSetting
    {
        public bool UseVVP { get; set; }
        public bool UseCostPrice { get; set; }
        public string PurchasesLedgerNumber { get; set; }
        public string KingPurchaseDagboek { get; set; }


    }
}
