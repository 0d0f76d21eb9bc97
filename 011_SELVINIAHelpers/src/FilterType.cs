namespace SELVINIA.Helpers
{
    /// <summary>
    /// A way a keyword is matched (TypeCode as stored on the keyword, e.g. EXACT or BEVAT).
    /// </summary>
    public class FilterType
    {
        public string TypeCode { get; set; }
        public string Description { get; set; }
    }
}
