namespace SELVINIA.Common.Model
{
    /// <summary>
    /// A creditor as a pick-list entry from the accounting package: number, name and the text
    /// shown in the list.
    /// </summary>
    public class Creditor
    {
        public string combined { get; set; }
        public string companyname { get; set; }
        public string companyid { get; set; }
    }
}
