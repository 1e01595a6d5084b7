/*
 * Code-behind for a user control whose only logic redirects mouse-wheel scrolling of a
 * ScrollViewer.
 */
using System.Windows;
using System.Windows.Input;
using System.Windows.Controls;
using WinConfig.ViewModels;
using WinConfig.Contracts.Views;
using WinConfig.Contracts.Services;
using WinConfig.Helpers;
using System.Windows.Interop;
using Microsoft.Win32;
using Calvario.AdminServiceClient;


namespace WinConfig.Views
{
    /// <summary>
    /// Interaktionslogik für AppRegCtl.xaml
    /// </summary>
    public partial class AppRegCtl : UserControl
    {
        public AppRegCtl()
        {
            InitializeComponent();
        }
        
        /// <summary>
        /// Shifts the vertical offset by the raw wheel delta; for example, one forward notch of 120
        /// reduces the offset by 120 and scrolls up. Marking the event handled keeps the default
        /// wheel handling from scrolling again.
        /// </summary>
        private void ListViewScrollViewer_PreviewMouseWheel(object sender, MouseWheelEventArgs e)
        {
            ScrollViewer scrollViewer = (ScrollViewer)sender;
            scrollViewer.ScrollToVerticalOffset(scrollViewer.VerticalOffset - e.Delta);
            e.Handled = true;
        }
    }
}
