/*
 * Code-behind for the NewProjectDialog control, which only loads its XAML markup.
 */
using System.Windows;
using System.Windows.Controls;

namespace SELVINIA.Views
{
    public partial class NewProjectDialog : UserControl
    {
        public NewProjectDialog()
        {
            InitializeComponent();
        }
    }
}
