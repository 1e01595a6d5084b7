/*
 * Starts the export program: it reads name=value pairs from the command line, checks that the
 * mandatory ones are present and that the server path exists, then tests both database connections
 * before building anything else. After that it sets up the settings stores, looks up the user's
 * name, initialises the document-management interface and opens the main window modally with a
 * MainVM that receives all of these objects. Each expected failure on the way shows a German
 * message box and shuts the application down. Unforeseen exceptions end in one shared catch block
 * that logs and reports them.
 */
using ERechnungExport.Utils;
using MvvmDialogs;
using NLog;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using System.Windows;
using Syncfusion.Licensing;
using Dokumentenmanagement.API;
using Calvario.Configuration.Contract;
using Calvario.Configuration;

namespace ERechnungExport
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        static readonly Logger Logger = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Splits each argument at its first '=' into key and value, so SQLPassword=a=b yields the
        /// value a=b. An argument without '=' becomes a key with an empty value, and keys compare
        /// ignoring case. The first element from Environment.GetCommandLineArgs is the program
        /// path, so it also lands in the dictionary as a key.
        /// </summary>
        bool ReadArgs(out CmdLineArgs cmdLineArgs, out List<string> errors)
        {
            cmdLineArgs = new CmdLineArgs();
            errors = new List<string>();

            var args = Environment.GetCommandLineArgs().ToList();
            Dictionary<string, string> dict = new(StringComparer.InvariantCultureIgnoreCase);

            for (int i = 0; i <= args.Count - 1; i++)
            {
                var item = args[i];
                var equalsIndex = item.IndexOf("=");
                var key = Convert.ToString(equalsIndex < 0 ? item : item.Substring(0, equalsIndex))!;
                var value = Convert.ToString(equalsIndex < 0 ? "" : item.Substring(equalsIndex + 1))!;
                // Repeating a key, in any letter case, makes Add throw; the exception leaves
                // ReadArgs and ends in the catch of Application_Startup.
                dict.Add(key, value);
            }

            var mandatoryArgNames = new List<string>() {"SQLServer", "SQLUser", "SQLPassword", "FirmenNr", "VelvelorUserID", "VelvelorServerPfad", "Ausgangsrech" };
            var missedArgNames = new List<string>();
            foreach (var argName in mandatoryArgNames)
            {
                if (!dict.Keys.Contains(argName)) missedArgNames.Add(argName);
            }
            // Any missing name makes the method fail with a single general message that names none
            // of the missing parameters; cmdLineArgs then keeps its default values.
            if (missedArgNames.Count > 0)
            {
                errors.Add("Nötige Parameter fehlen!");
                return false;
            }

            cmdLineArgs.SQLServer = dict["SQLServer"];
            cmdLineArgs.SQLUser = dict["SQLUser"];
            cmdLineArgs.SQLPassword = dict["SQLPassword"];
            // A non-numeric FirmenNr or VelvelorUserID, or an Ausgangsrech other than true/false,
            // throws here. The exception reaches the catch in Application_Startup and is shown as
            // an unexpected error.
            cmdLineArgs.FirmenNr = int.Parse(dict["FirmenNr"]);
            cmdLineArgs.VelvelorUserID = int.Parse(dict["VelvelorUserID"]);
            cmdLineArgs.VelvelorServerPfad = dict["VelvelorServerPfad"];
            cmdLineArgs.Ausgangsrech = bool.Parse(dict["Ausgangsrech"]);

            return true;
        }

        /// <summary>
        /// Returns false with one message for each failed check; the caller joins the messages
        /// without a separator before showing them.
        /// </summary>
        bool CheckArgs(CmdLineArgs cmdLineArgs, out List<string> errors)
        {
            errors = new();
            // This check runs only after ReadArgs has succeeded, so VelvelorServerPfad is set here.
            if (!Directory.Exists(cmdLineArgs.VelvelorServerPfad)) errors.Add("Velvelor-Server-Pfad existiert nicht: " + cmdLineArgs.VelvelorServerPfad);
            return errors.Count == 0;
        }

        private void Application_Startup(object sender, StartupEventArgs e)
        {
            try
            {
                SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY");

                var success = ReadArgs(out var cmdLineArgs, out var errors);

                if (success)
                {
                    success = CheckArgs(cmdLineArgs, out errors);
                }

                // A false result from either step ends the application here, and the message box
                // appears only if a reason was recorded.
                if (!success)
                {
                    if (errors is not null && errors.Count > 0)
                    {
                        MessageBox.Show(string.Join("", errors), "ERechnungExport - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error);
                    }
                    Shutdown();
                    return;
                }

                // Set before the first log call, so NLog layouts that read this global value
                // already see the server path in the start entries.
                GlobalDiagnosticsContext.Set("VelvelorServerPath", cmdLineArgs.VelvelorServerPfad);

                Logger.Debug("Application-Start");
                Logger.Debug("Version: " + Assembly.GetExecutingAssembly().GetName().Version?.ToString());

                // DatabaseFunction logs and swallows its own constructor errors, so a failure
                // there surfaces only as a failed connection check below.
                DatabaseFunction dbFunc = new(
                    cmdLineArgs.SQLServer!,
                    cmdLineArgs.SQLUser!,
                    cmdLineArgs.SQLPassword!,
                    cmdLineArgs.FirmenNr!);

                // Both the company database and the shared Velvelor database must be reachable
                // before anything else reads them.
                if (!dbFunc.CheckDbConnections(out Exception ex))
                {
                    Logger.Error(ex, nameof(dbFunc.CheckDbConnections));
                    MessageBox.Show("Die Datenbank-Verbindung konnte nicht hergestellt werden\n\n" + ex.Message, "ERechnungExport - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error);
                    Shutdown();
                    return;
                }

                IniDateien iniDateien = new(cmdLineArgs.VelvelorServerPfad!);


                var dbVerbindung = new DbConnectionSettings()
                {
                    Server = cmdLineArgs.SQLServer!,
                    UserId = cmdLineArgs.SQLUser!,
                    Password = cmdLineArgs.SQLPassword!,
                    DbProvider = DbProvider.SqlServer,
                    DbNo = cmdLineArgs.FirmenNr!,
                };
                // Both settings stores use the same connection data and user ID, but differ in
                // settings database and scope.
                var customIniSettingsUserDb = new UserDbSettings(dbVerbindung, cmdLineArgs.VelvelorUserID!, SettingsDb.WinArchivScan, UserScope.Mandant);
                var kundenIniSettingsUserDb = new UserDbSettings(dbVerbindung, cmdLineArgs.VelvelorUserID!, SettingsDb.Velvelor, UserScope.Benutzer);

                // GetAllUser maps user numbers to names from the shared database. If the ID is
                // absent, or the query failed and the map is empty, userName stays null and is
                // passed to Init as it is.
                dbFunc.GetAllUser().TryGetValue(cmdLineArgs.VelvelorUserID, out var userName);

                IDokumentenmanagement dokuMan = DokumentenmanagementFactory.Create();
                dokuMan.Init(cmdLineArgs.SQLServer!, cmdLineArgs.SQLUser!, cmdLineArgs.SQLPassword!, userName!, cmdLineArgs.VelvelorUserID!, nameof(ERechnungExport));
                // A non-empty LastError after Init is turned into an exception, which the catch
                // below shows and which stops startup.
                if (!String.IsNullOrEmpty(dokuMan.LastError)) throw new Exception($"Die Schnittstelle zu WinArchivDMS konnte nicht initialisiert werden.{dokuMan.LastError}");

                DialogService dialog = new(null, new MvvmDialogTypeLocator(), null);

                MainWindow oWindow = new();
                MainVM main = new(dbFunc, cmdLineArgs.VelvelorUserID!, cmdLineArgs.FirmenNr!, iniDateien, customIniSettingsUserDb, kundenIniSettingsUserDb, dokuMan, dialog, cmdLineArgs.Ausgangsrech);

                // Started on a thread-pool thread and never awaited, so the window opens without
                // waiting for it, and an exception inside it does not reach the catch below.
                Task.Run(() => dokuMan.GetDokumentDatei("x"));

                oWindow.DataContext = main;
                // ShowDialog blocks until the main window closes; only then does Shutdown end the
                // application.
                oWindow.ShowDialog();
                Shutdown();
            }
            catch (Exception ex)
            {
                // Catches everything from argument parsing to the closing of the window, and shows
                // the full exception text including the stack trace.
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod()?.Name);
                MessageBox.Show("Unerwarteter Fehler\n\n" + ex.ToString(), "ERechnungExport - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error);
                Shutdown();
            }
        }


    }

    /// <summary>
    /// Plain holder that ReadArgs fills; its values are meaningful only after ReadArgs has returned
    /// true.
    /// </summary>
    class CmdLineArgs
    {
        public string? SQLServer { get; set; }
        public string? SQLUser { get; set; }
        public string? SQLPassword { get; set; }
        public int FirmenNr { get; set; }
        public int VelvelorUserID { get; set; }
        public string VelvelorServerPfad { get; set; }
        public bool Ausgangsrech { get; set; }
    }
}
