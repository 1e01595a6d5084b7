/*
 * Checks that the launcher service starts the sync console program only once the next-start time
 * in the global settings has passed. The LauncherHost fixture creates the global database and
 * places an executable script, named as the console program, in the folder the launcher uses. The
 * script records each command line in aufrufe.txt. Each test writes the next start through
 * UserDbSettings, starts a LauncherService with a ListLogger, and then polls the recording file or
 * the log. Each test uses its own customer number, so its lines in the shared recording file can
 * be told apart.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using Calvario.AbgleichLauncher;
using Calvario.AbgleichLauncher.Contract;
using Calvario.Configuration;
using Calvario.Configuration.Contract;
using CS.Tests.Shared;
using Microsoft.Extensions.Logging;
using Xunit;

namespace Net10.Tests.Part133
{
    /// <summary>
    /// The global database on the SQL Server stand-in, and in the folder where the launcher looks for
    /// AbgleichVelvelor.Console.exe (derived as AbgleichService.RunAbgleich derives it) a program that writes its
    /// command line to aufrufe.txt and runs as long as the test run.
    /// </summary>
    public class LauncherHost : SqlServerStandIn
    {
        /// <summary>
        /// A fixed folder under the common application data directory, shared by this fixture and
        /// the launcher.
        /// </summary>
        public static readonly string ProgDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), @"Calvario\Client\Velvelor\AbgleichVelvelor.Console");
        public static readonly string Aufrufe = Path.Combine(ProgDir, "aufrufe.txt");

        public LauncherHost() : base("Velvelor=db/Velvelor.sql")
        {
            Directory.CreateDirectory(ProgDir);
            // Removes recordings from earlier runs once per fixture, before any test starts.
            File.Delete(Aufrufe);
            var program = Path.Combine(ProgDir, "AbgleichVelvelor.Console.exe");
            // The script appends its arguments as one line, then checks every second whether its
            // parent process still lives and exits with 1 once it is gone.
            File.WriteAllText(program, "#!/bin/sh\necho \"$@\" >> \"$(dirname \"$0\")/aufrufe.txt\"\nwhile kill -0 $PPID 2>/dev/null; do sleep 1; done\nexit 1\n");
            // Mode 755: read, write and execute for the owner, read and execute for group and
            // others, so the script can be started.
            File.SetUnixFileMode(program, (UnixFileMode)0b111_101_101);
        }
    }

    /// <summary>Keeps what the launcher logs.</summary>
    class ListLogger : ILogger
    {
        /// <summary>
        /// The list also serves as the lock object, because WaitFor and Log may run on different
        /// threads.
        /// </summary>
        public readonly List<string> Lines = new List<string>();
        public IDisposable BeginScope<TState>(TState state) => null;
        public bool IsEnabled(LogLevel logLevel) => true;
        public void Log<TState>(LogLevel logLevel, EventId eventId, TState state, Exception exception, Func<TState, Exception, string> formatter)
        {
            // The exception message is appended right after the formatted text and adds nothing
            // when the exception is null.
            lock (Lines) Lines.Add(formatter(state, exception) + exception?.Message);
        }
        /// <summary>
        /// Polls for up to 30000 ms and returns whether any logged line contains the text.
        /// </summary>
        public bool WaitFor(string text) => SpinWait.SpinUntil(() => { lock (Lines) return Lines.Any(l => l.Contains(text)); }, 30000);
    }

    public class AbgleichLauncherTests : IClassFixture<LauncherHost>
    {
        private readonly LauncherHost _sql;

        public AbgleichLauncherTests(LauncherHost sql) => _sql = sql;

        // The sync console (048) writes the next start time into the Velvelor global settings.
        private void NaechsterAbgleich(DateTime next) =>
            new UserDbSettings(new DbConnectionSettings { DbProvider = DbProvider.SqlServer, Server = _sql.DataSource, UserId = SqlServerStandIn.User, Password = SqlServerStandIn.Password },
                0, SettingsDb.SettingsVelvelor, UserScope.Global).WriteSetting("AbgleichVelvelor", "NaechsterAbgleich", next, UserScope.Global);

        // What 122's Abgleich.StartAbgleich does with the program's settings.
        private ListLogger StartAbgleich(string kundeNr)
        {
            // Only PerformAbgleich is enabled; the service account and password are left unset.
            var settings = new LauncherSettings
            {
                CalvarioKundenNr = kundeNr,
                FirmenNr = 0,
                SqlServer = _sql.DataSource,
                SqlUser = SqlServerStandIn.User,
                SqlPassword = SqlServerStandIn.Password,
                VelvelorServerPath = "/srv/velvelor",
                DokuPath = "/srv/doku",
                ShowConsole = false,
                PerformDbUpdate = false,
                PerformAbgleich = true,
                PerformWebSync = false,
            };
            var logger = new ListLogger();
            // Results are polled with a timeout after Start instead of being checked right away.
            new LauncherService(logger, settings).Start();
            return logger;
        }

        private string[] Aufrufe(string kundeNr) =>
            File.Exists(LauncherHost.Aufrufe) ? File.ReadAllLines(LauncherHost.Aufrufe).Where(l => l.StartsWith($"--KundenNummer={kundeNr} ")).ToArray() : new string[0];

        [Fact]
        public void StartTimeReached_StartsTheSyncProgramWithTheSettings()
        {
            // One minute in the past, so the start time is already due when the launcher checks
            // it.
            NaechsterAbgleich(DateTime.Now.AddMinutes(-1));

            var log = StartAbgleich("4711");

            Assert.True(SpinWait.SpinUntil(() => Aufrufe("4711").Length > 0, 30000), string.Join("\n", log.Lines));
            // Assert.Single shows the program was started exactly once. The unset service account
            // and password appear as empty arguments.
            Assert.Equal($"--KundenNummer=4711 --SqlServer={_sql.DataSource} --SqlUser=sa --SqlPassword=Velvelor!1 --FirmenNr=0 --DokuPath=/srv/doku " +
                "--VelvelorServerPath=/srv/velvelor --PerformDbUpdate=False --PerformAbgleich=True --PerformWebSync=False " +
                "--KennungServices= --PasswordServices= --CloseConsoleOnError=True", Assert.Single(Aufrufe("4711")));
        }

        [Fact]
        public void StartTimeNotReached_StartsNothing()
        {
            // One hour ahead, so the launcher should wait instead of starting the program.
            NaechsterAbgleich(DateTime.Now.AddHours(1));

            var log = StartAbgleich("4712");

            // Waiting for the state change first matters: without it, the empty check could pass
            // before the launcher has made its decision.
            Assert.True(log.WaitFor("neuer Zustand: WaitUntilSyncStart"), string.Join("\n", log.Lines));
            Assert.Empty(Aufrufe("4712"));
        }
    }
}
