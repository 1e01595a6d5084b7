/*
 * Plain user control with no logic beyond loading its XAML.
 */
using System.Windows.Controls;

namespace Dokumentenmanagement.Views
{
    public partial class MultiDokEdit : UserControl
    {
        public MultiDokEdit()
        {
            this.InitializeComponent();
        }
    }
}
