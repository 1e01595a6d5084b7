/*
 * The page binds to the WinPlanerPageViewModel passed to its constructor, set as its data context.
 */
using System.Windows.Controls;

using WinConfig.ViewModels;

namespace WinConfig.Views;

/// <summary>
/// Interaction logic for WinPlanerPage.xaml
/// </summary>
public partial class WinPlanerPage : Page
{
    public WinPlanerPage(WinPlanerPageViewModel viewModel)
    {
        InitializeComponent();
        DataContext = viewModel;
    }
}
