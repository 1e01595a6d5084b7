/*
 * Launches an external mail-attachment import program and completes when that process exits. The
 * constructor fixes the user, server path and allowed extensions. Each call adds the import path
 * and Outlook folder ID and builds a fresh command line in which every value is quoted, with
 * quotes inside values escaped. The returned task finishes on any exit, and the exit code is not
 * read.
 */
using System.IO;
using System.Threading.Tasks;

namespace ProfiBuchen.Utils;

using System;
using System.Diagnostics;
using Codex.Utils;
using NLog;

// for Sonarlint code analyzer
#pragma warning disable S4200 // hide NLog.Logger warning

internal class MailImportHelper
{
    //Fields
    private static readonly Logger Logger = LogManager.GetCurrentClassLogger();

    // Members
    private readonly string _benutzer;
    private readonly string _velvelorServerPath;
    private readonly string _attachmentFileExtensions;

    // Constructors
    public MailImportHelper(string benutzer, string velvelorServerPath, string attachmentFileExtensions)
    {
        _benutzer = benutzer;
        _velvelorServerPath = velvelorServerPath;
        _attachmentFileExtensions = attachmentFileExtensions;
    }

    // Functions
    public async Task OpenMailImportToolAsync(string importPath, string outlookFolderEntryID)
    {
        //Exe Pfad
        var exePath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), @"Codex\Client\Velvelor\MailAnhangImport\MailAnhangImport.exe");

        //Prüfung, ob die exe vorhanden ist
        if (!File.Exists(exePath))
        {
            // This is thrown before arguments are built, so no process is started.
            throw new FileNotFoundException($"Die Programm-Datei {exePath} wurde nicht gefunden");
        }

        //Sonderfall wegen Subordner unter Velvelor (hier das Datenbank-Schema):
        // - wenn der Ordner mit einem Backslash endet, interpretiert die Exe einen Backslash + Anführungszeichen als escaped Anführungszeichen
        var args = $"--Benutzer=\"{EscapeQuotes(_benutzer)}\" --VelvelorServerPath=\"{EscapeQuotes(_velvelorServerPath?.TrimEnd('\\'))}\" --ImportPath=\"{EscapeQuotes(importPath?.TrimEnd('\\'))}\" --OutlookFolderEntryID=\"{EscapeQuotes(outlookFolderEntryID)}\" " +
                    $"--AttachmentFileExtensions=\"{EscapeQuotes(_attachmentFileExtensions)}\" --CloseAppOnImport=true";
        // The full argument string, including every value, is written to the Debug log.
        Logger.Debug($"Kommandozeilenparameter für MailAnhangImport.exe: {args}");

        //Programmausführung
        var exeDone = new TaskCompletionSource<object>();

        // EnableRaisingEvents must be true, or Exited never fires and the await below never
        // completes.
        var process = new Process
        {
            StartInfo =
            {
                FileName = exePath,
                Arguments = args,
            },
            EnableRaisingEvents = true,
        };

        // Subscribing before Start means the handler is attached by the time the process can end.
        process.Exited += (sender, e) => exeDone.SetResult(null);

        process.Start();

        // Completion depends only on the exit event, and a failure inside the import program is
        // not reported here.
        await exeDone.Task;
    }

    /// <summary>
    /// A null value stays null, and interpolation renders it as empty, giving for instance
    /// --Benutzer="". An embedded a"b becomes a\"b.
    /// </summary>
    private static string EscapeQuotes(string value)
    {
        return value?.Replace("\"", "\\\"");
    }
}
