/*
 * Entry point that launches the editor for one DMS document and reports the outcome as an exit
 * code. It parses the arguments, requires a document GUID, creates and initialises the DMS API,
 * and hands the document to EditorManager. The result maps to OkSaved or OkCancelled. An unhandled
 * exception shows a message box that names the step in progress and returns Error.
 */
using System;
using System.CommandLine;
using System.Windows;
using CodexImageEditor.WinArchivDMS.CommandLine;
using CodexImageEditor.WinArchivDMS.Logic;
using CodexPdfEditor.DokuMan;
using Dokumentenmanagement.API;

namespace CodexImageEditor.WinArchivDMS
{
    internal class Program
    {
        private static int Main(string[] args)
        {
            // Updated before each step, so the catch block can tell the user which step threw.
            string msgContext = "";

            try
            {
                msgContext = "Einlesen der Kommandozeilen-Parameter";
                CommandLineArgs cmdArgs = CommandLineParser.Parse(args);

                msgContext = "Validieren der Kommandozeilen-Parameter";
                // A missing or empty GUID throws, and the catch below turns that into the Error
                // exit code.
                if (string.IsNullOrEmpty(cmdArgs.DokumentGUID))
                {
                    throw new ArgumentException("Parameter DokumentGUID fehlt.");
                }

                msgContext = "Laden der DMS-API";
                IDokumentenmanagement dokuMan = DokumentenmanagementFactory.Create();

                msgContext = "Initialisieren der DMS-API";
                // The machine name becomes the service's ComputerName. It is later compared with
                // the checkout record to decide whether a checkout belongs to this workstation.
                DokuManService dokuManSrv =
                    new DokuManService(dokuMan, cmdArgs.AppName, cmdArgs.UserName, cmdArgs.UserId, Environment.MachineName);
                DokuManServiceResult dokuManResult = dokuManSrv.Init(cmdArgs.SqlServerName, cmdArgs.SqlUserName, cmdArgs.SqlPassword);

                // An Init failure is not an exception. Its message is shown and Error is returned
                // without starting the editor.
                if (dokuManResult.Result != DokuManServiceResult.ResultCode.OK)
                {
                    dokuManResult.ShowMsg();
                    return (int)AppExitCode.Error;
                }

                msgContext = "Bearbeiten des Bild-Dokuments";
                CodexImageEditorStarter codexImageEditorStarter = new CodexImageEditorStarter();

                EditorManager editorManager = new EditorManager(dokuManSrv, codexImageEditorStarter);
                bool editResult = editorManager.EditDmsDok(cmdArgs.DokumentGUID);

                msgContext = "Bestimmen des Programm-Rückgabewerts";
                return
                    editResult ?
                    (int)AppExitCode.OkSaved :
                    (int)AppExitCode.OkCancelled;
            }
            catch (Exception ex)
            {
                // The title is the running assembly's name followed by " - Fehler". The text
                // includes the step, the exception message and the full exception string.
                MessageBox.Show(
                    $"Fehler beim {msgContext}\n\n{ex.Message}\n\nDetails:\n{ex.ToString()}",
                    $"{System.Reflection.Assembly.GetExecutingAssembly().GetName().Name} - Fehler",
                    MessageBoxButton.OK,
                    MessageBoxImage.Error);

                return (int)AppExitCode.Error;
            }
        }
    }
}
