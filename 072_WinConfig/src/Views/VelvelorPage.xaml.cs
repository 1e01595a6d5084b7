/*
 * The page binds to the VelvelorPageViewModel passed to its constructor, set as its data context.
 */
using System.Windows.Controls;

using WinConfig.ViewModels;

namespace WinConfig.Views;

/// <summary>
/// Interaction logic for VelvelorPage.xaml
/// </summary>
public partial class VelvelorPage : Page
{
    public VelvelorPage(VelvelorPageViewModel viewModel)
    {
        InitializeComponent();
        DataContext = viewModel;
    }
}
