/*
 * Code-behind for the main window; App sets its data context.
 */
using System.Windows;

namespace DokUploadTool.Views
{
    public partial class MainWindow : Window
    {
        public MainWindow()
        {
            this.InitializeComponent();
        }
    }
}
