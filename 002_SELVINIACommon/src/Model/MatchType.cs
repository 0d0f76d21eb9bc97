/*
 * Pairs a type description with its integer value as plain properties.
 */
namespace SELVINIA.Common.Model
{
    public class MatchType : ObjectBase
    {

        public string typedescription { get; set; }
        public int typevalue { get; set; }
    }
}
