using System.Windows.Controls;

using WinConfig.ViewModels;

namespace WinConfig.Views;

/// <summary>
/// Interaction logic for OPPage.xaml
/// </summary>
public partial class OPPage : Page
{
    /// <summary>
    /// The injected view model is the binding source for every binding on this page.
    /// </summary>
    public OPPage(OPPageViewModel viewModel)
    {
        InitializeComponent();
        DataContext = viewModel;
    }
}
