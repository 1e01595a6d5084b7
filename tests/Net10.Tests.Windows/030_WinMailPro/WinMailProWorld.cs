/*
 * Sets up one WinMailPro test run. It seeds three SQL Server databases with companies and
 * projects, builds a temporary folder tree that serves as the mail store and holds the per-company
 * Konfig ini files, and registers the application's services against them. Tests stage project
 * folders and messages with MonitorProject and Mail, run detection with RunDetectionCycle, and
 * read a folder back with Subjects. WinMailHostStub answers the "WinMail" named pipe and records
 * each import request, and LogCapture keeps every log message so that waits can poll for a text.
 * Folder entry IDs are paths relative to the store root, so ProjectFolder, Mail and Subjects all
 * resolve them the same way.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Calvario.Configuration;
using Calvario.Configuration.Contract;
using Calvario.OutlookConnector;
using Calvario.OutlookConnector.Contract;
using Calvario.WinMail;
using Calvario.WinMail.Contract;
using CS.Tests.Shared;
using Microsoft.Data.SqlClient;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Logging;
using ServiceWire.NamedPipes;
using WinMailPro.Contracts.Services;
using WinMailPro.Data.Entities.VelvelorGlobal;
using WinMailPro.Data.Repositories.VelvelorGlobal;
using WinMailPro.Models;
using WinMailPro.Service;

namespace Net10.Tests.Windows.Part030
{
    /// <summary>
    /// One run of WinMailPro's services: the SQL Server stand-in (Velvelor with companies 1 and 2; projects 24017,
    /// 24018 in company 1 and 31005 in company 2), an Outlook stand-in store with the mailbox "anna@firma.de" (folders
    /// Posteingang and Projekte/&lt;PrjNr&gt;), the Konfig&lt;NNN&gt;.ini files, and the services registered as
    /// App.ConfigureServices registers them. The DMS side of the "WinMail" pipe is the WinMailHostStub of the fixture.
    /// </summary>
    public sealed class WinMailProWorld : IDisposable
    {
        /// <summary>
        /// Name of the mailbox directory under the store root; every folder entry ID built here
        /// starts with it.
        /// </summary>
        public const string Store = "anna@firma.de";
        /// <summary>
        /// Entry ID of the inbox; it maps to the Posteingang directory that the constructor creates
        /// under the store root.
        /// </summary>
        public const string Inbox = Store + "/Posteingang";

        public SqlServerStandIn Sql { get; }
        public string Folder { get; }
        public ServiceProvider Services { get; }
        public LogCapture Logs { get; } = new LogCapture();

        /// <summary>
        /// perUserCompany2 changes only Konfig002.ini; company 1 always gets 0, so one run can hold
        /// companies with different monitoring scopes.
        /// </summary>
        public WinMailProWorld(bool perUserCompany2 = false)
        {
            // Each argument pairs a database name with its schema script; both company databases
            // use the same script and differ only in the rows inserted below.
            Sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql", "Velvelor002=db/VelvelorFirma.sql");
            // Seeding happens before the service provider exists; companies 1 and 2 go into both
            // the company table and the global view table.
            Exec("Velvelor", "INSERT INTO Velvelor_Firma (RecordNr, Firmenname) VALUES (1, 'Bau GmbH'), (2, 'Dach GmbH'); " +
                             "INSERT INTO XVELVELORGlobal_Sichten (FirmenNr, Firmenname) VALUES (1, 'Bau GmbH'), (2, 'Dach GmbH')");
            Exec("Velvelor001", "INSERT INTO Projek_Vormaske (PrjNr, HNr) VALUES ('24017', 'K1001'), ('24018', 'K1002')");
            Exec("Velvelor002", "INSERT INTO Projek_Vormaske (PrjNr, HNr) VALUES ('31005', 'K2001')");

            // A new GUID in "N" format (32 hex digits, no hyphens) gives each world its own
            // temporary root, so separate runs share no mail or ini files.
            Folder = Path.Combine(Path.GetTempPath(), "winmailpro-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(Folder, "outlook", Store, "Posteingang"));
            Directory.CreateDirectory(Path.Combine(Folder, "Daten"));
            File.WriteAllText(Path.Combine(Folder, "Daten", "Konfig001.ini"), "[WinArchiv]\nMailUeberwachungBenutzerSpez=0\n");
            File.WriteAllText(Path.Combine(Folder, "Daten", "Konfig002.ini"), "[WinArchiv]\nMailUeberwachungBenutzerSpez=" + (perUserCompany2 ? "-1" : "0") + "\n");
            // The environment variable is process-wide: it points the store at this world's root,
            // and a world constructed later in the same process overwrites it.
            Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_STORE", Path.Combine(Folder, "outlook"));
            OutlookHandler.IsOutlookInstalled = true;

            // as App.ConfigureServices (settings from the [Version] section of calsavex.ini)
            var services = new ServiceCollection();
            var sqlServerSettings = new SqlServerSettings { SqlServer = Sql.DataSource, SqlUser = SqlServerStandIn.User, SqlPasswort = SqlServerStandIn.Password };
            services.AddSingleton(sqlServerSettings);
            // The singleton context factory connects to the Velvelor database with the same server
            // and credentials; TrustServerCertificate=True makes the client accept the server's
            // certificate without validating it.
            services.AddDbContextFactory<DBContextVelvelorGlobal>(options => options.UseSqlServer(
                $"Server={sqlServerSettings.SqlServer};User ID={sqlServerSettings.SqlUser};Password={sqlServerSettings.SqlPasswort};TrustServerCertificate=True;Database=Velvelor;"), ServiceLifetime.Singleton);
            var dBConnectionSettings = ConnectionSettings();
            services.AddSingleton(dBConnectionSettings);
            services.AddSingleton<ISettings>(new UserDbSettings(dBConnectionSettings, 0, SettingsDb.CodexSettings, UserScope.User, 0));
            services.AddLogging(b => b.AddProvider(Logs));
            services.AddSingleton<IMailImporter>(new MailImporter());
            services.AddSingleton<IKonfigService>(new KonfigService(Path.Combine(Folder, "Daten")));
            // The handler is transient, so each resolution creates a new instance, unlike the
            // singleton services around it.
            services.AddTransient<IOutlookHandler, OutlookHandler>();
            services.AddSingleton<SettingsService>();
            services.AddSingleton<MiscService>();
            services.AddSingleton<IDBService, DBService>();
            services.AddTransient<IDMSSyncService, DMSSyncService>();
            // A singleton, so each RunDetectionCycle call within one world gets the same detection
            // service instance.
            services.AddSingleton<MailDetectionService>();
            services.AddTransient<WinMailPro.Models.MainPageModel>();
            services.AddTransient<WinMailPro.MainPageViewModel>();
            services.AddTransient<FirmenRepository>();
            Services = services.BuildServiceProvider();
        }

        /// <summary>
        /// Creates new settings on each call from the database's data source and the fixed
        /// credentials; MonitorProject uses them for its own settings writes.
        /// </summary>
        public DbConnectionSettings ConnectionSettings() => new DbConnectionSettings
        {
            Server = Sql.DataSource, UserId = SqlServerStandIn.User, Password = SqlServerStandIn.Password, DbProvider = DbProvider.SqlServer,
        };

        private void Exec(string database, string sql)
        {
            // Each call opens its own connection, which the using declaration disposes; a SQL
            // error surfaces as SqlException and aborts the constructor.
            using var connection = new SqlConnection(Sql.ConnectionString(database) + ";TrustServerCertificate=true");
            connection.Open();
            using var command = new SqlCommand(sql, connection);
            // One command runs the whole batch, so several INSERT statements separated by
            // semicolons execute together.
            command.ExecuteNonQuery();
        }

        /// <summary>The settings that WinArchiv writes when a project gets its mail folder (per company, scope as Konfig says).</summary>
        public void MonitorProject(int firmenNr, string prjNr, bool perUser = false)
        {
            // The directory is created before the setting is written, so the stored ID always
            // names an existing folder.
            string folder = ProjectFolder(prjNr);
            // For prjNr "24017" the key is WinMail_P24017_OutlookFolderID and the value is the
            // store's Projekte/24017 entry ID; perUser switches the write from domain scope to
            // user scope.
            new UserDbSettings(ConnectionSettings(), 0, SettingsDb.SqlServer, UserScope.WindowsDomainName, firmenNr)
                .WriteSetting<string>(firmenNr, $"WinMail_P{prjNr}_OutlookFolderID", folder, perUser ? UserScope.WindowsUserName : UserScope.WindowsDomainName);
        }

        /// <summary>The mail folder of a project in the store; returns its EntryID.</summary>
        public string ProjectFolder(string prjNr)
        {
            // CreateDirectory also creates Projekte when it is missing and does nothing when the
            // folder already exists, so repeated calls are harmless.
            Directory.CreateDirectory(Path.Combine(Folder, "outlook", Store, "Projekte", prjNr));
            return $"{Store}/Projekte/{prjNr}";
        }

        /// <summary>Puts a mail into a folder of the store, received (and sent) the given days ago.</summary>
        public void Mail(string folderEntryId, string subject, double daysAgo)
        {
            // Sent and received times both get this value, in local time to whole seconds; for
            // example, daysAgo 1.5 gives a time 36 hours before now.
            var when = DateTime.Now.AddDays(-daysAgo).ToString("yyyy-MM-ddTHH:mm:ss");
            var dir = Path.Combine(Folder, "outlook", folderEntryId);
            Directory.CreateDirectory(dir);
            // A random file name for each mail keeps mails with equal subjects apart; the item
            // text is a header block, a blank line, then the body.
            File.WriteAllText(Path.Combine(dir, Guid.NewGuid().ToString("N") + ".item"),
                $"MessageClass: IPM.Note\nSubject: {subject}\nSentOn: {when}\nReceivedTime: {when}\nSenderEmailAddress: kunde@example.org\n\nText");
        }

        /// <summary>
        /// Takes each item's first line that begins with "Subject: " and drops those 9 characters;
        /// First throws when an item has no such line, and sorting makes the result independent of
        /// file enumeration order.
        /// </summary>
        public List<string> Subjects(string folderEntryId) =>
            Directory.GetFiles(Path.Combine(Folder, "outlook", folderEntryId), "*.item")
                .Select(f => File.ReadAllLines(f).First(l => l.StartsWith("Subject: ")).Substring(9)).OrderBy(s => s).ToList();

        /// <summary>Builds the detection service as the main page does; its loop runs one cycle (stopped at once) and this waits for the cycle's detection.</summary>
        public async Task<MailDetectionService> RunDetectionCycle()
        {
            var service = Services.GetRequiredService<MailDetectionService>();
            service.EmailDetectionRunning = false;
            // Waits up to 60 seconds and throws TimeoutException otherwise; Logs is never cleared,
            // so a message from an earlier cycle in the same world ends the wait at once.
            await Logs.WaitFor("Time taken to save emails in DMS");
            return service;
        }

        public void Dispose()
        {
            Services.Dispose();
            Sql.Dispose();
            // An IOException from the recursive delete is ignored, so disposal does not fail a
            // test over a leftover folder.
            try { Directory.Delete(Folder, true); } catch (IOException) { }
        }
    }

    /// <summary>The server side of the "WinMail" pipe (128 WinMailHost does the real import): records each call and answers with Answer.</summary>
    public class WinMailHostStub : IMailImporter, IDisposable
    {
        private readonly NpHost _host;
        /// <summary>
        /// A concurrent queue, because requests arrive on pipe threads while the test reads;
        /// entries keep the four arguments in arrival order.
        /// </summary>
        public ConcurrentQueue<(int FirmenNr, string AdrNr, string PrjRepNr, bool BenutzerSpez)> Calls { get; } = new();
        /// <summary>
        /// Receives the project argument of each request; by default every project gets Success,
        /// and a test can replace it to fail chosen projects.
        /// </summary>
        public Func<string, MailImportResult> Answer { get; set; } = _ => new MailImportResult { ErrorCode = EnumErrorCode.Success };

        public WinMailHostStub()
        {
            _host = new NpHost("WinMail");
            _host.AddService<IMailImporter>(this);
            _host.Open();
        }

        public MailImportResult Start(int pintFirmenNr, string pstrAdrNr, string pstrPrjRepNr, bool pbolMailUeberwachungBenutzerSpez)
        {
            // The request is recorded before Answer runs, so it appears in Calls even when a
            // replaced Answer throws.
            Calls.Enqueue((pintFirmenNr, pstrAdrNr, pstrPrjRepNr, pbolMailUeberwachungBenutzerSpez));
            return Answer(pstrPrjRepNr);
        }

        /// <summary>
        /// Delegates to Start, so the async path records and answers exactly as the synchronous one
        /// does, and the returned task is already complete.
        /// </summary>
        public Task<MailImportResult> StartAsync(int pintFirmenNr, string pstrAdrNr, string pstrPrjRepNr, bool pbolMailUeberwachungBenutzerSpez) =>
            Task.FromResult(Start(pintFirmenNr, pstrAdrNr, pstrPrjRepNr, pbolMailUeberwachungBenutzerSpez));

        public void Dispose() => _host.Dispose();
    }

    /// <summary>Logger provider that keeps the messages of one run.</summary>
    public class LogCapture : ILoggerProvider
    {
        public ConcurrentQueue<string> Messages { get; } = new();

        /// <summary>
        /// The category name is ignored, so every logger writes into the same owner queue.
        /// </summary>
        public ILogger CreateLogger(string categoryName) => new Logger(this);

        public async Task WaitFor(string text, int seconds = 60)
        {
            // Polls every 100 ms, so the default 60 seconds give 600 checks; the check after the
            // loop throws with every captured message, showing what was logged instead.
            for (int i = 0; i < seconds * 10 && !Messages.Any(m => m.Contains(text)); i++) await Task.Delay(100);
            if (!Messages.Any(m => m.Contains(text))) throw new TimeoutException($"No log line with '{text}'. Log:\n" + string.Join("\n", Messages));
        }

        public void Dispose() { }

        private class Logger(LogCapture owner) : ILogger
        {
            public IDisposable BeginScope<TState>(TState state) => null;
            /// <summary>
            /// Every level is enabled, so debug and trace messages are captured too.
            /// </summary>
            public bool IsEnabled(LogLevel logLevel) => true;
            /// <summary>
            /// Only the formatted text is kept; level, event ID and the exception object are lost
            /// unless the formatter puts them into the text.
            /// </summary>
            public void Log<TState>(LogLevel logLevel, EventId eventId, TState state, Exception exception, Func<TState, Exception, string> formatter) =>
                owner.Messages.Enqueue(formatter(state, exception));
        }
    }
}
