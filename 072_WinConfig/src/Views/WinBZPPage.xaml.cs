using System.Windows.Controls;

using WinConfig.ViewModels;

namespace WinConfig.Views;

/// <summary>
/// Interaction logic for WinBZPPage.xaml
/// </summary>
public partial class WinBZPPage : Page
{
    /// <summary>
    /// The injected view model is the binding source for every binding on this page.
    /// </summary>
    public WinBZPPage(WinBZPPageViewModel viewModel)
    {
        InitializeComponent();
        DataContext = viewModel;
    }
}
