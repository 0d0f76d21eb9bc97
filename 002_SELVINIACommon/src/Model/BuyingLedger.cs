namespace SELVINIA.Common.Model
{
    /// <summary>
    /// The purchase ledger of an article buying group.
    /// </summary>
    public class BuyingLedger
    {
        public int BuyingGroupNumber { get; set; }
        public string BuyingledgerNumber { get; set; }
        public string BuyingledgerName { get; set; }
    }
}
