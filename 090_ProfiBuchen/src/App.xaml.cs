/*
 * Starts the application from its Startup handler. Command-line arguments of the form Name=Value
 * are parsed and checked, the database connection is tested, and the settings, the
 * document-management interface, the posting library and the helper objects are built and passed
 * to MainVM. The main window is then shown modally, and the application shuts down when it closes.
 * Invalid arguments, a failed connection test and any exception thrown during startup each end in
 * an error box and a call to Shutdown.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.IO;
using MvvmDialogs;
using Syncfusion.Windows.PdfViewer;
using Syncfusion.Windows.Shared;
using Syncfusion.UI.Xaml.Grid;
using Dokumentenmanagement.API;
using Calvario.Configuration;

using NLog;
using ProfiBuchen.Utils;
using Calvario.Configuration.Contract;
using System.Reflection;
using Syncfusion.Licensing;
using Entities;


namespace ProfiBuchen
{
    /// <summary>
    /// Interaktionslogik für App.xaml
    /// </summary>
    public partial class App : Application
    {
        private static readonly Logger Logger = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Splits each argument at its first '=' into a case-insensitive dictionary, so
        /// "SQLServer=srv=1" gives key SQLServer with value "srv=1", and an argument without '='
        /// gets an empty value. Returns false when any of the six required names is missing, with
        /// one generic message in errors. A non-numeric FirmenNr or VelvelorUserID, a non-boolean
        /// optional flag, or the same name given twice in any case throws instead of returning
        /// false, and the exception reaches the catch in Application_Startup.
        /// </summary>
        private bool ReadArgs(out CmdLineArgs cmdLineArgs, out List<string> errors)
        {
            cmdLineArgs = new CmdLineArgs();
            errors = new List<string>();

            // Liste mit allen Kommandozeilenargument erstellen
            var args = Environment.GetCommandLineArgs().ToList();

            // Argumente an erstes Gleichheitszeichen teilen und in Dictionary einfügen
            var dicArgs = new Dictionary<string, string>(StringComparer.InvariantCultureIgnoreCase);
            for (int a = 0; a <= args.Count - 1; a++) // Index 0 Assemblyname, 1 und folgende Argumente
            {
                var arg = args[a];
                var argIndex = arg.IndexOf("=");
                var argKey = argIndex < 0 ? arg : arg.Substring(0, argIndex);
                var argValue = argIndex < 0 ? "" : arg.Substring(argIndex + 1);
                dicArgs.Add(argKey, argValue);
            }

            // Nötige Parameter - Liste
            var mustArgNames = new List<string>();
            mustArgNames.Add("SQLServer");
            mustArgNames.Add("SQLUser");
            mustArgNames.Add("SQLPassword");
            mustArgNames.Add("FirmenNr");
            mustArgNames.Add("VelvelorUserID");
            mustArgNames.Add("VelvelorServerPfad");

            // Wenn Argument-Liste nicht alle Pflichtparameter enthält, wirft Fehler
            var missingArgNames = new List<string>();
            foreach (var argName in mustArgNames)
            {
                // Only presence is checked, so an argument like "SQLUser=" passes with an empty
                // value.
                if (!dicArgs.Keys.Contains(argName))
                {
                    missingArgNames.Add(argName);
                }
            }
            if (missingArgNames.Count > 0)
            {
                errors.Add("Nötige Parameter fehlen!");
                return false;
            }

            // Kommandozeilenargumente einlesen
            cmdLineArgs.SQLServer = dicArgs["SQLServer"];
            cmdLineArgs.SQLUser = dicArgs["SQLUser"];
            cmdLineArgs.SQLPassword = dicArgs["SQLPassword"];
            cmdLineArgs.FirmenNr = int.Parse(dicArgs["FirmenNr"]);
            cmdLineArgs.VelvelorUserID = int.Parse(dicArgs["VelvelorUserID"]);
            cmdLineArgs.VelvelorServerPfad = dicArgs["VelvelorServerPfad"];

            // The three flags are optional and keep CmdLineArgs' defaults when absent; bool.Parse
            // accepts only "true" or "false" in any case, so a bare "RechCheck" with its empty
            // value throws.
            if (dicArgs.ContainsKey("RechCheck"))
            {
                cmdLineArgs.RechCheck = bool.Parse(dicArgs["RechCheck"]);
            }

            if (dicArgs.ContainsKey("RechUebersicht"))
            {
                cmdLineArgs.RechUebersicht = bool.Parse(dicArgs["RechUebersicht"]);
            }

            if(dicArgs.ContainsKey("ERechPaket"))
            {
                cmdLineArgs.ERechPaket = bool.Parse(dicArgs["ERechPaket"]);
            }

            return true;
        }

        /// <summary>
        /// Runs only after ReadArgs succeeded, and its only check is that the VelvelorServerPfad
        /// directory exists, since the INI access and the log path below are built on it.
        /// </summary>
        private bool CheckArgs(CmdLineArgs cmdLineArgs, out List<string> errors)
        {
            errors = new List<string>();

            // Velvelor-Server-Pfad prüfen
            if (!System.IO.Directory.Exists(cmdLineArgs.VelvelorServerPfad))
            {
                errors.Add("Velvelor-Server-Pfad existiert nicht: " + cmdLineArgs.VelvelorServerPfad);
            }

            return errors.Count == 0;
        }

        private void Application_Startup(object sender, StartupEventArgs e)
        {
            try
            {
                // Syncfusion
                SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY");

                // Args auslesen
                bool isArgOk = ReadArgs(out var cmdLineArgs, out var errors);
                // Sofern Ini ok ist, testen, ob auch alle Pfade passen
                if (isArgOk) isArgOk = this.CheckArgs(cmdLineArgs, out errors);
                // CheckArgs replaces the errors list, so the box shows the messages of whichever
                // step failed, joined with no separator.
                if (!isArgOk)
                {
                    // Fehlermeldung, wenn vorhanden
                    if (errors != null && errors.Count > 0) MessageBox.Show(string.Join("", errors), "ProfiBuchen - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error);
                    this.Shutdown();
                    return;
                }

                // LogPfad setzen
                NLog.GlobalDiagnosticsContext.Set("VelvelorServerPath", cmdLineArgs.VelvelorServerPfad);

                // The first log output comes only after VelvelorServerPath has been placed in
                // NLog's global diagnostics context on the line above, so every message from here
                // on can use it.
                Logger.Debug("Application-Start");
                Logger.Debug("Version: " + System.Reflection.Assembly.GetExecutingAssembly().GetName().Version?.ToString());

                // Datenbankverbindung testen
                DatabaseFunction databaseFunction = new DatabaseFunction(cmdLineArgs.SQLServer, cmdLineArgs.SQLUser, cmdLineArgs.SQLPassword, cmdLineArgs.FirmenNr);

                // CheckDbConnections reports failure through its out exception, which is logged
                // and whose Message is shown before shutting down, so no later object is created.
                if (!databaseFunction.CheckDbConnections(out var ex))
                {
                    Logger.Error(ex, "CheckDbConnections");
                    MessageBox.Show("Die Datenbank-Verbindung konnte nicht hergestellt werden\n\n" + ex.Message, "ProfiBuchen - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error);
                    this.Shutdown();
                    return;
                }

                // Configurationen initialisieren
                IniDateien iniDateien = new IniDateien(cmdLineArgs.VelvelorServerPfad);

                // Uses the same server, user and password as the command line, with FirmenNr as
                // the database number; both UserDbSettings below share it and differ only in
                // settings database and user scope.
                var dbConnectionSettings = new DbConnectionSettings()
                {
                    Server = cmdLineArgs.SQLServer,
                    UserId = cmdLineArgs.SQLUser,
                    Password = cmdLineArgs.SQLPassword,
                    DbProvider = DbProvider.SqlServer,
                    DbNo = cmdLineArgs.FirmenNr
                };

                var userDbSettings = new UserDbSettings(dbConnectionSettings, cmdLineArgs.VelvelorUserID, SettingsDb.GlobalSettings, UserScope.OP);
                var userDbSettingsProgramPath = new UserDbSettings(dbConnectionSettings, cmdLineArgs.VelvelorUserID, SettingsDb.UsersOptionalSettings, UserScope.Global);

                // Dokumentenmanagement an Datenbankkonnektor übergeben
                databaseFunction.GetAllUser().TryGetValue(cmdLineArgs.VelvelorUserID, out string UserName);

                // UserName, from the TryGetValue above, is null when the user ID is not in the
                // user list, and in that case null is passed on to Init and to MailImportHelper.
                IDokumentenmanagement Dokumentenmanagement = DokumentenmanagementFactory.Create();
                Dokumentenmanagement.Init(cmdLineArgs.SQLServer, cmdLineArgs.SQLUser, cmdLineArgs.SQLPassword, UserName, cmdLineArgs.VelvelorUserID, "ProfiBuchen");
                // Init reports failure through LastError rather than by throwing; a non-empty
                // value is turned into an exception so that the catch below shows it and shuts
                // down.
                if (!String.IsNullOrEmpty(Dokumentenmanagement.LastError)) throw new Exception("Die Schnittstelle zu WinArchivDMS konnte nicht initialisiert werden." + Dokumentenmanagement.LastError);

                // ProfiBuchen Klasse initialisieren
                VerbuchenClass verbuchenClass = new VerbuchenClass(new OPVerbuchenTempLib(Dokumentenmanagement, cmdLineArgs.SQLServer, cmdLineArgs.SQLUser, cmdLineArgs.SQLPassword, cmdLineArgs.FirmenNr));

                PDFEditorHelper pdfEditorHelper = new PDFEditorHelper(cmdLineArgs.SQLServer, cmdLineArgs.SQLUser, cmdLineArgs.SQLPassword, cmdLineArgs.VelvelorUserID, cmdLineArgs.VelvelorServerPfad);
                // With ERechPaket set, the filter passed to MailImportHelper widens from "pdf" to
                // "pdf,xml".
                string filterMail = "pdf";
                if (cmdLineArgs.ERechPaket)
                {
                    filterMail = "pdf,xml";
                }
                
                MailImportHelper mailImportHelper = new MailImportHelper(UserName, cmdLineArgs.VelvelorServerPfad, filterMail);

                DialogService dialogService = new DialogService(null, new MvvmDialogTypeLocator(), null);


                var outlook = new OutlookHelper();

                MainWindow window = new MainWindow();
                var mainVM = new MainVM(databaseFunction, cmdLineArgs.VelvelorUserID, iniDateien, userDbSettings, userDbSettingsProgramPath, cmdLineArgs.RechCheck, verbuchenClass, Dokumentenmanagement, pdfEditorHelper, mailImportHelper, dialogService, outlook, cmdLineArgs.RechUebersicht, cmdLineArgs.ERechPaket);


                // Started on the thread pool and not awaited, so startup continues at once; the
                // returned value is discarded.
                _ = Task.Run(() =>
                {
                    return Dokumentenmanagement.GetDokumentDatei("x");
                });



                window.DataContext = mainVM;
                // ShowDialog blocks until the main window closes, and the Shutdown after it then
                // ends the application on the normal path.
                window.ShowDialog();

                


                this.Shutdown();
            }
            catch (Exception ex)
            {
                // Catches everything thrown above, including parse errors from ReadArgs and the
                // document-management init failure, and shows the full exception text with its
                // stack trace.
                Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
                MessageBox.Show("Unerwarteter Fehler\n\n" + ex.ToString(), "ProfiBuchen - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error);
                this.Shutdown();
            }



        }
    }


}
