/*
 * Starts a WPF app on a generic host. Configuration comes from command-line args plus an ini file
 * whose folder is itself given in configuration. Services for the database, the DMS interface and
 * user settings are then registered from the ini's SQL credentials. After the host starts, the
 * main window gets a view model from the container, and whether that view model ended Done sets
 * the exit code applied in OnExit.
 */
using System.Windows;
using Calvario.Configuration;
using Calvario.Configuration.Contract;
using DokUploadTool.Data.Models.VelvelorGlobal;
using DokUploadTool.Data.Repositories.VelvelorGlobal;
using DokUploadTool.Settings;
using DokUploadTool.ViewModels;
using DokUploadTool.Views;
using Dokumentenmanagement.API;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.Configuration.Ini;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;
using Syncfusion.Licensing;

namespace DokUploadTool;

public partial class App
{
    /// <summary>
    /// Created in OnStartup, then stopped and disposed in OnExit.
    /// </summary>
    private IHost? _host;
    /// <summary>
    /// Set when the main window closes: 1 if the view model finished an upload or removal,
    /// otherwise 0.
    /// </summary>
    private int _exitCode;

    public App()
    {
        SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY");
    }

    protected override async void OnStartup(StartupEventArgs e)
    {
        _host = Host.CreateDefaultBuilder(e.Args)
            .ConfigureAppConfiguration(c =>
            {
                // A provisional build reads VelvelorServerPath from the sources added so far
                // (including command-line args), so the ini file depends on it. AddIniFile is not
                // optional: a missing file fails startup.
                var myIniConfigFile = c.Build()["VelvelorServerPath"] + @"\calsavex.ini";
                c.AddIniFile(myIniConfigFile);
            })
            .ConfigureServices(ConfigureServices)
            .Build();

        await _host.StartAsync();

        var mainWindow = new MainWindow();
        // Registered as transient, so its constructor runs now and loads the employee list. A null
        // result leaves the window without a data context and the exit code at 0.
        var vm = _host.Services.GetService<MainWindowViewModel>();
        mainWindow.DataContext = vm;
        mainWindow.Closed += (_, _) => _exitCode = vm?.Done == true ? 1 : 0;
        mainWindow.Show();
    }

    private void ConfigureServices(HostBuilderContext context, IServiceCollection services)
    {
        var cmdLineArgs = new CmdLineArgs();
        // Binds top-level configuration keys, including command-line args such as FirmenNr=5, onto
        // the properties by name.
        context.Configuration.Bind(cmdLineArgs);
        services.AddSingleton(cmdLineArgs);
        services.AddSingleton<CalsavexIni>();

        // DokumentGuids is split on '|' without trimming, e.g. "g1|g2" gives two GUIDs.
        var appConfig = new AppConfig()
        {
            FirmenNr = cmdLineArgs.FirmenNr,
            DokumentGUIDs = cmdLineArgs.DokumentGuids.Split('|').ToList(),
            AppMode = cmdLineArgs.AppMode
        };
        services.AddSingleton(appConfig);

        // The connection string is built for each created context from the ini's server, user and
        // password, always against the Velvelor database.
        services.AddDbContextFactory<DbContextVelvelorGlobal>((sp, options) =>
        {
            var calsavexIni = sp.GetService<CalsavexIni>();
            // Missing ini keys become empty strings via CalsavexIni, giving an empty server rather
            // than a null.
            var velvelorSqlServerConnectionString = $"Server={calsavexIni?.SqlServer};User ID={calsavexIni?.SqlUser};Password={calsavexIni?.SqlPasswort};TrustServerCertificate=True;Database=Velvelor;";
            options.UseSqlServer(velvelorSqlServerConnectionString);
        });

        // Created on first resolve. An Init that leaves LastError set makes that resolve throw,
        // with the error text appended to the message.
        services.AddSingleton<IDokumentenmanagement>(sp =>
        {
            var dms = DokumentenmanagementFactory.Create();
            var calsavexIni = sp.GetService<CalsavexIni>();
            dms.Init(calsavexIni?.SqlServer, calsavexIni?.SqlUser, calsavexIni?.SqlPasswort, "DokUploadTool", 0, "DokUploadTool");
            if (!string.IsNullOrEmpty(dms.LastError))
                throw new Exception("Die Schnittstelle zu WinArchivDMS konnte nicht initialisiert werden." + dms.LastError);
            return dms;
        });

        // User-scoped settings tied to the company database numbered by FirmenNr; the view model
        // reads CodexAppProAlleMitarbeiterAuswaehlen from them.
        services.AddSingleton<ISettings>(sp =>
        {
            var calsavexIni = sp.GetService<CalsavexIni>();
            var dbConnectionSettings = new UserDbSettings(new DbConnectionSettings()
                {
                    Server = calsavexIni?.SqlServer,
                    UserId = calsavexIni?.SqlUser,
                    Password = calsavexIni?.SqlPasswort,
                    DbProvider = DbProvider.SqlClient,
                    DbNo = cmdLineArgs.FirmenNr
                },
                0,
                SettingsDb.CodexAppPro,
                UserScope.UserBase);
            return dbConnectionSettings;
        });

        //Repository
        services.AddTransient<MitarbeiterRepository>();

        services.AddTransient<MainWindowViewModel>();
    }

    protected override async void OnExit(ExitEventArgs e)
    {
        // Set before the await, so the code is in place before OnExit returns while stopping the
        // host continues asynchronously.
        e.ApplicationExitCode = _exitCode;
        if (_host is not null)
        {
            using (_host)
            {
                await _host.StopAsync();
            }
        }
    }
}
