/*
 * Page whose view model is injected through the constructor and set as DataContext, so the XAML
 * bindings resolve against it.
 */
using System.Windows.Controls;
using WinConfig.ViewModels;

namespace WinConfig.Views;

public partial class CodexErrorLogPage : Page
{
    private CodexErrorLogPageViewModel viewModel;

    public CodexErrorLogPage(CodexErrorLogPageViewModel codexErrorLogPageViewModel)
    {
        InitializeComponent();
        this.viewModel = codexErrorLogPageViewModel;
        DataContext = viewModel;
    }
}
