using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using WinConfig.Contracts.Services;

namespace WinConfig.ViewModels;

/// <summary>The shell's menu: each entry names the view model of its page; the Codex pages are shown to staff only.</summary>
public partial class ShellViewModel(INavigationService navigationService, ICustomerService customerService) : ObservableObject
{
    public bool GodMode => customerService.isCodexEmployee();

    [RelayCommand]
    private void Navigate(Type pageViewModelType)
    {
        navigationService.NavigateTo(pageViewModelType.FullName!);
        OnPropertyChanged(nameof(GodMode));
    }
}
