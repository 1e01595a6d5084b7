/*
 * Builds and runs a generic host for the WPF application: configuration comes from the command
 * line and from an ini file whose folder is itself read from that configuration. ConfigureServices
 * binds this configuration into settings objects and registers them as singletons. Whether a SQL
 * server name is present decides both the DataAccess database type and the provider for the keyed
 * ISettings stores. Those stores in turn supply the two web-service endpoints when the endpoint
 * configurations are first resolved. OnStartup builds and starts the host, OnExit stops and
 * disposes it, and GetService works only while the host exists.
 */
using System;
using System.ComponentModel.Design;
using System.Configuration;
using System.IO;
using System.Windows;
using WinConfig.Core.Contracts.Services;
using WinConfig.Contracts.Services;
using WinConfig.Models;
using WinConfig.Services;
using WinConfig.ViewModels;
using WinConfig.Core.Services;
using WinConfig.Core.Contracts.Repositories;
using WinConfig.Core.Models;
using WinConfig.Contracts.Views;
using WinConfig.Views;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Hosting;
using System.Windows.Threading;
using System.Reflection;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.Options;
using System.ComponentModel.DataAnnotations;
using Syncfusion.Licensing;
using Common.VB.Classes;
using Common.VB.Data.Repositories;
using Calvario.AdminServiceClient;
using Calvario.AdminServiceClient.Contract;
using Calvario.Configuration;
using Calvario.Configuration.Contract;
using BauAppServices.Client;
using BauAppServices.Client.Contract;
using WinConfig.Data;

namespace WinConfig
{
    // For more information about application lifetime events see https://docs.microsoft.com/dotnet/framework/wpf/app-development/application-management-overview
    public partial class App : Application
    {
        private const string DebugZentralServerBaseIP = "https://admin-test.portal.example:2256/";
        private const string ZentralServerBaseIP = "https://admin-production.portal.example:2256/";
        private const string DebugDatenServerBaseIP = "https://daten-test.portal.example:2257/";
        private const string DatenServerBaseIP = "https://daten-production.portal.example:2257/";
        /// <summary>
        /// Null until OnStartup builds the host successfully, and set back to null in OnExit.
        /// </summary>
        private IHost _host;

        /// <summary>
        /// Returns null when the type is not registered; throws if called before the host is built
        /// or after exit, because _host is null then.
        /// </summary>
        public T GetService<T>()
            where T : class
            => _host.Services.GetService(typeof(T)) as T;

        /// <summary>
        /// A failure while building the host ends the process with exit code 1. StartAsync is
        /// outside the try, so failures in hosted services are not handled here.
        /// </summary>
        private async void OnStartup(object sender, StartupEventArgs e)
        {
            SyncfusionLicenseProvider.RegisterLicense("YOUR_SYNCFUSION_LICENSE_KEY");

            // Configuration paths resolve against the folder of the entry assembly, not the
            // working directory.
            var appLocation = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location);
            try
            {
                // The sources added below come after the default builder's own sources, so for a
                // key present in both they take precedence.
                _host = Host.CreateDefaultBuilder(e.Args)
                .ConfigureAppConfiguration(c =>
                {
                    c.SetBasePath(appLocation);
                    // Command-line values are added first so that VelvelorServerPath can be read
                    // from them before the ini file path is known.
                    c.AddCommandLine(e.Args);

                    // Building mid-configuration is needed to read VelvelorServerPath early; if it
                    // is absent the path becomes just "\calsavex.ini".
                    var iniFilePath = c.Build()["VelvelorServerPath"] + "\\calsavex.ini";
                    // The ini file comes after the command line, so for a key present in both the
                    // ini value wins. The file is not optional, so a missing file makes Build
                    // throw and leads to the error box below.
                    c.AddIniFile(iniFilePath);
                })
                .ConfigureServices(ConfigureServices)
                .Build();
            }
            catch (Exception ex)
            {
                // When there is no inner exception, the last line of the message is empty.
                MessageBox.Show(
                    $"Fehler beim Initialisieren von WinConfig\n\n{ex.Message}\n\n{ex.InnerException?.Message}",
                    "WinConfig - Fehler",
                    MessageBoxButton.OK,
                    MessageBoxImage.Error);
                Environment.Exit(1);
                return;
            }
            
            // This also starts ApplicationHostService, which is registered as a hosted service in
            // ConfigureServices.
            await _host.StartAsync();
        }

