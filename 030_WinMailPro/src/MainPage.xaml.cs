/*
 * Code-behind for a WPF page that loads its XAML and binds it to the injected view model.
 */
using System.Windows.Controls;
using WinMailPro.ViewModel;

namespace WinMailPro
{
    /// <summary>
    /// Interaction logic for MainPage.xaml
    /// </summary>
    public partial class MainPage : Page
    {
        public MainPage(MainPageViewModel viewModel)
        {
            InitializeComponent();
            DataContext = viewModel;
        }
    }
}
