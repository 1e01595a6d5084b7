/*
 * Builds and runs the generic host behind the WPF application. On startup it layers configuration
 * from the app folder, the command line and an INI file located through that configuration, then
 * registers settings, two SQL Server database contexts, services, mappers and views, and starts
 * the host. On exit it stops and disposes the host. GetService resolves from that host and works
 * only after startup has built it.
 */
using System.IO;
using System.Reflection;
using System.Windows;

using CommunityToolkit.Mvvm.DependencyInjection;

using MailAnhangImport.Contracts.Services;
using MailAnhangImport.Contracts.Views;
using MailAnhangImport.Core.Contracts.Mapping;
using MailAnhangImport.Core.Contracts.Services;
using MailAnhangImport.Core.Mapping;
using MailAnhangImport.Core.Models;
using MailAnhangImport.Core.Services;
using MailAnhangImport.Data;
using MailAnhangImport.Mapping;
using MailAnhangImport.Models;
using MailAnhangImport.Services;
using MailAnhangImport.ViewModels;
using MailAnhangImport.Views;

using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;

using Syncfusion.Licensing;

namespace MailAnhangImport;

/// <summary>
/// Interaction logic for App.xaml.
/// </summary>
public partial class App : Application
{
    /// <summary>
    /// Null until OnStartup builds it and null again after OnExit; GetService and OnExit both
    /// dereference it without a check.
    /// </summary>
    private IHost? _host;

    /// <summary>
    /// Resolves a service from the host services. Returns null if the service is not registered.
    /// </summary>
    public T? GetService<T>() where T : class
    {
        return _host!.Services.GetService(typeof(T)) as T;
    }

    public App()
    {
        // Done in the constructor so the license is in place before any Syncfusion control is
        // created.
        SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY");
    }

    private async void OnStartup(object sender, StartupEventArgs e)
    {
        // Get Host
        var appLocation = Path.GetDirectoryName(Assembly.GetEntryAssembly()!.Location)!;

        try
        {
            _host = Host
                .CreateDefaultBuilder(e.Args)
                .ConfigureAppConfiguration(c =>
                {
                    // Relative configuration files are looked up next to the entry assembly, not
                    // in the working directory.
                    c.SetBasePath(appLocation);
                    c.AddCommandLine(e.Args);
                    // Builds the sources added so far only to read VelvelorServerPath, so the INI
                    // location can come from the command line or the default sources; for example
                    // C:\Velvelor gives C:\Velvelor\calsavex.ini.
                    var ini = c.Build()["VelvelorServerPath"] + "\\calsavex.ini";
                    // Added last and not optional, so its keys override earlier sources, and a
                    // missing file makes Build throw into the catch below.
                    c.AddIniFile(ini);
                })
                .ConfigureServices(ConfigureServices)
                .Build();
        }
        catch (Exception exc)
        {
            // Any host build failure is shown with its inner message, and the process ends with
            // exit code 1.
            MessageBox.Show("Fehler beim Initialisieren von MailAnhangImport\n\n" + exc.Message + "\n\n" + exc.InnerException?.Message, "MailAnhangImport - Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
            Environment.Exit(1);
            return;
        }

        // Starting the host runs the registered hosted service, ApplicationHostService.
        await _host.StartAsync();
    }

    private void ConfigureServices(HostBuilderContext context, IServiceCollection services)
    {
        // Hosted Service
         services.AddHostedService<ApplicationHostService>();

        // AppConfig
        var appConfig = new AppConfig();
        // Binds the whole configuration root onto AppConfig before the connection strings below
        // read FirmenNr from it.
        context.Configuration.Bind(appConfig);
        services.AddSingleton(appConfig);
        // Set after registration on the same instance, so the singleton sees it, and it replaces
        // any bound value.
        appConfig.TempPath = Path.Combine(Path.GetTempPath(), "MailAnhangImport");

        var sqlSettings = new SqlServerSettings();
        // SQL server, user and password come from the Version section, which the INI file can
        // supply.
        context.Configuration.GetSection("Version").Bind(sqlSettings);
        services.AddSingleton(sqlSettings);

        string constr = $"Server={sqlSettings.SqlServer};User ID={sqlSettings.SqlUser};Password={sqlSettings.SqlPasswort};";
        constr += "TrustServerCertificate=True;";

        string velvelorGlobalConnectionString = constr + "Database=Velvelor;";
        // Each resolution yields a new context while its options are scoped; both contexts share
        // server and credentials and differ only in the database name.
        services.AddDbContext<VelvelorGlobalDbContext>(
            options =>
            {
                options.UseSqlServer(velvelorGlobalConnectionString);
            },
            contextLifetime: ServiceLifetime.Transient,
            optionsLifetime: ServiceLifetime.Scoped);

        services.AddTransient<VelvelorGlobalUnitOfWork>();
        // Keyed singletons let consumers choose the factory for the global database with key
        // global, or for the company database with key firma.
        services.AddKeyedSingleton<Codex.Data.Contract.IUnitOfWorkFactory, VelvelorGlobalUnitOfWorkFactory>("global");

        // The company number is padded to three digits, so FirmenNr 7 selects database Velvelor007.
        string velvelorFirmaConnectionString = constr + $"Database=Velvelor{appConfig.FirmenNr:000};";
        services.AddDbContext<VelvelorFirmaDbContext>(
            options =>
            {
                options.UseSqlServer(velvelorFirmaConnectionString);
            },
            contextLifetime: ServiceLifetime.Transient,
            optionsLifetime: ServiceLifetime.Scoped);

        services.AddTransient<VelvelorFirmaUnitOfWork>();
        services.AddKeyedSingleton<Codex.Data.Contract.IUnitOfWorkFactory, VelvelorFirmaUnitOfWorkFactory>("firma");

        services.AddSingleton<IMailAnhangService, MailAnhangService>();
        services.AddSingleton<IDirectoryService, DirectoryService>();
        services.AddSingleton<IFileService, FileService>();
        services.AddSingleton<IMailService, MailService>();
        services.AddSingleton<IProjektService, ProjektService>();

        // Services
        services.AddSingleton<IPageService, PageService>();
         services.AddSingleton<INavigationService, NavigationService>();

        // Transient
        services.AddTransient<Common.VB.Classes.OutlookHelper>();
        services.AddTransient<IOutlookService, OutlookService>();

        // Mapping
        services.AddSingleton<IMapper<Microsoft.Office.Interop.Outlook.MailItem, Mail>, MailItemToMailMapper>();
        services.AddSingleton<IMapper<Mail, List<MailAnhang>>, MailToMailAnhangMapper>();

        services.AddSingleton<ISfPdfDocService, SfPdfDocService>();

        // Views and ViewModels
        services.AddTransient<IShellWindow, ShellWindow>();
        services.AddTransient<ShellViewModel>();
         services.AddTransient<MainViewModel>();
         services.AddTransient<MainPage>();
    }

    private async void OnExit(object sender, ExitEventArgs e)
    {
        // Stopping first lets hosted services shut down before disposal; clearing the field makes
        // later GetService calls fail.
        await _host!.StopAsync();
        _host.Dispose();
        _host = null;
    }

    private void OnDispatcherUnhandledException(object sender, System.Windows.Threading.DispatcherUnhandledExceptionEventArgs e)
    {
        // Shows the full exception text; Handled is not set, so WPF's default handling still
        // follows the dialog.
        MessageBox.Show(e.Exception.ToString(), "Unerwarteter Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
    }
}
