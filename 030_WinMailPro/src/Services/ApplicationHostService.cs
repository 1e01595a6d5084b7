/*
 * Hosted service that drives application startup. StartAsync sets up the tray icon with show and
 * exit callbacks and runs the first activation handler whose CanHandle returns true. If no open
 * window implements IShellWindow, it then resolves the shell window, initializes navigation with
 * that window's frame and navigates to the main page, showing the window only when OpenUIOnStartup
 * is set. StopAsync disposes the tray icon.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Extensions.Hosting;
using WinMailPro.Contracts;
using WinMailPro.Contracts.Activation;
using WinMailPro.Service;
using WinMailPro.Contracts.Services;
using WinMailPro.Contracts.Views;
using Microsoft.Extensions.Configuration;
using Application = System.Windows.Application;
using WinMailPro.Helpers;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Logging;
using Calvario.OutlookConnector.Contract;
using WinMailPro.Services;
using WinMailPro.Data.Repositories.VelvelorGlobal;

namespace WinMailPro.Services;
// For more information on application activation see https://github.com/microsoft/WindowsTemplateStudio/blob/release/docs/WPF/activation.md
public class ApplicationHostService : IHostedService
{
    private readonly IServiceProvider _serviceProvider;
    private readonly IEnumerable<IActivationHandler> _activationHandlers;
    private readonly INavigationService _navigationService;
    private IShellWindow _shellWindow;
    /// <summary>
    /// Set once the first StartAsync completes; after that, InitializeAsync and StartupAsync skip
    /// their bodies.
    /// </summary>
    private bool _isInitialized;
    private TrayIconService _trayIconService;
    private AppConfig _appConfig;


    public ApplicationHostService(IServiceProvider serviceProvider, IEnumerable<IActivationHandler> activationHandlers, INavigationService navigationService, TrayIconService trayIconService,AppConfig appconfig)
    {
        _serviceProvider = serviceProvider;
        _activationHandlers = activationHandlers;
        _navigationService = navigationService;
        _trayIconService = trayIconService;
        _appConfig = appconfig;
    }

    // https://docs.microsoft.com/dotnet/core/extensions/generic-host
    // https://docs.microsoft.com/dotnet/core/extensions/configuration
    // https://docs.microsoft.com/dotnet/core/extensions/logging
    public async Task StartAsync(CancellationToken cancellationToken)
    {
        // The tray icon exists before the shell window is resolved, so its Show callback does
        // nothing until HandleActivationAsync has assigned _shellWindow.
        await InitializeAsync();
        await HandleActivationAsync();
        await StartupAsync();
        _isInitialized = true;

    }



    public async Task StopAsync(CancellationToken cancellationToken)
    {

        _trayIconService?.Dispose();
        await Task.CompletedTask;
    }



    private async Task InitializeAsync()
    {
        if (!_isInitialized)
        {
            // Tray-Icon-Service initialisieren
            _trayIconService.Initialize(ShowMainWindow, ExitApplication);
            await Task.CompletedTask;

        }
    }

    private async Task StartupAsync()
    {
        if (!_isInitialized)
        {
            await Task.CompletedTask;
        }
    }

    private async Task HandleActivationAsync()
    {
        // Only the first handler able to handle runs; if none can, the method goes straight on to
        // the window check.
        var activationHandle = _activationHandlers.FirstOrDefault(h => h.CanHandle());
        if (activationHandle is not null)
        {
            await activationHandle.HandleAsync();
        }

        await Task.CompletedTask;


        // When a window implementing IShellWindow is already open, this block is skipped and
        // _shellWindow stays null, so the tray's Show action then has no effect.
        if (System.Windows.Application.Current.Windows.OfType<IShellWindow>().Count() == 0)
        {
            //Abweichend: Legt den Navigationsservice an
            _shellWindow = _serviceProvider.GetService(typeof(IShellWindow)) as IShellWindow;

            // Initialize gives the service the frame that NavigateTo then uses. The page key is
            // MainPageViewModel's full type name, and clearNavigation is false, so back history is
            // kept.
            _navigationService.Initialize(_shellWindow.GetNavigationFrame());

            _navigationService.NavigateTo(typeof(MainPageViewModel).FullName,null,false);   

            // Optional: UI beim Start anzeigen basierend auf Konfiguration
            if (_appConfig.OpenUIOnStartup)
            {
                _shellWindow.ShowWindow();
            }

            await Task.CompletedTask;
        }
    }


    /// <summary>
    /// Does nothing while _shellWindow is null.
    /// </summary>
    private void ShowMainWindow()
    {
        _shellWindow?.ShowWindow();
    }

    /// <summary>
    /// Removes the tray icon, then shuts down the WPF application.
    /// </summary>
    private void ExitApplication()
    {
        _trayIconService?.Dispose();
        Application.Current.Shutdown();
    }
}
