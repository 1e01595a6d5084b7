/*
 * Main window that hosts the navigation frame and hides itself instead of closing.
 */
using System.Windows;
using System.Windows.Controls;

using WinMailPro.Contracts.Views;
using WinMailPro.ViewModels;

namespace WinMailPro.Views;

public partial class ShellWindow : Window, IShellWindow
{
    public ShellWindow(ShellViewModel viewModel)
    {
        InitializeComponent();

        this.Closing += OnWindowClosing;

        DataContext = viewModel;
    }

    public Frame GetNavigationFrame()
        => shellFrame;

    public void ShowWindow()
        => Show();

    public void CloseWindow()
        => Close();

    public void OnWindowClosing(object sender, System.ComponentModel.CancelEventArgs e)
    {
        
        // Cancelling the close keeps the window and its view model alive. CloseWindow also goes
        // through this handler.
        e.Cancel = true;
        this.Visibility = Visibility.Hidden;
    }
}
