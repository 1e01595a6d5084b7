/*
 * User control whose code-behind only loads its XAML. This code sets no DataContext, so unless the
 * XAML sets one it inherits its parent's.
 */
using System.Windows;
using System.Windows.Controls;
using WinConfig.ViewModels;
using WinConfig.Contracts.Views;
using WinConfig.Contracts.Services;
using WinConfig.Helpers;
using System.Windows.Interop;

namespace WinConfig.Views
{
    /// <summary>
    /// Interaktionslogik für GeraeteCtl.xaml
    /// </summary>
    public partial class GeraeteCtl : UserControl
    {
        public GeraeteCtl()
        {
            InitializeComponent();
        }
    }
}
