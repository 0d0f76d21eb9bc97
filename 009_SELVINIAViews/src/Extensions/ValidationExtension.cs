using System.Windows;

namespace SELVINIA.Views.Extensions
{
    /// <summary>
    /// Attached property that marks an editor as a required field. It only carries the flag for
    /// the XAML that sets it; nothing in the program reads it.
    /// </summary>
    public static class ValidationExtension
    {
        public static readonly DependencyProperty IsRequiredProperty =
            DependencyProperty.RegisterAttached("IsRequired", typeof(bool), typeof(ValidationExtension), new PropertyMetadata(false));

        public static bool GetIsRequired(DependencyObject obj)
        {
            return (bool)obj.GetValue(IsRequiredProperty);
        }

        public static void SetIsRequired(DependencyObject obj, bool value)
        {
            obj.SetValue(IsRequiredProperty, value);
        }
    }
}
