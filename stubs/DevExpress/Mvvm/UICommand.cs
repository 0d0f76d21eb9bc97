// Stand-in for DevExpress DevExpress.Mvvm (called members only): UICommand, a dialog button as a dialog service shows
// it and hands back the one that closed the dialog.
using System.Windows.Input;

namespace DevExpress.Mvvm
{
    public class UICommand
    {
        public object Id { get; set; }
        public object Caption { get; set; }
        public ICommand Command { get; set; }
        public bool IsDefault { get; set; }
        public bool IsCancel { get; set; }
        public object Tag { get; set; }
    }
}
