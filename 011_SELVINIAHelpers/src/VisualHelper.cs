using System.Windows;
using System.Windows.Media;

namespace SELVINIA.Helpers
{
    public static class VisualHelper
    {
        /// <summary>
        /// The first element below parent in the visual tree with the given name, or null.
        /// </summary>
        public static FrameworkElement FindElementByName(DependencyObject parent, string name)
        {
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(parent); i++)
            {
                var child = VisualTreeHelper.GetChild(parent, i);
                if (child is FrameworkElement element && element.Name == name)
                    return element;
                var found = FindElementByName(child, name);
                if (found != null)
                    return found;
            }
            return null;
        }
    }
}
