using System;
using System.Collections;
using System.ComponentModel;
using System.Windows;
using DevExpress.Xpf.Editors;

namespace SELVINIA.Views.Extensions
{
    /// <summary>
    /// The combo box editor of the screens: a ComboBoxEdit that can also bind the text it shows
    /// (DisplayValue) and tells a ProcessNewValue handler which item its popup list highlights.
    /// </summary>
    public class MyComboBox : ComboBoxEdit
    {
        public static readonly DependencyProperty DisplayValueProperty = DependencyProperty.Register(nameof(DisplayValue), typeof(object), typeof(MyComboBox),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        public object DisplayValue
        {
            get { return GetValue(DisplayValueProperty); }
            set { SetValue(DisplayValueProperty, value); }
        }

        /// <summary>
        /// While the popup is open, the first item whose display text starts with the typed text
        /// (ignoring case) is the one its list highlights, and that item is returned. Otherwise the
        /// typed text itself comes back, which the callers match against their own collection;
        /// nothing typed gives null.
        /// </summary>
        public object GetPopupBoxSelectedItem()
        {
            string typed = DisplayText;
            if (string.IsNullOrEmpty(typed))
            {
                return null;
            }
            if (IsPopupOpen && ItemsSource is IEnumerable items)
            {
                foreach (object item in items)
                {
                    object shown = string.IsNullOrEmpty(DisplayMember) ? item : TypeDescriptor.GetProperties(item)[DisplayMember]?.GetValue(item);
                    if (Convert.ToString(shown).StartsWith(typed, StringComparison.CurrentCultureIgnoreCase))
                    {
                        return item;
                    }
                }
            }
            return typed;
        }
    }
}
