/*
 * Code-behind for the LoadingInvoices control; it only loads its XAML.
 */
using System.Windows.Controls;

namespace SELVINIA.Views
{
    public partial class LoadingInvoices : UserControl
    {
        public LoadingInvoices()
        {
            InitializeComponent();
        }
    }
}
