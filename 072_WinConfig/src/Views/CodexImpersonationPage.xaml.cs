/*
 * Page bound to an injected view model. It defers loading customer data until the Loaded event,
 * when the page has joined the visual tree.
 */
using System.Windows;
using System.Windows.Controls;
using WinConfig.ViewModels;

namespace WinConfig.Views;

public partial class CodexImpersonationPage : Page
{
    private CodexImpersonationPageViewModel viewModel;
    public CodexImpersonationPage(CodexImpersonationPageViewModel codexImpersonationPageViewModel)
    {
        InitializeComponent();
        this.viewModel = codexImpersonationPageViewModel;
        this.DataContext = this.viewModel;

        this.Loaded += CodexImpersonationPage_Loaded; ;
    }

    /// <summary>
    /// Loaded can fire again whenever the page is re-added to the tree, so the data may be loaded
    /// more than once.
    /// </summary>
    private void CodexImpersonationPage_Loaded(object sender, RoutedEventArgs e)
    {
        this.viewModel.LoadCustomerData(); ;
    }
}
