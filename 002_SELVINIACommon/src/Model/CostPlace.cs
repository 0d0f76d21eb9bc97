namespace SELVINIA.Common.Model
{
    /// <summary>
    /// A cost place (kostenplaats); Name is "number - name".
    /// </summary>
    public class CostPlace
    {
        public string KPNumber { get; set; }
        public string Name { get; set; }
        public string SearchCode { get; set; }
    }
}
