namespace SELVINIA.Common.Model
{
    /// <summary>
    /// A currency of the accounting package.
    /// </summary>
    public class Currency
    {
        public string currencycode { get; set; }
        public string currencyname { get; set; }
        public string combined { get; set; }
    }
}
