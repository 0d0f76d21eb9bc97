// Stand-in for DevExpress DevExpress.Mvvm (called members only): IDialogService and its ShowDialog extensions. The
// service itself is a view's (WPF) behaviour; a view model finds it through GetService.
using System.Collections.Generic;
using System.Linq;

namespace DevExpress.Mvvm
{
    public interface IDialogService
    {
        // Shows the view named by documentType (or the service's own view) over viewModel with the given buttons, and
        // returns the command of the button that closed the dialog, or null.
        UICommand ShowDialog(IEnumerable<UICommand> dialogCommands, string title, string documentType, object viewModel, object parameter, object parentViewModel);
    }

    public static class DialogServiceExtensions
    {
        public static UICommand ShowDialog(this IDialogService service, IEnumerable<UICommand> dialogCommands, string title, object viewModel)
        {
            return service.ShowDialog(dialogCommands, title, null, viewModel, null, null);
        }

        // The buttons of dialogButtons, each with its MessageResult as Id; a dialog closed otherwise gives None.
        public static MessageResult ShowDialog(this IDialogService service, MessageButton dialogButtons, string title, string documentType, object parameter, object parentViewModel)
        {
            var results = dialogButtons == MessageButton.OK ? new[] { MessageResult.OK }
                : dialogButtons == MessageButton.OKCancel ? new[] { MessageResult.OK, MessageResult.Cancel }
                : dialogButtons == MessageButton.YesNo ? new[] { MessageResult.Yes, MessageResult.No }
                : new[] { MessageResult.Yes, MessageResult.No, MessageResult.Cancel };
            var commands = results.Select((r, i) => new UICommand { Id = r, Caption = r.ToString(), IsDefault = i == 0, IsCancel = r == MessageResult.Cancel }).ToList();
            var result = service.ShowDialog(commands, title, documentType, null, parameter, parentViewModel);
            return result?.Id is MessageResult id ? id : MessageResult.None;
        }
    }
}
