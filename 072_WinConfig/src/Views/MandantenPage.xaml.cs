/*
 * The page binds to the MandantenPageViewModel passed to its constructor, which is set as its data
 * context once InitializeComponent has run.
 */
using System.Windows.Controls;

using WinConfig.ViewModels;

namespace WinConfig.Views;

/// <summary>
/// Interaction logic for MandantenPage.xaml
/// </summary>
public partial class MandantenPage : Page
{
    public MandantenPage(MandantenPageViewModel mandantenPageViewModel)
    {
        InitializeComponent();
        DataContext = mandantenPageViewModel;
    }
}
