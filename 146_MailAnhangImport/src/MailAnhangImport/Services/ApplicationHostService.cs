/*
 * Runs when the host starts and opens the UI.
 */
using MailAnhangImport.Contracts.Services;
using MailAnhangImport.Contracts.Views;
using MailAnhangImport.ViewModels;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;

namespace MailAnhangImport.Services;

/// <summary>
/// Started by the host: shows the shell window and navigates it to the main page.
/// </summary>
public class ApplicationHostService(IServiceProvider serviceProvider, INavigationService navigationService) : IHostedService
{
    public Task StartAsync(CancellationToken cancellationToken)
    {
        var shellWindow = serviceProvider.GetRequiredService<IShellWindow>();
        // Initialize must come before NavigateTo, which uses the frame stored here.
        navigationService.Initialize(shellWindow.GetNavigationFrame());
        shellWindow.ShowWindow();
        // clearNavigation true empties the frame's history once the main page is shown, so there
        // is no page to go back to.
        navigationService.NavigateTo(typeof(MainViewModel).FullName!, null, true);
        return Task.CompletedTask;
    }

    /// <summary>
    /// There is nothing to release on stop.
    /// </summary>
    public Task StopAsync(CancellationToken cancellationToken) => Task.CompletedTask;
}
