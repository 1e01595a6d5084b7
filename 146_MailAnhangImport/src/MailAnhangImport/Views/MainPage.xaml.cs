using System.Windows.Controls;

using MailAnhangImport.ViewModels;

namespace MailAnhangImport.Views;

/// <summary>
/// Interaction logic for MainPage.xaml
/// </summary>
public partial class MainPage : Page
{
    /// <summary>
    /// Main page whose constructor receives its view model from the container and sets it as the
    /// data context.
    /// </summary>
    public MainPage(MainViewModel viewModel)
    {
        InitializeComponent();
        DataContext = viewModel;
    }
}
