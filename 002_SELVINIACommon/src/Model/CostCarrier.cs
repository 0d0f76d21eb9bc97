namespace SELVINIA.Common.Model
{
    /// <summary>
    /// A cost carrier (kostendrager); Name is "number - name".
    /// </summary>
    public class CostCarrier
    {
        public string KDNumber { get; set; }
        public string Name { get; set; }
        public string SearchCode { get; set; }
    }
}
