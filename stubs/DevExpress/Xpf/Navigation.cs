// Stand-in for DevExpress DevExpress.Xpf.Navigation WPF controls, called members only: TileBar, its items and the
// attached settings the items carry. WPF does not run here: these let the XAML compile and keep what it sets.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/navigation", "DevExpress.Xpf.Navigation")]

namespace DevExpress.Xpf.Navigation
{
    public class TileBarItem : ContentControl
    {
    }

    public class TileBar : ItemsControl
    {
        public static readonly DependencyProperty AllowShowInCompactModeProperty = DependencyProperty.RegisterAttached(
            "AllowShowInCompactMode", typeof(bool), typeof(TileBar), new PropertyMetadata(true));

        public static readonly DependencyProperty ShowItemTextProperty = DependencyProperty.RegisterAttached(
            "ShowItemText", typeof(bool), typeof(TileBar), new PropertyMetadata(false));

        public static readonly DependencyProperty IsItemTextVisibleInCompactModeProperty = DependencyProperty.RegisterAttached(
            "IsItemTextVisibleInCompactMode", typeof(bool), typeof(TileBar), new PropertyMetadata(false));

        public static readonly DependencyProperty IsItemImageVisibleInCompactModeProperty = DependencyProperty.RegisterAttached(
            "IsItemImageVisibleInCompactMode", typeof(bool), typeof(TileBar), new PropertyMetadata(true));

        /// <summary>
        /// This stub has only the setters for these attached properties; DevExpress also offers the
        /// matching Get methods.
        /// </summary>
        public static void SetAllowShowInCompactMode(DependencyObject d, bool value) => d.SetValue(AllowShowInCompactModeProperty, value);
        public static void SetShowItemText(DependencyObject d, bool value) => d.SetValue(ShowItemTextProperty, value);
        public static void SetIsItemTextVisibleInCompactMode(DependencyObject d, bool value) => d.SetValue(IsItemTextVisibleInCompactModeProperty, value);
        public static void SetIsItemImageVisibleInCompactMode(DependencyObject d, bool value) => d.SetValue(IsItemImageVisibleInCompactModeProperty, value);
    }
}
