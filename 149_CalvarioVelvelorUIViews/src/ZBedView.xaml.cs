/*
 * Code-behind for a user control that only loads its XAML layout and implements no contract
 * interface.
 */
using System.Windows.Controls;

namespace Calvario.Velvelor.UI.Views
{
    /// <summary>
    /// Interaktionslogik für ZBedView.xaml
    /// </summary>
    public partial class ZBedView : UserControl
    {
        public ZBedView()
        {
            InitializeComponent();
        }

    }
}
