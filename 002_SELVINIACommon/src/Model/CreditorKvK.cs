namespace SELVINIA.Common.Model
{
    /// <summary>
    /// A creditor with its Chamber of Commerce (KvK) number, default ledger and the customer
    /// number the creditor knows us by, as read from the accounting package.
    /// </summary>
    public class CreditorKvK
    {
        public string creditornumber { get; set; }
        public string kvk { get; set; }
        public string defaultledger { get; set; }
        public string externalcustomerid { get; set; }
    }
}
