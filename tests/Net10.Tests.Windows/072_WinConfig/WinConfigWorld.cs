/*
 * Builds the shared environment for WinConfig tests: two SQL Server databases from the base class,
 * a licence HTTP server on a free local port, a BauApp data service process fed a JSON file, and a
 * script at the sync console's path that logs its arguments and exits with a chosen code. The two
 * service URLs are written as global settings before the provider is built. The client
 * configuration singletons read them back through the keyed Default settings on first resolution.
 * Once the provider exists, customer 4711 and company 1 are seeded through the repositories.
 * Dispose shuts the parts down, with the base databases last.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using BauAppServices.Client;
using BauAppServices.Client.Contract;
using Calvario.AdminServiceClient;
using Calvario.AdminServiceClient.Contract;
using Calvario.Configuration;
using Calvario.Configuration.Contract;
using Common.VB.Classes;
using Common.VB.Data.Entities;
using CS.Tests.Shared;
using Microsoft.Extensions.DependencyInjection;
using WinConfig.Contracts.Services;
using WinConfig.Core.Contracts.Repositories;
using WinConfig.Core.Contracts.Services;
using WinConfig.Core.Services;
using WinConfig.Models;
using WinConfig.Services;
using WinConfig.ViewModels;

namespace Net10.Tests.Windows.Part072
{
    /// <summary>
    /// WinConfig's services as App.ConfigureServices joins them, on the stand-ins: SQL Server (Velvelor, Velvelor001:
    /// customer 4711 in Velvelor_Transmit, company 1), the admin/licence server (stubs/LicenceServer, refuses) and the
    /// BauApp data service (stubs/BauAppServices) found through the settings AdminWebServiceBaseUrl /
    /// DatenWebServiceBaseUrl, and in the launcher's folder a sync console (AbgleichVelvelor.Console.exe) that writes
    /// its command line to aufrufe.txt and ends with the code in the file exitcode.
    /// </summary>
    public class WinConfigWorld : SqlServerStandIn, IDisposable
    {
        /// <summary>
        /// A fixed path under the machine's common application data folder, shared by every test
        /// and by WinConfigTests.RunConsole.
        /// </summary>
        public static readonly string ProgDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), @"Calvario\Client\Velvelor\AbgleichVelvelor.Console");
        public readonly ServiceProvider Services;
        readonly HttpListener _licenceServer;
        readonly Process _bauApp;
        readonly string _bauAppData = Path.GetTempFileName();

        public WinConfigWorld() : base("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql")
        {
            // Binding to port 0 lets the OS pick a free port; the listener stops right away so the
            // licence server can take that port.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var licenceUrl = $"http://127.0.0.1:{((IPEndPoint)listener.LocalEndpoint).Port}/";
            listener.Stop();
            _licenceServer = LicenceServer.Program.Start(licenceUrl);

            // The data is keyed by customer number 4711, matching the transmit row seeded at the
            // end of the constructor.
            File.WriteAllText(_bauAppData, @"{ ""4711"": {
              ""mitarbeiter"": [ { ""recordNr"": 1, ""mitarbeiterGUID"": ""m-1"", ""firmenNr"": 1, ""nummer"": ""104"", ""name1"": ""Huber"", ""status"": 1 } ],
              ""firmen"": [ { ""recordNr"": 1, ""firmenNr"": 1, ""firmenname"": ""Huber Bau GmbH"", ""abgleichCloud"": true } ] } }");
            _bauApp = Process.Start(new ProcessStartInfo("dotnet", $"\"{Path.Combine(RepoRoot, "stubs/BauAppServices/bin/Debug/net10.0/BauAppServices.dll")}\" --port 0 --data \"{_bauAppData}\"")
            { UseShellExecute = false, RedirectStandardOutput = true });
            var bauAppUrl = Regex.Match(_bauApp.StandardOutput.ReadLine() ?? "", @"http://\S+").Value;

            Directory.CreateDirectory(ProgDir);
            var program = Path.Combine(ProgDir, "AbgleichVelvelor.Console.exe");
            // The script appends its arguments as one line to aufrufe.txt beside itself and exits
            // with the number stored in the exitcode file.
            File.WriteAllText(program, "#!/bin/sh\necho \"$@\" >> \"$(dirname \"$0\")/aufrufe.txt\"\nexit $(cat \"$(dirname \"$0\")/exitcode\")\n");
            // Binary 111 101 101 gives the owner read, write and execute, and group and others
            // read and execute.
            File.SetUnixFileMode(program, (UnixFileMode)0b111_101_101);

            var sqlServerSettings = new SqlServerSettings { SqlServer = DataSource, SqlUser = User, SqlPasswort = Password };
            // FirmenNr 1 and these two paths are what the sync console receives as arguments.
            var appConfig = new AppConfig(new PathSettings { VelvelorServerPath = "/srv/velvelor", DokuPath = "/srv/velvelor/Dokumente" }, sqlServerSettings) { FirmenNr = 1 };
            var dbConnSettings = new DbConnectionSettings { Server = DataSource, UserId = User, Password = Password, DbProvider = DbProvider.SqlServer };
            var pasGlobal = new UserDbSettings(dbConnSettings, 0, SettingsDb.Default, UserScope.Default);
            // Written with UserScope.None before the provider is built, so the client
            // configurations can read both URLs back.
            pasGlobal.WriteSetting<string>("AdminWebServiceBaseUrl", licenceUrl, UserScope.None);
            pasGlobal.WriteSetting<string>("DatenWebServiceBaseUrl", bauAppUrl, UserScope.None);

            var services = new ServiceCollection();
            services.AddSingleton(appConfig);
            // The factory reads appConfig.FirmenNr on every resolution, so a changed company
            // number reaches each newly created DataAccess.
            services.AddTransient(sp => new DataAccess
            {
                Server = DataSource, User = User, Password = Password, DBType = DataAccess.EnumDBType.SQLSERVER, FirmenNr = appConfig.FirmenNr, TrustServerCertificate = true,
            });
            // The factory receives the SettingsDb key itself, so the same factory shape serves
            // both the admin-client and the default settings databases.
            services.AddKeyedTransient<ISettings, UserDbSettings>(SettingsDb.AdminClient, (sp, key) => new UserDbSettings(dbConnSettings, 0, (SettingsDb)key, UserScope.Default));
            services.AddKeyedTransient<ISettings, UserDbSettings>(SettingsDb.Default, (sp, key) => new UserDbSettings(dbConnSettings, 0, (SettingsDb)key, UserScope.Default));
            services.AddHttpClient();
            // A singleton: the endpoint is read from settings once, on first resolution, and kept
            // for the provider's lifetime.
            services.AddSingleton(sp => new AdminServiceClientConfiguration { Endpoint = Setting(sp, "AdminWebServiceBaseUrl") });
            services.AddSingleton(sp => new BauAppServicesConfiguration { Endpoint = Setting(sp, "DatenWebServiceBaseUrl") });
            services.AddTransient<Common.VB.Data.Repositories.VelvelorFirmaRepository>();
            services.AddTransient<IVelvelorFirmaRepository, WinConfig.Data.VelvelorFirmaRepository>();
            services.AddTransient<Common.VB.Data.Repositories.VelvelorMitarbeiterRepository>();
            services.AddTransient<IVelvelorMitarbeiterRepository, WinConfig.Data.VelvelorMitarbeiterRepository>();
            services.AddTransient<Common.VB.Data.Repositories.LohnartRepository>();
            services.AddTransient<IVelvelorLohnartRepository, WinConfig.Data.VelvelorLohnartRepository>();
            services.AddTransient<Common.VB.Data.Repositories.XVelvelorGlobalSichtRepository>();
            services.AddTransient<IVelvelorXVelvelorGlobalSichtRepository, WinConfig.Data.VelvelorXVelvelorGlobalSichtRepository>();
            services.AddTransient<Common.VB.Data.Repositories.VelvelorTransmitRepository>();
            services.AddTransient<IVelvelorTransmitRepository, WinConfig.Data.VelvelorTransmitRepository>();
            // A singleton, so every consumer shares one customer state.
            services.AddSingleton<ICustomerService, CustomerService>();
            services.AddTransient<IAdminServiceClient, AdminServiceClient>();
            services.AddTransient<IBauAppServicesClient, BauAppServicesClient>();
            services.AddTransient<IAppRegService, AppRegService>();
            services.AddTransient<IAbgleichService, AbgleichService>();
            services.AddTransient<InitWizardViewModel>();
            services.AddTransient<MitarbeiterCtlViewModel>();
            services.AddTransient<LizenzPageViewModel>();
            services.AddTransient<GeraeteCtlViewModel>();
            services.AddTransient<GeraeteSetViewModel>();
            services.AddTransient<GeraetePageViewModel>();
            services.AddTransient<MandantenPageViewModel>();
            services.AddTransient<CodexImpersonationPageViewModel>();
            Services = services.BuildServiceProvider();

            // Seeded through the repositories after the provider is built; tests expect exactly
            // these rows for customer 4711 and company 1.
            Services.GetRequiredService<IVelvelorTransmitRepository>().Insert(new VelvelorTransmit { Kunde = "4711", GUID = "k-4711" });
            Services.GetRequiredService<IVelvelorFirmaRepository>().Insert(new VelvelorFirma { RecordNr = 1, Firmenname = "Huber Bau GmbH" });
            Services.GetRequiredService<IVelvelorXVelvelorGlobalSichtRepository>().Insert(new XVelvelorGlobalSicht { FirmenNr = 1, Firmenname = "Huber Bau GmbH" });
        }

        private static string Setting(IServiceProvider sp, string key)
        {
            // The value starts as the empty string and is returned as TryReadSetting leaves it;
            // the success result is ignored.
            string value = "";
            sp.GetRequiredKeyedService<ISettings>(SettingsDb.Default).TryReadSetting(key, ref value);
            return value;
        }

        /// <summary>
        /// Transient registrations yield a new instance on each call; an unregistered type throws
        /// InvalidOperationException.
        /// </summary>
        public T Get<T>() where T : notnull => Services.GetRequiredService<T>();

        /// <summary>
        /// Declared with new, and because the class lists IDisposable again, the interface's
        /// Dispose maps to this method; the base Dispose runs last, after everything that uses the
        /// databases.
        /// </summary>
        public new void Dispose()
        {
            Services.Dispose();
            _licenceServer.Close();
            // An InvalidOperationException from Kill is ignored so cleanup continues; waiting up
            // to 5 seconds lets the process end before its data file is deleted.
            try { _bauApp.Kill(); _bauApp.WaitForExit(5000); } catch (InvalidOperationException) { }
            File.Delete(_bauAppData);
            base.Dispose();
        }
    }
}
