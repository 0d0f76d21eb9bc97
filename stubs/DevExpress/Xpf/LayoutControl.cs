// Stand-in for DevExpress DevExpress.Xpf.LayoutControl WPF controls, called members only: LayoutControl, the collapsible
// LayoutGroup, TileLayoutControl and Tile. WPF does not run here: these let the XAML and code compile and keep what they
// set; collapsing or expanding a group raises Collapsed or Expanded.
using System;
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/layoutcontrol", "DevExpress.Xpf.LayoutControl")]

namespace DevExpress.Xpf.LayoutControl
{
    public enum LayoutGroupView
    {
        Group,
        GroupBox
    }

    public class LayoutGroup : StackPanel
    {
        private bool isCollapsed;

        public LayoutGroupView View { get; set; }
        public bool IsCollapsible { get; set; }

        public bool IsCollapsed
        {
            get { return isCollapsed; }
            set
            {
                if (isCollapsed != value)
                {
                    isCollapsed = value;
                    (value ? Collapsed : Expanded)?.Invoke(this, EventArgs.Empty);
                }
            }
        }

        public event EventHandler Expanded;
        public event EventHandler Collapsed;
    }

    public class LayoutControl : LayoutGroup
    {
    }

    public class Tile : ContentControl
    {
    }

    public class TileClickEventArgs : EventArgs
    {
        public Tile Tile { get; set; }
    }

    public delegate void TileClickEventHandler(object sender, TileClickEventArgs e);

    public class TileLayoutControl : StackPanel
    {
        public event TileClickEventHandler TileClick;
    }
}