        private void ConfigureServices(HostBuilderContext context, IServiceCollection services)
        {
            // Runs when the host starts in OnStartup, after every registration below has been
            // made.
            services.AddHostedService<ApplicationHostService>();
            
            var cmdLineArgs = new CmdLineArgs();
            // Binds top-level keys such as VelvelorServerPath and FirmenNr from all configuration
            // sources, command line included.
            context.Configuration.Bind(cmdLineArgs);
            
            CalsavexIniSectionVersion sectionVersion = new CalsavexIniSectionVersion();
            // The "Version" section of calsavex.ini supplies the SQL connection values and the
            // document path.
            context.Configuration.GetSection("Version").Bind(sectionVersion);

            // Only the three connection values are copied. The document path from the same section
            // goes into PathSettings below.
            SqlServerSettings sqlServerSettings = new SqlServerSettings()
            {
                SqlServer = sectionVersion.SqlServer,
                SqlUser = sectionVersion.SqlUser,
                SqlPasswort = sectionVersion.SqlPasswort,
            };
            services.AddSingleton<SqlServerSettings>(sqlServerSettings);

            // Example: if VelvelorServerPath is C:\Srv, the default document path is
            // C:\Srv\Dokumente. If the key is missing, the path is just \Dokumente.
            var velvelorServerPath = cmdLineArgs.VelvelorServerPath;
            var defaultDokuPath = velvelorServerPath + "\\Dokumente";
            // Trailing backslashes are trimmed only from a configured SqlDokuPath, so D:\Doku\
            // becomes D:\Doku. The default path is used as built.
            PathSettings pathSettings = new PathSettings()
            {
                DokuPath = (string.IsNullOrEmpty(sectionVersion.SqlDokuPath) ? defaultDokuPath : sectionVersion.SqlDokuPath.TrimEnd('\\')),
                VelvelorServerPath = velvelorServerPath
            };
            services.AddSingleton<PathSettings>(pathSettings);

            // AppConfig holds the same settings instances that are registered as singletons, so
            // all consumers see the same objects.
            var appConfig = new AppConfig(pathSettings, sqlServerSettings)
            {
                FirmenNr = cmdLineArgs.FirmenNr,
            };
            services.AddSingleton<AppConfig>(appConfig);

            // An empty or missing SqlServer selects JETENGINE; any non-empty value selects
            // SQLSERVER.
            var dBType = !string.IsNullOrEmpty(sqlServerSettings.SqlServer) ? DataAccess.EnumDBType.SQLSERVER : DataAccess.EnumDBType.JETENGINE;
            // The lambda captures the settings objects, so every DataAccess created by it gets the
            // same server, credentials, database type and FirmenNr. TrustServerCertificate is set
            // to true for each instance.
            Func<DataAccess> daFactory = () =>
                new DataAccess()
                {
                    Server = sqlServerSettings.SqlServer,
                    User = sqlServerSettings.SqlUser,
                    Password = sqlServerSettings.SqlPasswort,
                    DBType = dBType,
                    FirmenNr = appConfig.FirmenNr,
                    TrustServerCertificate = true,
                };
            // Transient: each resolution calls the factory and yields a new DataAccess.
            services.AddTransient(sp =>
                    daFactory());

            // The same test as for dBType: OleDb when no SQL server is configured.
            var dbProvider = !string.IsNullOrEmpty(sqlServerSettings.SqlServer) ? DbProvider.SqlServer : DbProvider.OleDb;
            
            DbConnectionSettings dbConnSettings = new DbConnectionSettings()
            {
                Server = sqlServerSettings.SqlServer,
                UserId = sqlServerSettings.SqlUser,
                Password = sqlServerSettings.SqlPasswort,
                DbProvider = dbProvider,
            };

            // Only the SettingsDb key varies between stores; the connection settings, 0 and
            // UserScope.Default are the same for both.
            Func<SettingsDb, UserDbSettings> settingsFactory = key =>
                new UserDbSettings(dbConnSettings, 0, key, UserScope.Default);

            // Both keys share one factory. The service key arrives as object and is cast back, so
            // each registration builds a store for its own key.
            services.AddKeyedTransient<ISettings, UserDbSettings>(SettingsDb.AdminClient, (sp, key) => settingsFactory.Invoke((SettingsDb)key));
            services.AddKeyedTransient<ISettings, UserDbSettings>(SettingsDb.Default, (sp, key) => settingsFactory.Invoke((SettingsDb)key));

            // Registers the HttpClient factory infrastructure.
            services.AddHttpClient();

            // As a singleton factory this runs once, on first resolution, so a later change to the
            // setting takes effect only after a restart.
            services.AddSingleton<AdminServiceClientConfiguration>(sp =>
            {
                var settings = sp.GetKeyedService<ISettings>(SettingsDb.Default);

                string adminWebServiceBaseUrl = "";
                // The value starts out empty, so a read that finds no setting leaves it empty and
                // the fallback below is used.
                settings.TryReadSetting("AdminWebServiceBaseUrl", ref adminWebServiceBaseUrl);

                if (string.IsNullOrEmpty(adminWebServiceBaseUrl))
                {
                    adminWebServiceBaseUrl = ZentralServerBaseIP;
                }

                return new AdminServiceClientConfiguration
                {
                    Endpoint = adminWebServiceBaseUrl,
                };
            });

            // Same pattern as the admin endpoint, reading DatenWebServiceBaseUrl and falling back
            // to the data server constant.
            services.AddSingleton<BauAppServicesConfiguration>(sp =>
            {
                var settings = sp.GetKeyedService<ISettings>(SettingsDb.Default);

                string datenWebServiceBaseUrl = "";
                settings.TryReadSetting("DatenWebServiceBaseUrl", ref datenWebServiceBaseUrl);

                if (string.IsNullOrEmpty(datenWebServiceBaseUrl))
                {
                    datenWebServiceBaseUrl = DatenServerBaseIP;
                }

                return new BauAppServicesConfiguration
                {
                    Endpoint = datenWebServiceBaseUrl,
                };
            });

            // Fully qualified names are needed because both Common.VB.Data.Repositories and
            // WinConfig.Data are imported and contain classes with these names. The concrete
            // Common.VB types are registered under their own type, while the interfaces map to the
            // WinConfig.Data classes.
            services.AddTransient<Common.VB.Data.Repositories.VelvelorFirmaRepository>();
            services.AddTransient<IVelvelorFirmaRepository, WinConfig.Data.VelvelorFirmaRepository>();
            services.AddTransient<Common.VB.Data.Repositories.VelvelorMitarbeiterRepository>();
            services.AddTransient<IVelvelorMitarbeiterRepository, WinConfig.Data.VelvelorMitarbeiterRepository>();
            services.AddTransient<Common.VB.Data.Repositories.LohnartRepository>();
            services.AddTransient<IVelvelorLohnartRepository, VelvelorLohnartRepository>();
            services.AddTransient<Common.VB.Data.Repositories.XVelvelorGlobalSichtRepository>();
            services.AddTransient<IVelvelorXVelvelorGlobalSichtRepository, VelvelorXVelvelorGlobalSichtRepository>();
            services.AddTransient<Common.VB.Data.Repositories.VelvelorTransmitRepository>();
            services.AddTransient<IVelvelorTransmitRepository, WinConfig.Data.VelvelorTransmitRepository>();

            // Singletons: one shared instance for the whole lifetime of the host.
            services.AddSingleton<ISampleDataService, SampleDataService>();
            services.AddSingleton<IPageService, PageService>();
            services.AddSingleton<INavigationService, NavigationService>();
            services.AddSingleton<ICustomerService, CustomerService>();

            // Transient: each consumer gets its own client instance.
            services.AddTransient<IAdminServiceClient, AdminServiceClient>();
            services.AddTransient<IBauAppServicesClient, BauAppServicesClient>();
            services.AddTransient<IAppRegService, AppRegService>();
            services.AddTransient<IAbgleichService, AbgleichService>();

            // Views and ViewModels
            services.AddTransient<IShellWindow, ShellWindow>();

            // Views and view models are transient, so each resolution creates a new page and a new
            // view model with fresh state.
            services.AddTransient<ShellViewModel>();
            services.AddTransient<MitarbeiterCtlViewModel>();
            services.AddTransient<AppRegCtlViewModel>();

            services.AddTransient<MitarbeiterPageViewModel>();
            services.AddTransient<MitarbeiterPage>();

            services.AddTransient<GeraeteCtlViewModel>();
            services.AddTransient<GeraeteSetViewModel>();

            services.AddTransient<LizenzPageViewModel>();
            services.AddTransient<LizenzPage>();

            services.AddTransient<GeraetePageViewModel>();
            services.AddTransient<GeraetePage>();
            
            services.AddTransient<ListDetailsViewModel>();
            services.AddTransient<ListDetailsPage>();

            services.AddTransient<VelvelorPageViewModel>();
            services.AddTransient<VelvelorPage>();

            services.AddTransient<MandantenPageViewModel>();
            services.AddTransient<MandantenPage>();

            services.AddTransient<InitWizardViewModel>();
            services.AddTransient<InitWizard>();

            services.AddTransient<OPPageViewModel>();
            services.AddTransient<OPPage>();

            services.AddTransient<WinPlanerPageViewModel>();
            services.AddTransient<WinPlanerPage>();

            services.AddTransient<WinBZPPageViewModel>();
            services.AddTransient<WinBZPPage>();

            services.AddTransient<CodexImpersonationPageViewModel>();
            services.AddTransient<CodexImpersonationPage>();

            services.AddTransient<CodexErrorLogPageViewModel>();
            services.AddTransient<CodexErrorLogPage>();

        }

        /// <summary>
        /// Stops the hosted services before disposing the host. Afterwards GetService can no longer
        /// be used.
        /// </summary>
        private async void OnExit(object sender, ExitEventArgs e)
        {
            await _host.StopAsync();
            _host.Dispose();
            _host = null;
        }

        private void OnDispatcherUnhandledException(object sender, DispatcherUnhandledExceptionEventArgs e)
        {
        }
    }
}
