// Stand-in for DevExpress DevExpress.Mvvm (called members only): IMessageBoxService, its MessageButton / MessageIcon /
// MessageResult and the ShowMessage extensions. The service itself is a view's (WPF) behaviour; a view model finds it
// through GetService. The enum values equal those of WPF's MessageBoxButton / MessageBoxImage / MessageBoxResult, so
// MessageBoxServicePlatformExtensions maps between them by value.
namespace DevExpress.Mvvm
{
    public enum MessageButton
    {
        OK = 0,
        OKCancel = 1,
        YesNoCancel = 3,
        YesNo = 4
    }

    public enum MessageIcon
    {
        None = 0,
        Error = 16,
        Question = 32,
        Warning = 48,
        Information = 64
    }

    public enum MessageResult
    {
        None = 0,
        OK = 1,
        Cancel = 2,
        Yes = 6,
        No = 7
    }

    public interface IMessageBoxService
    {
        MessageResult Show(string messageBoxText, string caption, MessageButton button, MessageIcon icon, MessageResult defaultResult);
    }

    public static class MessageBoxServiceExtensions
    {
        public static MessageResult ShowMessage(this IMessageBoxService service, string messageBoxText, string caption = "",
            MessageButton button = MessageButton.OK, MessageIcon icon = MessageIcon.None, MessageResult defaultResult = MessageResult.None)
        {
            return service.Show(messageBoxText, caption, button, icon, defaultResult);
        }
    }
}
