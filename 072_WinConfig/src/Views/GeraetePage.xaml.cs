/*
 * Page that loads its XAML and takes the injected view model as DataContext for its bindings.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using WinConfig.ViewModels;

namespace WinConfig.Views;

public partial class GeraetePage : Page
{
    public GeraetePage(GeraetePageViewModel geraetePageViewModel)
    {
        InitializeComponent();

        DataContext = geraetePageViewModel;
    }
}
