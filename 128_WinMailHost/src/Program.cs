/*
 * Starts a single-instance console host that reads database and server settings from the command
 * line and validates them. It then initialises the document-management interface and serves a
 * MailImporter over a named pipe until Enter is pressed. Each stage first records a German step
 * description in stepDescription, so the one catch block can log which stage failed together with
 * the exception. Early exits for an already running instance or bad arguments only print to the
 * console, and a failed initialisation returns without any output.
 */
using System;
using System.IO;
using System.IO.Pipes;
using System.Security.AccessControl;
using System.Security.Principal;
using Dokumentenmanagement.API;
using Microsoft.Extensions.Configuration;
using NLog;
using ServiceWire;
using ServiceWire.NamedPipes;

namespace WinMail.Host
{
    //----------------------------------------------------------------------------------------------
    public class Program
    {
        private static readonly NLog.Logger _logger = LogManager.GetCurrentClassLogger();

        //------------------------------------------------------------------------------------------
        static void Main(string[] args)
        {
            string stepDescription = "";

            try
            {
                stepDescription = "Sicherstellen, dass nur eine Programm-Instanz läuft";

                const string mutexName = "WinMail.Host";
                // The mutex is kept alive until shutdown and never released, and initial ownership is requested, so a
                // second process sees createdNew false while this one runs.
                var instanceMutex = new System.Threading.Mutex(true, mutexName, out bool createdNew);

                if (!createdNew)
                {
                    Console.WriteLine($"{mutexName} is already running! Exiting the application.");
                    return;
                }

                stepDescription = "Einlesen der Kommandozeilenparameter";

                IConfigurationRoot configuration = new ConfigurationBuilder().AddCommandLine(args).Build();
                var cmdlineArgs = new CmdLineArgs();
                // Bind copies switches such as --DbServerName=srv onto the properties of the same
                // name; an absent switch leaves its property null, which the validator then
                // reports.
                configuration.Bind(cmdlineArgs);

                stepDescription = "Überprüfen der Kommandozeilenparameter";

                var validator = new CmdLineValidator(cmdlineArgs);

                if (!validator.ValidateParameters())
                {
                    Console.WriteLine($"Fehlerhalfte Kommandozeilenparameter\n{validator.Error}");
                    return;
                }

                stepDescription = "Einrichten des Loggers";
                // Stores the path in NLog's global diagnostics context so logger layouts can refer
                // to it for all later log output, including that of the importer and the pipe
                // host.
                GlobalDiagnosticsContext.Set("VelvelorServerPath", cmdlineArgs.VelvelorServerPath);

                stepDescription = "Initialisieren der Schnittstelle zu WinArchivDMS";
                IDokumentenmanagement dms = DokumentenmanagementFactory.Create();
                dms.Init(cmdlineArgs.DbServerName, cmdlineArgs.DbUserName, cmdlineArgs.DbPassword, "WinMail", 0, "WinMail");

                // A non-empty LastError after Init ends the program without hosting the importer
                // and without logging the error.
                if (!string.IsNullOrEmpty(dms.LastError))
                {
                    return;
                }

                stepDescription = "Erstellen des MailImporters";
                var exec = new MailImporter(
                                new DbConnection
                                {
                                    ServerName = cmdlineArgs.DbServerName,
                                    UserName = cmdlineArgs.DbUserName,
                                    Password = cmdlineArgs.DbPassword
                                },
                                new MsLoggerWrapepr(_logger),
                                dms);

                stepDescription = "Hosten des MailImporters";

                // The pipe name "WinMail" is what clients must connect to. ServiceWire 5.5.4 (the
                // served version) creates the pipe itself and takes no pipe-stream factory, so the
                // pipe gets the default access rules (the running account).
                var host = new NpHost("WinMail", new ServiceWireNlogWrapper(_logger), new Stats(), null, null);
                host.AddService<Calvario.WinMail.Contract.IMailImporter>(exec);
                host.Open();

                stepDescription = "Warten auf Benutzereingaben";
                Console.WriteLine("WinMail.Host running...");
                Console.WriteLine("Press Enter to quit.");
                Console.ReadLine();

                stepDescription = "Herunterfahren des Hosts";
                host.Close();
                // Keeps the mutex reachable until shutdown; otherwise it could be collected
                // earlier, its handle closed and the single-instance check lost for a second
                // process.
                GC.KeepAlive(instanceMutex);
            }
            catch (Exception ex)
            {
                // Because stepDescription holds the last stage entered, an exception from
                // host.Open() is logged as "Unerwarteter Fehler beim Hosten des MailImporters"
                // followed by the exception text.
                string msg = string.Format("Unerwarteter Fehler beim {0}\n\n{1}", stepDescription, ex);
                _logger.Error(msg);
            }
        }
    }
}
