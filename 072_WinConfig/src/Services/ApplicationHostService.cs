/*
 * When the host starts, resolves the shell window, hands its frame to navigation, shows the window
 * and opens the employees page; when it stops, detaches navigation.
 */
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;
using WinConfig.Contracts.Services;
using WinConfig.Contracts.Views;
using WinConfig.ViewModels;

namespace WinConfig.Services;

/// <summary>Opens the shell when the host starts and shows the employees page.</summary>
public class ApplicationHostService(IServiceProvider serviceProvider, INavigationService navigationService) : IHostedService
{
    private IShellWindow? _shellWindow;

    public Task StartAsync(CancellationToken cancellationToken)
    {
        // A repeated start does nothing once the shell exists.
        if (_shellWindow == null)
        {
            _shellWindow = serviceProvider.GetRequiredService<IShellWindow>();
            // Must come before NavigateTo, which returns false while no frame is set.
            navigationService.Initialize(_shellWindow.GetNavigationFrame());
            _shellWindow.ShowWindow();
            // The page key is the view model's full type name, as PageService expects.
            navigationService.NavigateTo(typeof(MitarbeiterPageViewModel).FullName!);
        }
        return Task.CompletedTask;
    }

    public Task StopAsync(CancellationToken cancellationToken)
    {
        navigationService.UnsubscribeNavigation();
        return Task.CompletedTask;
    }
}
