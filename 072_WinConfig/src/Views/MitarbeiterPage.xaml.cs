/*
 * Binds the page to its view model. A mouse press on the text block that is wired to the handler
 * raises the egg counter in the customer service.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using WinConfig.Contracts.Services;
using WinConfig.ViewModels;

namespace WinConfig.Views;

public partial class MitarbeiterPage : Page
{
    private ICustomerService _customerService;

    public MitarbeiterPage(MitarbeiterPageViewModel viewModel, ICustomerService customerService)
    {
        InitializeComponent();
        DataContext = viewModel;
        _customerService = customerService;

    }

    /// <summary>
    /// This is a Preview (tunneling) event, so it fires before the text block's own mouse handling.
    /// </summary>
    private void TextBlock_PreviewMouseDown(object sender, MouseButtonEventArgs e)
    {
        //ein kleiner Egg...
        _customerService.RaiseEggCounter();
    }
}
