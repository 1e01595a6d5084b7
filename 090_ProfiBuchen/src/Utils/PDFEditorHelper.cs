/*
 * Starts an external PDF editor for one file and does not wait for it to finish. The SQL server,
 * user and password, user ID and server path given to the constructor are passed on each call as
 * quoted key=value arguments.
 */
using System.Diagnostics;
using System.IO;

namespace ProfiBuchen.Utils;

using System;

internal class PDFEditorHelper
{
    // Members
    private string SqlServer;
    private string SqlUser;
    private string SqlPasswort;

    private int UserId;
    private string VelvelorServerPath;

    /// <summary>
    /// The values are stored unchanged and reused by every OpenEditor call.
    /// </summary>
    public PDFEditorHelper(string sqlServer, string sqlUser, string sqlPasswort, int userId, string velvelorServerPath)
    {
        SqlServer = sqlServer;
        SqlUser = sqlUser;
        SqlPasswort = sqlPasswort;
        UserId = userId;
        VelvelorServerPath = velvelorServerPath;
    }

    // Functions
    public void OpenEditor(string pdfFilename)
    {
        //Parameter für die Verbindung zum SQL-Server
        var args = string.Format("InputFilePath=\"{0}\" SqlServerName=\"{1}\" SqlUserName=\"{2}\" SqlPassword=\"{3}\" UserId=\"{4}\" VelvelorServerPath=\"{5}\"", EscapeQuotes(pdfFilename), EscapeQuotes(SqlServer), EscapeQuotes(SqlUser), EscapeQuotes(SqlPasswort), UserId, EscapeQuotes(VelvelorServerPath));

        //Exe Pfad bestimmen
        var exePath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), @"Codex\Client\Velvelor\Tools\CodexPdfEditor\CodexPdfEditor.exe");

        //Programmausführung
        Process.Start(exePath, args);
    }

    /// <summary>
    /// Same escaping as the mail import: null becomes an empty quoted value and embedded quotes get
    /// a backslash. UserId is an int and is formatted without escaping.
    /// </summary>
    private static string EscapeQuotes(string value)
    {
        return value?.Replace("\"", "\\\"");
    }
}
