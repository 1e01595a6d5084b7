/*
 * Entry point of the console tool. It builds the configuration, checks whether this machine and
 * installation may run, takes the run lock and then hands the work to SyncHelper. The exit code is
 * Ok, Error or Abort, where Abort marks a run that did not start because a precondition failed.
 * The finally block relies on the state these steps leave behind: it logs completion only for runs
 * that were not aborted, waits for a key after an error unless told otherwise, and releases the
 * lock only if it was acquired.
 */
using AbgleichVelvelor.Console;
using AbgleichVelvelor.Console.Logic;
using AbgleichVelvelor.Console.Utils;
using AbgleichVelvelor.Shared;
using Calvario.Configuration;
using Medallion.Threading.FileSystem;
using Microsoft.Extensions.Configuration;
using NLog;
using System;
using System.Threading.Tasks;
using AbgleichVelvelor.Data;
using AbgleichVelvelor.Data.ModelVelvelor;
using Calvario.Configuration.Contract;

internal class Program
{
    private static async Task<int> Main(string[] args)
    {
        string assemblyPath = AppContext.BaseDirectory;

        // Use project source code path when running with Visual Studio in local debug mode:
        string? environmentName = Environment.GetEnvironmentVariable("ASPNETCORE_ENVIRONMENT");
        // Only the value "Development", in any letter case, switches configuration loading to the
        // project source folder.
        bool localDebugMode = string.Equals(environmentName, "Development", StringComparison.OrdinalIgnoreCase);
        if (localDebugMode)
        {
            assemblyPath = ProjectSourcePath.Value;
        }

        // Later sources override earlier ones, so keys in appsettings.json and the environment
        // file win over the same keys given on the command line.
        IConfigurationRoot config = new ConfigurationBuilder()
            .SetBasePath(assemblyPath)
            .AddCommandLine(args)
            .AddJsonFile("appsettings.json", optional: true)
            .AddJsonFile($"appsettings.{environmentName}.json", optional: true)
            .Build();

        CmdLineArgs cmdLineArgs = new CmdLineArgs();
        // Bind copies keys onto CmdLineArgs properties by name; keys without a matching property
        // are ignored.
        config.Bind(cmdLineArgs);

        // calsavex.ini is required; a missing file or an empty VelvelorServerPath throws here, before
        // the try block, so no exit code is returned.
        CalsavexIniEntries ini = new CalsavexIniEntries(
            new ConfigurationBuilder()
                .SetBasePath(cmdLineArgs.VelvelorServerPath)
                .AddIniFile("calsavex.ini", optional: false)
                .Build());

        // Makes VelvelorServerPath available to the NLog configuration as a global diagnostics
        // context value.
        GlobalDiagnosticsContext.Set("VelvelorServerPath", cmdLineArgs.VelvelorServerPath);

        NLogLogger logger = new NLogLogger("AbgleichVelvelor.Console");

        ExitCode exitCode = ExitCode.Ok;
        bool syncPermissionGranted = false;
        SyncLockHelper? syncLockHelper = null;

        try
        {
            var sites = ini.AbleichPCs;
            // A missing AbgleichPC key lets every machine run, and an empty list lets none run.
            // Any other list must contain this machine name, compared case-insensitively.
            if (sites != null)
            {
                var mashineName = Environment.MachineName;
                var hasSite = sites.Contains(mashineName, StringComparer.OrdinalIgnoreCase);
                if (!hasSite)
                {
                    if (sites.Count() == 0)
                    {
                        logger.Log("Der Abgleich wurde für alle PCs deaktiviert.", Severity.Debug);
                    }
                    else
                    {
                        logger.Log($"Der Abgleich wurde nur für diese PCs aktiviert: {string.Join(", ", sites)}.\nDer PC {mashineName} zählt nicht hierzu.", Severity.Debug);
                    }
                    exitCode = ExitCode.Abort;
                    return (int)exitCode;
                }
            }

            // An installation that calsavex.ini marks as Mobil ends with Abort before any database
            // or lock work.
            if (ini.GetSQLServerTyp() == SQLServerTyp.Mobil)
            {
                logger.Log("Der Abgleich kann in Velvelor unterwegs nicht ausgeführt werden.", Severity.Info);
                exitCode = ExitCode.Abort;
                return (int)exitCode;
            }

            // Both passwords are written as *** while every other option is logged as given, at
            // Debug level.
            string cmdLineArgsLog = $"Kommandozeilenparameter:\n" +
                $"kundenNummer: \"{cmdLineArgs.KundenNummer}\"\n" +
                $"sqlServer: \"{cmdLineArgs.SqlServer}\"\n" +
                $"sqlUser: \"{cmdLineArgs.SqlUser}\"\n" +
                $"sqlPassword: \"***\"\n" +
                $"firmenNr: \"{cmdLineArgs.FirmenNr}\"\n" +
                $"dokuPath: \"{cmdLineArgs.DokuPath}\"\n" +
                $"kennungServices: \"{cmdLineArgs.KennungServices}\"\n" +
                $"passwordServices: \"***\"\n" +
                $"closeConsoleOnError: \"{cmdLineArgs.CloseConsoleOnError}\"\n" +
                $"performDbUpdate: \"{cmdLineArgs.PerformDbUpdate}\"\n" +
                $"performAbgleich: \"{cmdLineArgs.PerformAbgleich}\"\n" +
                $"performWebSync: \"{cmdLineArgs.PerformWebSync}\"\n" +
                $"clientChangeTracking: \"{cmdLineArgs.ClientChangeTracking}\"\n" +
                $"updateUntrackedRows: \"{cmdLineArgs.UpdateUntrackedRows}\"\n";
            logger.Log(cmdLineArgsLog, Severity.Debug);

            // Beta-Version für zukünftige Synchversion
            var velvelorSyncVersion = ini.GetBetaSyncVersion();
            // A valid Beta:SyncVersion in calsavex.ini replaces the sync version delegate for the rest
            // of the process.
            if (velvelorSyncVersion != null)
            {
                SetupVersion.Velvelor = () => velvelorSyncVersion.Value;
                logger.Log($"Beta-SyncVersion aus calsavex.ini: v{SetupVersion.Velvelor()}", Severity.Info);
            }

            // Verbindungsdaten
            DbConnectionSettings cloudConnection = new()
            {
                DbProvider = DbProvider.SQLServer,
                Server = cmdLineArgs.SqlServer,
                UserId = cmdLineArgs.SqlUser,
                Password = cmdLineArgs.SqlPassword,
            };
            // Both settings objects share the cloud connection, id 0 and global scope; they differ
            // only in the settings database.
            UserDbSettings pasGlobalSettings = new(cloudConnection, 0, SettingsDb.SettingsPAS, UserScope.Global);
            UserDbSettings velvelorGlobalSettings = new(cloudConnection, 0, SettingsDb.SettingsVelvelor, UserScope.Global);

            // Sperren verwalten
            var synProviderShare = new FileDistributedSynchronizationProvider(
                new System.IO.DirectoryInfo(cmdLineArgs.VelvelorServerPath + @"\PhotoAppSynchro\Sperrdateien"));

            // The lock files live under VelvelorServerPath, so all processes using that path
            // compete for the same lock.
            syncLockHelper = new SyncLockHelper(logger, synProviderShare, velvelorGlobalSettings);
            // False either when the next start time is not reached or when another process holds
            // the lock; both cases log the same message and end with Abort.
            syncPermissionGranted = syncLockHelper.AquireSyncPermission();
            if (!syncPermissionGranted)
            {
                logger.Log("Der Abgleich wird bereits von einem anderen Programm ausgeführt.", Severity.Debug);
                exitCode = ExitCode.Abort;
                return (int)exitCode;
            }
            // The next start time is written right after the lock is granted and before the sync,
            // so it is set whether or not the sync succeeds.
            syncLockHelper.WriteNextSyncStartTime();

            SyncHelper syncHelper = new(logger, config, cmdLineArgs, pasGlobalSettings, velvelorGlobalSettings);
            var success = await syncHelper.RunSyncAsync();
            exitCode = success ? ExitCode.Ok : ExitCode.Error;
        }
        catch (Exception ex)
        {
            logger.Log(ex, "Es ist ein unerwarteter Fehler aufgetreten");
            exitCode = ExitCode.Error;
        }
        finally
        {
            if (exitCode != ExitCode.Abort)
            {
                logger.Log("Fertig!", Severity.Info);
            }
            // After an error the console waits for a key unless CloseConsoleOnError is set.
            if (exitCode == ExitCode.Error && !cmdLineArgs.CloseConsoleOnError)
            {
                Console.WriteLine();
                Console.WriteLine("Zum Beenden beliebige Taste drücken...");
                Console.ReadKey();
            }
            // syncPermissionGranted is true only after a successful acquire, so an aborted run
            // never releases a lock it did not take.
            if (syncPermissionGranted)
            {
                syncLockHelper?.ResetSyncPermission();
            }
        }
        return (int)exitCode;
    }
}
