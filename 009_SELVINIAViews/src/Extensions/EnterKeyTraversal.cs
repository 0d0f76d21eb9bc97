/*
 * Lets a flag on any element make the Return key move keyboard focus to the next control, as Tab
 * does. Setting the attached IsEnabled flag to true hooks PreviewKeyDown and Unloaded on that
 * element. Unloaded removes both handlers again.
 */
using System;
using System.Windows;
using System.Windows.Input;

namespace SELVINIA.Views.Extensions
{
  public static class EnterKeyTraversal
  {
    public static readonly DependencyProperty IsEnabledProperty =
      DependencyProperty.RegisterAttached("IsEnabled", typeof (bool),
        typeof (EnterKeyTraversal), new UIPropertyMetadata(false, IsEnabledChanged));

    public static bool GetIsEnabled(DependencyObject obj)
    {
      return Convert.ToBoolean(obj.GetValue(IsEnabledProperty));
    }

    public static void SetIsEnabled(DependencyObject obj, bool value)
    {
      obj.SetValue(IsEnabledProperty, value);
    }

    /// <summary>
    /// Return is marked handled and moves focus onward from the element that got the key, except in
    /// a MyComboBox with its popup open.
    /// </summary>
    static void uePreviewKeyDown(object sender, KeyEventArgs e)
    {
      FrameworkElement fe = (FrameworkElement)e.OriginalSource;
      // The source's type name is compared as a string. Return is left alone for an open dropdown
      // so that the combo box can use it.
      if (e.Source.ToString() == "SELVINIA.Views.Extensions.MyComboBox")
      {
        MyComboBox cb = e.Source as MyComboBox;
        if (cb.IsPopupOpen && e.Key == Key.Return)
          return;
      }

      if (e.Key == Key.Return)
      {
        e.Handled = true;
        fe.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
      }
    }

    static void ueUnloaded(object sender, RoutedEventArgs e)
    {
      FrameworkElement fe = (FrameworkElement)sender;
      if (fe == null) return;
      fe.Unloaded -= ueUnloaded;
      fe.PreviewKeyDown -= uePreviewKeyDown;
    }

    static void IsEnabledChanged(DependencyObject d,DependencyPropertyChangedEventArgs e)
    {
      FrameworkElement fe = (FrameworkElement)d;
      if (fe == null) return;

      // Setting the flag to false removes only the key handler. The Unloaded hook stays until the
      // element unloads.
      if (Convert.ToBoolean(e.NewValue))
      {
        fe.Unloaded += ueUnloaded;
        fe.PreviewKeyDown += uePreviewKeyDown;
      }
      else
      {
        fe.PreviewKeyDown -= uePreviewKeyDown;
      }
    }
  }
}
