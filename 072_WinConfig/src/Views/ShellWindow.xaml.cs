/*
 * The main window fulfils IShellWindow. It hands out its shellFrame as the navigation frame and
 * exposes Show and Close through the interface.
 */
using System.Windows.Controls;
using MahApps.Metro.Controls;
using WinConfig.Contracts.Views;
using WinConfig.ViewModels;
using WinConfig.Core.Contracts.Services;

using System.Windows.Controls.Primitives;
using System.Windows;
using CommunityToolkit.Mvvm.Messaging;
using WinConfig.Core.Models;

namespace WinConfig.Views;

public partial class ShellWindow : MetroWindow, IShellWindow
{


    public ShellWindow(ShellViewModel viewModel)
    {
        InitializeComponent();
        DataContext = viewModel;
    }

    

    /// <summary>
    /// Returns the frame declared in XAML, which exists only after InitializeComponent has run.
    /// </summary>
    public Frame GetNavigationFrame()
        => shellFrame;


    public void ShowWindow()
    {
        Show();
    }

    
    public void CloseWindow() 
    {
        
        Close();
    }
}
