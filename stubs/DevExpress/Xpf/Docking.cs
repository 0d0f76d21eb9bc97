// Stand-in for DevExpress DevExpress.Xpf.Docking WPF controls, called members only: DockLayoutManager, LayoutGroup,
// LayoutPanel and AutoHideGroup. WPF does not run here: these let the XAML and code compile and keep what they set.
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/docking", "DevExpress.Xpf.Docking")]
[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/docking/visualelements", "DevExpress.Xpf.Docking")]

namespace DevExpress.Xpf.Docking
{
    /// <summary>
    /// Layout items here only keep what is set and arrange nothing. Their settings are plain CLR
    /// properties, where DevExpress backs them with dependency properties, so a XAML Binding cannot
    /// target them in this stub.
    /// </summary>
    public enum CaptionLocation
    {
        Default,
        Far
    }

    public class BaseLayoutItem : ContentControl
    {
        public object Caption { get; set; }
        public CaptionLocation CaptionLocation { get; set; }
        public GridLength ItemWidth { get; set; }
        public bool ShowCaption { get; set; } = true;
        public bool ShowBorder { get; set; } = true;
        public bool AllowClose { get; set; } = true;
        public bool AllowDrag { get; set; } = true;
        public bool AllowHide { get; set; } = true;
        public bool AllowSizing { get; set; } = true;
    }

    public class LayoutPanel : BaseLayoutItem
    {
        public bool IsExpanded { get; set; }
        public bool AllowDockToTabPanes { get; set; } = true;
        public bool AllowDockAsTabbedDocument { get; set; } = true;
        public bool AllowDockAsMDIDocument { get; set; } = true;
        public bool AllowDockToNestedPanels { get; set; } = true;
    }

    [ContentProperty("Items")]
    public class LayoutGroup : BaseLayoutItem
    {
        public ObservableCollection<BaseLayoutItem> Items { get; } = new ObservableCollection<BaseLayoutItem>();
    }

    public class AutoHideGroup : LayoutGroup
    {
        public Dock DockType { get; set; }
    }

    [ContentProperty("LayoutRoot")]
    public class DockLayoutManager : Control
    {
        public LayoutGroup LayoutRoot { get; set; }
        public ObservableCollection<AutoHideGroup> AutoHideGroups { get; } = new ObservableCollection<AutoHideGroup>();
        public bool AllowCustomizeMenu { get; set; } = true;
    }
}
