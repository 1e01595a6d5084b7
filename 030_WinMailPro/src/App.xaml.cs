/*
 * Starts and stops the WPF application around a generic .NET host. The startup handler first
 * requires a "--licensed=true" argument. It then takes a named mutex and, if another instance
 * already holds it, kills the other processes with the same name. It reads "--openUI=true" into
 * OpenUI and builds the host from the command-line arguments plus an INI file whose folder comes
 * from the registry. ConfigureServices runs during that build and copies OpenUI into the AppConfig
 * singleton, so OpenUI must be set first. The exit handler stops and disposes the host and
 * releases the mutex only when this process created it.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows;
using CommunityToolkit.Mvvm.ComponentModel;
using Microsoft.Extensions.Configuration;
using Calvario.Configuration;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;
using System.Windows.Threading;
using WinMailPro.Service;
using System.IO;
using Calvario.WinMail;
using WinMailPro.Models;
using WinMailPro.Data.Entities.VelvelorGlobal;
using Calvario.Configuration.Contract;
using WinMailPro.Data.Repositories.VelvelorGlobal;
using WinMailPro.Services;
using Microsoft.Extensions.Logging;
using Calvario.WinMail.Contract;
using System.Diagnostics;
using Calvario.OutlookConnector;
using Microsoft.Win32;
using NLog.Extensions.Logging;
using WinMailPro.ViewModels;
using WinMailPro.Views;
using WinMailPro.Contracts.Services;
using WinMailPro.Contracts.Views;
using Calvario.OutlookConnector.Contract;
using CommunityToolkit.Mvvm.ComponentModel.__Internals;

namespace WinMailPro;

/// <summary>
/// Interaction logic for App
/// </summary>
public partial class App : Application
{
    /// <summary>
    /// Stays null until the startup handler builds the host, and is set back to null on exit;
    /// GetService and OnExit both depend on it.
    /// </summary>
    private IHost _host;

    // only one Instance of the App should run
    static Mutex _mutex;
    /// <summary>
    /// True only when this process created the mutex and so owns it. OnExit releases the mutex only
    /// in that case, because ReleaseMutex throws when the calling thread does not own it.
    /// </summary>
    static bool _ownsMutex;

    // if Programm is started via windows 
    public bool OpenUI = false;
    

    public T GetService<T>() where T : class
    {
        // Returns null when T is not registered, and also when the resolved object is not a T,
        // because of the "as" cast. It may only be called after the host is built, since _host is
        // null before that.
        return _host.Services.GetService(typeof(T)) as T;
    }

    /// <summary>
    /// The order of the steps matters. The license check runs before anything else is created, and
    /// OpenUI is read before the host is built because ConfigureServices copies it into AppConfig
    /// during Build.
    /// </summary>
    private async void OnStartUp(object sender, StartupEventArgs e)
    {
        // Succeeds only for an argument that starts with "--licensed=" and has exactly "true"
        // after the first '='. For example, "--licensed=true" passes, while "--licensed=TRUE" and
        // "--licensed=" fail.
        if (!IsProgrammLicensed(e))
        {
            MessageBox.Show("Die Lizenz ist abgelaufen oder ungültig. Bitte wenden Sie sich an den Support.", "Lizenzprüfung fehlgeschlagen", MessageBoxButton.OK, MessageBoxImage.Error);
            // Returning right after Shutdown leaves _host null, so OnExit skips stopping the host.
            Shutdown();
            return;
        }

        // When another instance holds the mutex, the other processes are killed and this one keeps
        // running, so the newest start wins.
        EnforceCurrentInstance("WinMailPro");
        OpenUI = GetOpenUIOnStart(e);

        try
        {
            // Keeps the application alive while no window is open; it ends only when Shutdown is
            // called.
            ShutdownMode = ShutdownMode.OnExplicitShutdown;
            var appLocation = Path.GetDirectoryName(Assembly.GetEntryAssembly()?.Location);
            _host = Host.CreateDefaultBuilder(e.Args)
                .ConfigureAppConfiguration(c => 
                { 
                    // Relative file names in later sources are resolved against the folder of the
                    // entry assembly instead of the current directory.
                    c.SetBasePath(appLocation);
                    c.AddCommandLine(e.Args);
                    c.Build();
                    var iniPath = GetVelvelorCDWDINIPath();
                    // Added last, so for any key present in both sources an INI value overrides
                    // the command-line and default values. The path comes from the registry; if
                    // the lookup fails, the path is just "\calsavex.ini" on the current drive. A
                    // missing file makes Build throw, and the catch below reports it.
                    c.AddIniFile(iniPath);
                })
                .ConfigureServices(ConfigureServices)
                .Build();

            // Starts every registered hosted service, ApplicationHostService among them.
            await _host.StartAsync();
        }
        catch (Exception ex)
        {
            // Any failure while reading configuration, registering services or starting hosted
            // services ends here. The full exception text is shown and the application shuts down.
            MessageBox.Show(ex.ToString(), "Fehler beim Initialisieren");
            Shutdown();
        }
    }

    /// <summary>
    /// get all running processes of the app
    /// </summary>
    /// <param name="appName"></param>
    /// <returns></returns>
    Process[] GetAllRunningInstances(string appName)
    {
        // Matches the process name without its ".exe" extension.
        return Process.GetProcessesByName(appName);
    }

    void EnforceCurrentInstance(string appName)
    {
        
        // allow a single instance
        bool isNew;
        // Requests initial ownership. isNew is true only when this call created the mutex, and
        // only then does this thread own it. A name without a "Global\" prefix applies within the
        // current Windows session.
        _mutex = new Mutex(true, appName, out isNew);
        _ownsMutex = isNew;
        // In this branch this process never acquires the mutex, even after the other holders are
        // killed, so _ownsMutex stays false and OnExit releases nothing.
        if (!isNew)
        {
            foreach (var process in Process.GetProcessesByName(appName))
            {
                // Comparing ids keeps the current process from killing itself.
                if (process.Id != Process.GetCurrentProcess().Id)
                {
                    process.Kill();
                }
            }
        }
    }

    string GetVelvelorCDWDINIPath()
    {
        // If the registry folder is "D:\Apps", this yields "D:\Apps\calsavex.ini".
        return GetVelvelorDirPath() + @"\calsavex.ini";
    }

    /// <summary>
    /// Each failed step shows a message box and returns "". The method is called three times during
    /// startup (for the INI path, the NLog variable and KonfigService), so one missing registry
    /// entry can show up to three messages.
    /// </summary>
    private string GetVelvelorDirPath()
    {
        // On 64-bit Windows, the HKLM\SOFTWARE values of 32-bit applications are stored under
        // WOW6432Node, so this path is read directly.
        string Path = @"SOFTWARE\WOW6432Node\Codex\Pfade";
        RegistryKey Key = Registry.LocalMachine.OpenSubKey(Path);
        if (Key == null)
        {
            MessageBox.Show($"Unable to retrieve Codex Software RegKeys");
            return "";
        }

        object VelvelorValue = Key.GetValue("Velvelor");
        if (VelvelorValue == null)
        {
            MessageBox.Show($"Unable to retrieve Velvelor Value from codex regkey");
            return "";
        }

        string VelvelorPath = VelvelorValue.ToString();
        if (VelvelorPath == null)
        {
            MessageBox.Show($"Unable to cast Velvelor Value to string");
            return "";
        }

        Key.Close();

        return VelvelorPath;
    }

    /// <summary>
    /// Runs inside Build after the application configuration is complete, so context.Configuration
    /// already contains the INI values.
    /// </summary>
    private void ConfigureServices(HostBuilderContext context, IServiceCollection services)
    {
        // Register Services to dependency injection
        services.AddHostedService<WinMailPro.Services.ApplicationHostService>();

        AppConfig appConfig = new AppConfig();
        context.Configuration.Bind(appConfig);
        appConfig.OpenUIOnStartup = OpenUI;
        // AddSingleton(instance) requires a class, so the registered object is the same reference.
        // The TempPath assignment below is therefore visible to every consumer even though it
        // happens after registration.
        services.AddSingleton(appConfig);

        // With a temp folder of "C:\Temp\", this gives "C:\Temp\WinMailPro".
        appConfig.TempPath = Path.Combine(System.IO.Path.GetTempPath(), "WinMailPro");

        // get velvelor db connection infos
        var sqlServerSettings = new SqlServerSettings();
        // INI sections become configuration sections, so the SQL server keys are read from the
        // [Version] section of the INI file.
        context.Configuration.GetSection("Version").Bind(sqlServerSettings);
        services.AddSingleton(sqlServerSettings);

        // The options lambda reads the values bound above when the options are resolved. The
        // factory is a singleton, and each DbContext it creates connects to the "Velvelor"
        // database on the configured server.
        services.AddDbContextFactory<DBContextVelvelorGlobal>(options =>
        {
            var connectionString = $"Server={sqlServerSettings.SqlServer};User ID={sqlServerSettings.SqlUser};Password={sqlServerSettings.SqlPasswort};TrustServerCertificate=True;Database=Velvelor;";
            options.UseSqlServer(connectionString);
        }, ServiceLifetime.Singleton);

        var dBConnectionSettings = new DbConnectionSettings { Server = sqlServerSettings.SqlServer, UserId = sqlServerSettings.SqlUser, Password = sqlServerSettings.SqlPasswort, DbProvider = DbProvider.SqlServer };
        services.AddSingleton(dBConnectionSettings);

        var userDbSettings = new Calvario.Configuration.UserDbSettings(dBConnectionSettings, 0, Calvario.Configuration.Contract.SettingsDb.CodexSettings, UserScope.User,0);

        services.AddSingleton<ISettings>(userDbSettings);

        // configure logging
        var config = new ConfigurationBuilder().SetBasePath(Directory.GetCurrentDirectory()).AddJsonFile("appsettings.json", true, true).Build();

        NLog.LogManager.Configuration.Variables["VelvelorServerPath"] = GetVelvelorDirPath();
        // Clears the default providers so that only NLog receives log output. NLog is configured
        // from appsettings.json, which is read from the current working directory, not the
        // application folder, and is optional.
        services.AddLogging(loggingBuilder =>
        {
            loggingBuilder.ClearProviders();
            loggingBuilder.AddNLog(config);
        }).BuildServiceProvider();


        var _mailImporter = new MailImporter();
        services.AddSingleton<IMailImporter>(_mailImporter);

        // With a registry folder of "D:\Apps", this becomes "D:\Apps\Daten". If the lookup fails,
        // it becomes the relative path "Daten".
        var konfigService = new KonfigService(
            Path.Combine(GetVelvelorDirPath(), @"Daten"));
            
        services.AddSingleton<IKonfigService>(konfigService);

        services.AddTransient<IOutlookHandler, OutlookHandler>();

        services.AddSingleton<IPageService, PageService>();
        services.AddSingleton<INavigationService, NavigationService>();

        services.AddSingleton<TrayIconService>();
        services.AddSingleton<SettingsService>();
        services.AddSingleton<MiscService>();

        services.AddTransient<IOutlookService, OutlookService>();
        // DBService is a singleton, but it creates a new DbContext from the factory for each call,
        // so calls never share a context.
        services.AddSingleton<IDBService, DBService>();
        services.AddTransient<IDMSSyncService, DMSSyncService>();

        services.AddSingleton<MailDetectionService>();

        // Views and ViewModels
        services.AddTransient<IShellWindow, ShellWindow>();
        services.AddTransient<ShellViewModel>();

        services.AddTransient<WinMailPro.Models.MainPageModel>();
        services.AddTransient<MainPageViewModel>();
        services.AddTransient<MainPage>();

        services.AddTransient<FirmenRepository>();

        // Binds the "AppConfig" section for IOptions<AppConfig>. This is separate from the
        // AppConfig instance registered above, which is bound from the root and carries
        // OpenUIOnStartup and TempPath.
        services.Configure<AppConfig>(context.Configuration.GetSection(nameof(AppConfig)));
    }

    private async void OnExit(object sender, ExitEventArgs e)
    {
        if (_host != null)
        {
            // Stops the hosted services before the host and its singletons are disposed.
            await _host.StopAsync();
            _host.Dispose();
            _host = null;
        }
        if (_ownsMutex)
        {
            _mutex?.ReleaseMutex();
        }
    }

    private void OnDispatcherUnhandledException(object sender, DispatcherUnhandledExceptionEventArgs e)
    {
    }

    private bool IsProgrammLicensed(StartupEventArgs e)
    {
        foreach (string arg in e.Args)
        {
            if (arg.StartsWith("--licensed="))
            {
                // Every matching argument contains '=', so index 1 always exists. For example,
                // "--licensed=true=x" splits to ["--licensed","true","x"] and still passes.
                var splittedValue = arg.Split('=').ToList();
                if (splittedValue[1] == "true")
                {
                    return true;
                }
            }
        }

        return false;
    }
    /// <summary>
    /// Uses the same parsing as the license check, for "--killAndReign=true".
    /// </summary>
    private bool KeepThisInstance(StartupEventArgs e)
    {
        foreach (string arg in e.Args)
        {
            if (arg.StartsWith("--killAndReign="))
            {
                var splittedValue = arg.Split('=').ToList();
                if (splittedValue[1] == "true")
                {
                    return true;
                }
            }
        }

        return false;
    }

    /// <summary>
    /// Uses the same parsing as the license check, for "--openUI=true".
    /// </summary>
    private bool GetOpenUIOnStart(StartupEventArgs e)
    {
        foreach (string arg in e.Args)
        {
            if (arg.StartsWith("--openUI="))
            {
                var splittedValue = arg.Split('=').ToList();
                if (splittedValue[1] == "true")
                {
                    return true;
                }
            }
        }

        return false;
    }

    private bool HandleInstanceLifecycle(StartupEventArgs e)
    {
        var appname = "WinMailPro";
        var instances = GetAllRunningInstances(appname);
        // With exactly two processes and no "--killAndReign=true", the method returns false so
        // that the caller can defer to the running instance. With two processes and the flag, or
        // with three or more processes, the other processes are killed and the method returns
        // true. With a single process it returns true at once.
        if (instances.Length > 1)
        {
            // there are two instances 1. the caller, 2. the existin / already running instance
            if (instances.Length == 2 && !KeepThisInstance(e))
            {
                // keep the old one;
                return false;
            }

            EnforceCurrentInstance(appname);
        }

        return true;
    }
}
