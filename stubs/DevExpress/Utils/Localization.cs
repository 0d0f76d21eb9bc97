// Stand-in for DevExpress DevExpress.Utils.Localization (called members only): XtraLocalizer<T>, the base of the
// controls' localizers. A localizer keeps its own string table; Active is the one the controls ask. No WPF type is
// named here.
using System.Collections.Generic;

namespace DevExpress.Utils.Localization
{
    public abstract class XtraLocalizer<T> where T : struct
    {
        private readonly Dictionary<T, string> strings = new Dictionary<T, string>();

        // The localizer in use for T; null until the program sets one, and then texts are the ids' names.
        public static XtraLocalizer<T> Active { get; set; }

        protected XtraLocalizer()
        {
            PopulateStringTable();
        }

        // The base table is empty: an id without a text of its own reads as its name.
        protected virtual void PopulateStringTable()
        {
        }

        protected void AddString(T id, string str)
        {
            strings[id] = str;
        }

        public virtual string GetLocalizedString(T id)
        {
            string str;
            return strings.TryGetValue(id, out str) ? str : id.ToString();
        }
    }
}
