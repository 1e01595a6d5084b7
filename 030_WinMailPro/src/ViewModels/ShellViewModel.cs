/*
 * Supplies the shell's back command and keeps its enabled state in step with navigation by
 * subscribing to the navigation service while the view is loaded.
 */
using System.Reflection.Metadata.Ecma335;
using System.Windows.Input;
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;

using WinMailPro.Contracts.Services;

using IFolder = Calvario.OutlookConnector.Contract.Models.Folder;

namespace WinMailPro.ViewModels;

public class ShellViewModel : ObservableObject
{
    private readonly INavigationService _navigationService;

    private RelayCommand? _goBackCommand;

    private RelayCommand? _loadedCommand;

    private RelayCommand? _unloadedCommand;

    /// <summary>
    /// Each command is created on first access and then reused, so bindings always see the same
    /// instance.
    /// </summary>
    public RelayCommand GoBackCommand
        => _goBackCommand ?? (_goBackCommand = new RelayCommand(OnGoBack, CanGoBack));

    public ICommand LoadedCommand
    => _loadedCommand ?? (_loadedCommand = new RelayCommand(OnLoaded));

    public ICommand UnloadedCommand
        => _unloadedCommand ?? (_unloadedCommand = new RelayCommand(OnUnloaded));

    public ShellViewModel(INavigationService navigationService)
    {
        _navigationService = navigationService;
    }

    /// <summary>
    /// Subscribing on Loaded and removing the handler on Unloaded limits the service's reference to
    /// this view model to the view's loaded lifetime.
    /// </summary>
    private void OnLoaded()
        => _navigationService.Navigated += OnNavigated;

    private void OnUnloaded()
        => _navigationService.Navigated -= OnNavigated;

    private bool CanGoBack()
        => _navigationService.CanGoBack;

    private void OnGoBack()
        => _navigationService.GoBack();

    /// <summary>
    /// Each navigation makes the back command re-query CanGoBack, so the button enables or disables
    /// to match.
    /// </summary>
    private void OnNavigated(object sender, string viewModelName)
        => GoBackCommand.NotifyCanExecuteChanged();
}
