using System.Windows;

namespace ProfiBuchen
{
    /// <summary>
    /// Main window: invoice list, document and booking fields; everything is bound to MainVM.
    /// </summary>
    public partial class MainWindow : Window
    {
        public MainWindow() => InitializeComponent();
    }
}
