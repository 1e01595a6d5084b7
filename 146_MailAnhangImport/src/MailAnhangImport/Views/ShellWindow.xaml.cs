/*
 * Shell window that binds to its injected view model, exposes its navigation frame, and shows or
 * closes itself through IShellWindow, so callers need not depend on the WPF window type.
 */
using System.Windows;
using System.Windows.Controls;

using MailAnhangImport.Contracts.Views;
using MailAnhangImport.ViewModels;

namespace MailAnhangImport.Views;

/// <summary>
/// Interaction logic for ShellWindow.xaml
/// </summary>
public partial class ShellWindow : Window, IShellWindow
{
    public ShellWindow(ShellViewModel viewModel)
    {
        InitializeComponent();

        DataContext = viewModel;
    }

    public Frame GetNavigationFrame() => shellFrame;

    public void ShowWindow()
    {
        Show();
    }

    public void CloseWindow()
    {
        Close();
    }
}
