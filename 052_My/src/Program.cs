/*
 * Command-line entry point that runs one action and returns 0 on success or -1 on any failure.
 * Main registers the license and has GetAppSettings fill the static AppSettings from name=value
 * arguments. It then checks Action against Actions.AllActions and hands off to ConvertExcelToCsv,
 * which checks its three inputs, creates the output directory and calls ExcelWorker. Errors reach
 * the user as message boxes, each naming the step held in strAction when the exception was thrown.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Syncfusion.Licensing;
using System.Windows;
using System.IO;

internal sealed class Program
{
    [STAThread()]
    public static int Main(string[] args)
    {
        // Updated before each step so the catch block can name the step that failed.
        string strAction = "";
        try
        {
            strAction = "Registieren der Lizenzen";
            SyncfusionLicenseProvider.RegisterLicense("YOUR_SYNCFUSION_LICENSE_KEY");

            strAction = "Einlesen der Kommandozeilenparamenter";
            // A false result makes Main return -1 without showing any message.
            if (!GetAppSettings(args))
                return -1;
            
            // Prüfen, ob die allgemeinen Parameter vorhanden und gültig sind.
            strAction = "Prüfen der allgemeinen Parameter";
            if (String.IsNullOrEmpty(AppSettings.Action))
            {
                MessageBox.Show("Parameter-Prüfung: Parameter 'Action' fehlt.", "CodexExcelTool", MessageBoxButton.OK, MessageBoxImage.Error);
                return -1;
            }
            // The comparison ignores case, so Action=convertexceltocsv is accepted.
            if (!Actions.AllActions.Contains(AppSettings.Action, StringComparer.OrdinalIgnoreCase))
            {
                MessageBox.Show("Parameter-Prüfung: Ungültiger Wert für Parameter 'Action': " + AppSettings.Action, "CodexExcelTool", MessageBoxButton.OK, MessageBoxImage.Error);
                return -1;
            }

            strAction = "Ausführen der Aktion";
            // An action listed in Actions but not handled here falls through to the
            // NotImplementedException, which the catch block below reports.
            if (AppSettings.Action.ToUpper() == Actions.ConvertExcelToCsv.ToUpper())
            {
                return ConvertExcelToCsv(AppSettings.ExcelFilePath, AppSettings.OutputDirectory, AppSettings.CsvFileName);
            }

            throw new NotImplementedException(String.Format("Funktion {0} wurde nicht implementiert.", AppSettings.Action));
        }
        catch (Exception e)
        {
            MessageBox.Show("Fehler beim " + strAction + "\r\n\r\n" + e.ToString(), "CodexExcelTool", MessageBoxButton.OK, MessageBoxImage.Error);
            return -1;
        }
    }

    /// <summary>
    /// Returns 0 after writing the CSV. It returns -1 after showing a message for an empty
    /// parameter or for any exception.
    /// </summary>
    private static int ConvertExcelToCsv(string pstrExcelFilePath, string pstrOutputDirectory, string pstrCsvFileName)
    {
        string strAction = "";
        try
        {
            strAction = "Prüfen der Parameter";
            if (String.IsNullOrEmpty(pstrExcelFilePath))
            {
                MessageBox.Show(String.Format("Parameter-Prüfung: Parameter '{0}' fehlt.", "pstrExcelFilePath"), "CodexExcelTool", MessageBoxButton.OK, MessageBoxImage.Error);
                return -1;
            }

            if (String.IsNullOrEmpty(pstrOutputDirectory))
            {
                MessageBox.Show(String.Format("Parameter-Prüfung: Parameter '{0}' fehlt.", "pstrOutputDirectory"), "CodexExcelTool", MessageBoxButton.OK, MessageBoxImage.Error);
                return -1;
            }

            if (String.IsNullOrEmpty(pstrCsvFileName))
            {
                MessageBox.Show(String.Format("Parameter-Prüfung: Parameter '{0}' fehlt.", "pstrCsvFileName"), "CodexExcelTool", MessageBoxButton.OK, MessageBoxImage.Error);
                return -1;
            }

            strAction = "Erstellen des Ausgabeverzeichnisses " + pstrOutputDirectory;
            // CreateDirectory also creates any missing parent directories.
            if (!Directory.Exists(pstrOutputDirectory))
                Directory.CreateDirectory(pstrOutputDirectory);

            strAction = "Konvertieren der Excel-Datei nach CSV " + pstrExcelFilePath;
            // Example: OutputDirectory=C:\out and CsvFileName=a.csv give C:\out\a.csv. A rooted
            // CsvFileName replaces the directory entirely.
            var strCsvFilePath = Path.Combine(pstrOutputDirectory, pstrCsvFileName);
            ExcelWorker.ConvertExcelToCsv(pstrExcelFilePath, strCsvFilePath);

            return 0;
        }
        catch (Exception e)
        {
            MessageBox.Show("Fehler beim " + strAction + "\r\n\r\n" + e.ToString(), "CodexExcelTool", MessageBoxButton.OK, MessageBoxImage.Error);
            return -1;
        }
    }

    private static bool GetAppSettings(string[] parrCmdLineArgs)
    {
        string strValue = "";

        // Argument names match case-insensitively. A repeated name makes Add throw, and Main's
        // catch reports that error.
        var dicCmdLineArgs = new Dictionary<string, string>(StringComparer.InvariantCultureIgnoreCase);
        for (int i = 0; i <= parrCmdLineArgs.Length - 1; i += 1)
        {
            var strArg = parrCmdLineArgs[i];
            // Only the first = splits the argument, so ExcelFilePath=a=b.xlsx yields the value
            // a=b.xlsx. An argument without = gets an empty value.
            var intPos = strArg.IndexOf("=");
            var strName = intPos < 0 ? strArg : strArg.Substring(0, intPos);
            var strTmpValue = intPos < 0 ? "" : strArg.Substring(intPos + 1);
            dicCmdLineArgs.Add(strName, strTmpValue);
        }

        // Each setting is reset to empty first, so a missing argument leaves an empty string
        // rather than an earlier value.
        AppSettings.Action = "";
        if (dicCmdLineArgs.TryGetValue("Action", out strValue))
            AppSettings.Action = strValue;

        AppSettings.ExcelFilePath = "";
        if (dicCmdLineArgs.TryGetValue("ExcelFilePath", out strValue))
            AppSettings.ExcelFilePath = strValue;

        AppSettings.OutputDirectory = "";
        if (dicCmdLineArgs.TryGetValue("OutputDirectory", out strValue))
            AppSettings.OutputDirectory = strValue;

        AppSettings.CsvFileName = "";
        if (dicCmdLineArgs.TryGetValue("CsvFileName", out strValue))
            AppSettings.CsvFileName = strValue;

        return true;
    }
}
