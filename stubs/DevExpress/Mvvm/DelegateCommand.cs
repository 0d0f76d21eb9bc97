// Stand-in for DevExpress DevExpress.Mvvm (called members only): DelegateCommand and DelegateCommand<T>.
// ICommand lives in System.dll, so these run under Mono. Where WPF is loaded, CanExecuteChanged follows
// CommandManager.RequerySuggested (the program calls CommandManager.InvalidateRequerySuggested), found by reflection
// so that no WPF type is named here.
using System;
using System.Reflection;
using System.Windows.Input;

namespace DevExpress.Mvvm
{
    public class DelegateCommand<T> : ICommand
    {
        private static readonly EventInfo RequerySuggested = Type.GetType(
            "System.Windows.Input.CommandManager, PresentationCore, Version=4.0.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35",
            false)?.GetEvent("RequerySuggested");

        private readonly Action<T> execute;
        private readonly Func<T, bool> canExecute;
        private readonly bool useCommandManager;

        public DelegateCommand(Action<T> execute, Func<T, bool> canExecute, bool? useCommandManager = null)
        {
            this.execute = execute ?? throw new ArgumentNullException(nameof(execute));
            this.canExecute = canExecute;
            this.useCommandManager = useCommandManager ?? true;
        }

        public event EventHandler CanExecuteChanged
        {
            // With useCommandManager false, this stub drops every handler, so nothing ever raises
            // it, unlike DevExpress, which keeps the handlers and raises them from
            // RaiseCanExecuteChanged.
            add { if (useCommandManager) RequerySuggested?.AddEventHandler(null, value); }
            remove { if (useCommandManager) RequerySuggested?.RemoveEventHandler(null, value); }
        }

        public bool CanExecute(object parameter) => canExecute == null || canExecute(Cast(parameter));

        public void Execute(object parameter)
        {
            if (CanExecute(parameter))
            {
                execute(Cast(parameter));
            }
        }

        private static T Cast(object parameter) => parameter == null ? default(T) : (T)parameter;
    }

    public class DelegateCommand : DelegateCommand<object>
    {
        public DelegateCommand(Action execute, Func<bool> canExecute = null, bool? useCommandManager = null)
            : base(execute == null ? null : new Action<object>(_ => execute()),
                   canExecute == null ? null : new Func<object, bool>(_ => canExecute()), useCommandManager)
        {
        }
    }
}
