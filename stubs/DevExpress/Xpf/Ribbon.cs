// Stand-in for DevExpress DevExpress.Xpf.Ribbon WPF controls, called members only: RibbonControl and its backstage
// view with tab items. WPF does not run here: these let the XAML and code compile and keep what they set; choosing
// another tab raises SelectedTabChanged.
using System;
using System.Collections.ObjectModel;
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/ribbon", "DevExpress.Xpf.Ribbon")]

namespace DevExpress.Xpf.Ribbon
{
    public class RibbonPropertyChangedEventArgs : EventArgs
    {
        public object OldValue { get; set; }
    }

    public delegate void RibbonPropertyChangedEventHandler(object sender, RibbonPropertyChangedEventArgs e);

    public class BackstageItem : ContentControl
    {
    }

    public class BackstageTabItem : BackstageItem
    {
        public object Header { get; set; }
    }

    [ContentProperty("Items")]
    public class BackstageViewControl : Control
    {
        private BackstageItem selectedTab;

        public ObservableCollection<BackstageItem> Items { get; } = new ObservableCollection<BackstageItem>();
        public bool IsOpen { get; set; }

        public BackstageItem SelectedTab
        {
            get { return selectedTab; }
            set
            {
                var old = selectedTab;
                selectedTab = value;
                if (old != value)
                {
                    SelectedTabChanged?.Invoke(this, new RibbonPropertyChangedEventArgs { OldValue = old });
                }
            }
        }

        public event RibbonPropertyChangedEventHandler SelectedTabChanged;
    }

    // The backstage view is the ribbon's application menu.
    [ContentProperty("ApplicationMenu")]
    public class RibbonControl : Control
    {
        public object ApplicationMenu { get; set; }

        public event EventHandler BackstageOpened;
        public event EventHandler BackstageClosed;
    }
}
