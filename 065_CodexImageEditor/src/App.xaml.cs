/*
 * Runs one editing session at startup: registers the component license, reads the arguments, takes
 * the image path from the command line or an open dialog, shows the editor modally, then ends the
 * process. The exit code tells whether the image was saved. `operation` names the current step so
 * the error message says where a failure happened.
 */
using System;
using System.IO;
using System.Windows;
using Syncfusion.Licensing;
using CodexImageEditor.CommandLine;
using static CodexImageEditor.Helpers.FileHelper;

namespace CodexImageEditor;

/// <summary>
/// The values passed to Shutdown let a caller tell saved (1), cancelled (0) and failed (-1) apart.
/// </summary>
enum AppExitCode {
    Error = -1,
	OkCancelled = 0,
	OkSaved = 1
}
public partial class App : Application {
	public void App_Startup(object sender, StartupEventArgs e) {
        // Starts at Error, so an early return that does not set it, such as a missing file, ends
        // with -1.
        var exitCode = AppExitCode.Error;
        string operation = "";

        try {
            operation = "Prüfen der Syncfusion-Lizenzen";
            SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY");

			operation = "Einlesen der Kommandozeilen-Parameter";
			var cmdArgs = CommandLineParser.Parse(e.Args);

            operation = "Auswählen der Bild-Datei";
            var imageFilePath = cmdArgs.InputFilePath;
            // The dialog appears only when no path was given, and dismissing it counts as
            // cancelled.
            if (string.IsNullOrWhiteSpace(cmdArgs.InputFilePath) && !ShowOpenFileDialog(out imageFilePath)) {
                exitCode = AppExitCode.OkCancelled;
                return;
            }

            operation = "Überprüfen des Bild-Datei-Pfads";
            if (!File.Exists(imageFilePath)) {
				MessageBox.Show($"Datei {imageFilePath} wurde nicht gefunden.",
                    "Bild-Editor - Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
				return;
			}

            operation = "Einlesen der Bild-Datei";
            var imageData = OpenAsByteArray(imageFilePath);

            operation = "Laden der Bild-Datei";
            var imageEditorViewModel = new EditorWindowViewModel(imageFilePath, imageData);

            operation = "Bearbeiten des Bildes";
            var imageEditorWindow = new EditorWindow(imageEditorViewModel);
            // ShowDialog blocks until the editor closes, so IsSaved is final when it is read
            // below.
            imageEditorWindow.ShowDialog();

            operation = "Bestimmen des Programm-Rückgabewerts";
            exitCode = imageEditorViewModel.IsSaved ? AppExitCode.OkSaved : AppExitCode.OkCancelled;
        } catch (Exception ex) {
            MessageBox.Show($"Fehler beim {operation}\n\n{ex.Message}\n\nDetails:\n{ex.ToString()}",
                    "Bild-Editor - Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
            exitCode = AppExitCode.Error;
        } finally {
            // This runs on every path, including the early returns, so the application ends after
            // this single session.
            Shutdown((int)exitCode);
        }
    }
}
