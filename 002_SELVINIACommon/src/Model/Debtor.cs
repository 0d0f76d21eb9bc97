namespace SELVINIA.Common.Model
{
    /// <summary>
    /// A debtor as a pick-list entry from the accounting package, with its address and default
    /// ledger.
    /// </summary>
    public class Debtor
    {
        public string combined { get; set; }
        public string companyname { get; set; }
        public string companyname2 { get; set; }
        public string companyid { get; set; }
        public string defaultledger { get; set; }
        public string streetaddress { get; set; }
        public string city { get; set; }
    }
}
