// Stand-in for DevExpress DevExpress.Mvvm (called members only): MessageBoxServicePlatformExtensions, IMessageBoxService.Show
// with WPF's MessageBoxButton / MessageBoxImage / MessageBoxResult. Kept apart from the other MVVM types because it names
// WPF (PresentationFramework) types, which Mono cannot load.
using System.Windows;

namespace DevExpress.Mvvm
{
    public static class MessageBoxServicePlatformExtensions
    {
        public static MessageBoxResult Show(this IMessageBoxService service, string messageBoxText, string caption, MessageBoxButton button,
            MessageBoxImage icon = MessageBoxImage.None, MessageBoxResult defaultResult = MessageBoxResult.None)
        {
            return (MessageBoxResult)service.Show(messageBoxText, caption, (MessageButton)button, (MessageIcon)icon, (MessageResult)defaultResult);
        }
    }
}
