using System.Linq;
using System.Xml;

namespace SELVINIA.Helpers
{
    public static class XmlCleanUpHelper
    {
        /// <summary>
        /// Drops the characters that an XML document cannot hold (control characters from scanned
        /// text), so the value can go into King's import files. Null stays null.
        /// </summary>
        public static string CleanUpXML(string value)
        {
            if (value == null)
                return null;
            return new string(value.Where(XmlConvert.IsXmlChar).ToArray());
        }
    }
}
