/*
 * User control with no logic beyond loading its XAML. Its DataContext is not set in this code, so
 * it comes from the XAML or is inherited from its parent.
 */
using System.Windows;
using System.Windows.Controls;
using WinConfig.ViewModels;
using WinConfig.Contracts.Views;
using WinConfig.Contracts.Services;
using WinConfig.Helpers;
using System.Windows.Interop;
using Microsoft.Win32;

namespace WinConfig.Views
{
    /// <summary>
    /// Interaktionslogik für GeraeteSet.xaml
    /// </summary>
    public partial class GeraeteSet : UserControl
    {
        public GeraeteSet()
        {
            InitializeComponent();
        }
    }
}
