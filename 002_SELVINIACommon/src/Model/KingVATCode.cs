/*
 * Holds a VAT code with its percentage and description as plain properties.
 */
namespace SELVINIA.Common.Model
{
    public class KingVATCode : ObjectBase
    {
        public string vatcode { get; set; }
        public decimal vatpercentage { get; set; }
        public string description { get; set; }
    }
}
