// Stand-in for DevExpress DevExpress.Xpf.Bars WPF controls, called members only: BarManager with its bars and context
// menu, Bar, the bar items and PopupMenu. WPF does not run here: these let the XAML and code compile and keep what
// they set.
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Windows.Media;

[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/bars", "DevExpress.Xpf.Bars")]

namespace DevExpress.Xpf.Bars
{
    /// <summary>
    /// Bar elements here only keep what is set and draw nothing. Their settings are plain CLR
    /// properties, where DevExpress backs them with dependency properties, so a XAML Binding cannot
    /// target them in this stub.
    /// </summary>
    public enum GlyphSize
    {
        Default,
        Small,
        Large
    }

    public class BarItem : FrameworkContentElement
    {
        public object Content { get; set; }
        public ImageSource Glyph { get; set; }
        public GlyphSize GlyphSize { get; set; }
        public bool IsVisible { get; set; } = true;
    }

    public class BarStaticItem : BarItem
    {
    }

    public class BarButtonItem : BarItem
    {
    }

    public class BarCheckItem : BarItem
    {
        public bool IsThreeState { get; set; }
    }

    [ContentProperty("Items")]
    public class Bar : FrameworkContentElement
    {
        public ObservableCollection<BarItem> Items { get; } = new ObservableCollection<BarItem>();
        public string Caption { get; set; }
        public bool AllowCustomizationMenu { get; set; } = true;
        public bool AllowQuickCustomization { get; set; } = true;
        public bool AllowRename { get; set; } = true;
        public bool IsStatusBar { get; set; }
        public GlyphSize GlyphSize { get; set; }
        public Dock DockInfo { get; set; }
    }

    [ContentProperty("Items")]
    public class PopupMenu : FrameworkContentElement
    {
        public ObservableCollection<BarItem> Items { get; } = new ObservableCollection<BarItem>();
    }

    public class BarManager : Control
    {
        public static readonly DependencyProperty DXContextMenuProperty = DependencyProperty.RegisterAttached(
            "DXContextMenu", typeof(PopupMenu), typeof(BarManager));

        public ObservableCollection<Bar> Bars { get; } = new ObservableCollection<Bar>();

        public static void SetDXContextMenu(UIElement element, PopupMenu value) => element.SetValue(DXContextMenuProperty, value);
    }
}
