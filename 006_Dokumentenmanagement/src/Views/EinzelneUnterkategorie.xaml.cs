using System.Windows;

namespace Dokumentenmanagement.Views
{
    /// <summary>
    /// Interaction logic for EinzelneUnterkategorie.xaml
    /// </summary>
    public partial class EinzelneUnterkategorie : Window
    {
        /// <summary>
        /// Empty window; the XAML defines only a blank grid, so all content must be added in code.
        /// </summary>
        public EinzelneUnterkategorie()
        {
            InitializeComponent();
        }
    }
}
