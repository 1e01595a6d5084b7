using System.Windows;

namespace ProfiBuchen
{
    /// <summary>
    /// Interaction logic for OutlookOrdnerWindow.xaml
    /// </summary>
    public partial class OutlookOrdnerWindow : Window
    {
        /// <summary>
        /// The dialog's data context and result handling come from the view model.
        /// </summary>
        public OutlookOrdnerWindow() => InitializeComponent();
    }
}
