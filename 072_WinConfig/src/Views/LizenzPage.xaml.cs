/*
 * The page binds to the LizenzPageViewModel it is given, which is set as its data context after
 * the XAML loads.
 */
using System.Windows.Controls;

using WinConfig.ViewModels;

namespace WinConfig.Views;

/// <summary>
/// Interaction logic for LizenzPage.xaml
/// </summary>
public partial class LizenzPage : Page
{
    public LizenzPage(LizenzPageViewModel lizenzPageViewModel)
    {
        InitializeComponent();
        DataContext = lizenzPageViewModel;
    }
}
