// Stand-in for DevExpress DevExpress.Xpf.Core WPF controls, called members only: DXWindow, DXTabControl, LoadingDecorator,
// ThemeManager, ApplicationThemeHelper, the message box localizer and the splash screen service that views attach. WPF
// does not run here: these let the XAML and code compile and keep what they set.
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Windows.Media;
using DevExpress.Mvvm;
using DevExpress.Mvvm.UI;
using DevExpress.Utils.Localization;

[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/core", "DevExpress.Xpf.Core")]

namespace DevExpress.Xpf.Core
{
    public class DXWindow : Window
    {
    }

    public class DXTabItem : TabItem
    {
    }

    public class TabControlSelectionChangingEventArgs : CancelEventArgs
    {
    }

    public delegate void TabControlSelectionChangingEventHandler(object sender, TabControlSelectionChangingEventArgs e);

    // Tabs are shown and hidden by Visibility; every selection made here can be cancelled by SelectionChanging.
    public class DXTabControl : TabControl
    {
        public event TabControlSelectionChangingEventHandler SelectionChanging;

        public void SelectFirst()
        {
            var first = Items.OfType<UIElement>().FirstOrDefault(item => item.Visibility == Visibility.Visible);
            if (first != null)
            {
                Select(first);
            }
        }

        public void ShowTabItem(DXTabItem item, bool selectItem)
        {
            item.Visibility = Visibility.Visible;
            if (selectItem)
            {
                Select(item);
            }
        }

        // With selectOther, hiding the selected tab selects the first visible one.
        public void HideTabItem(DXTabItem item, bool selectOther)
        {
            item.Visibility = Visibility.Collapsed;
            if (selectOther && SelectedItem == item)
            {
                SelectFirst();
            }
        }

        private void Select(object item)
        {
            var e = new TabControlSelectionChangingEventArgs();
            SelectionChanging?.Invoke(this, e);
            if (!e.Cancel)
            {
                SelectedItem = item;
            }
        }
    }

    // The decorated element is the loading child; an overlay would cover it while it loads.
    [ContentProperty("LoadingChild")]
    public class LoadingDecorator : Decorator
    {
        public UIElement LoadingChild
        {
            get { return Child; }
            set { Child = value; }
        }

        public Brush OverlayBackground { get; set; }
    }

    public class Theme
    {
        public static readonly Theme MetropolisLight = new Theme { Name = "MetropolisLight" };

        public string Name { get; private set; }
    }

    public static class ApplicationThemeHelper
    {
        // No theme name is kept in the application's settings here, so ThemeManager.ApplicationThemeName stays as set.
        public static void UpdateApplicationThemeName()
        {
        }
    }

    public static class ThemeManager
    {
        public static readonly DependencyProperty ThemeProperty = DependencyProperty.RegisterAttached(
            "Theme", typeof(Theme), typeof(ThemeManager));

        public static string ApplicationThemeName { get; set; }

        public static void SetTheme(DependencyObject d, Theme value) => d.SetValue(ThemeProperty, value);
    }

    public enum DXMessageBoxStringId
    {
        Cancel,
        Yes,
        No
    }

    public class DXMessageBoxLocalizer : XtraLocalizer<DXMessageBoxStringId>
    {
    }

    // A small window open from ShowSplashScreen to HideSplashScreen: it shows the splash view the XAML names
    // (SplashScreenType), or else the latest state text and a progress bar.
    public class DXSplashScreenService : ServiceBase, ISplashScreenService
    {
        public static readonly DependencyProperty SplashScreenTypeProperty = DependencyProperty.Register(
            nameof(SplashScreenType), typeof(Type), typeof(DXSplashScreenService));

        private Window window;
        private TextBlock state;
        private ProgressBar progress;

        public Type SplashScreenType
        {
            get { return (Type)GetValue(SplashScreenTypeProperty); }
            set { SetValue(SplashScreenTypeProperty, value); }
        }

        public bool IsSplashScreenActive => window != null;

        public void ShowSplashScreen(string documentType)
        {
            if (window != null)
            {
                return;
            }
            state = new TextBlock { Margin = new Thickness(8) };
            progress = new ProgressBar { Height = 12, Margin = new Thickness(8) };
            var panel = new StackPanel();
            panel.Children.Add(state);
            panel.Children.Add(progress);
            window = new Window
            {
                Content = SplashScreenType != null ? Activator.CreateInstance(SplashScreenType) : panel, Width = 320, SizeToContent = SizeToContent.Height, WindowStyle = WindowStyle.None,
                WindowStartupLocation = WindowStartupLocation.CenterScreen, Topmost = true, ShowInTaskbar = false
            };
            window.Show();
        }

        public void HideSplashScreen()
        {
            var shown = window;
            window = null;
            shown?.Dispatcher.Invoke(shown.Close);
        }

        public void SetSplashScreenState(object state) => window?.Dispatcher.Invoke(() => this.state.Text = Convert.ToString(state));

        public void SetSplashScreenProgress(double progress, double maxProgress) =>
            window?.Dispatcher.Invoke(() => { this.progress.Maximum = maxProgress; this.progress.Value = progress; });
    }
}
