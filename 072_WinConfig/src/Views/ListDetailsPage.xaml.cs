/*
 * Sets the injected view model as the data context for the page's bindings.
 */
using System.Windows.Controls;

using WinConfig.ViewModels;

namespace WinConfig.Views;

public partial class ListDetailsPage : Page
{
    public ListDetailsPage(ListDetailsViewModel viewModel)
    {
        InitializeComponent();
        DataContext = viewModel;
    }
}
