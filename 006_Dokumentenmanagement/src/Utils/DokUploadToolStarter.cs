/*
 * Starts an external upload tool from the common application data folder and returns its exit code
 * asynchronously. The company number, server path, pipe-joined document GUIDs and a mode name are
 * passed as key=value command-line arguments, with the quoted values escaped first. A
 * TaskCompletionSource is completed from the process's Exited event, so the caller's await lasts
 * as long as the tool runs.
 */
namespace Dokumentenmanagement.Utils
{
    #region Usings

    using System.Collections.Generic;
    using System.Diagnostics;
    using System.IO;
    using System.Text.RegularExpressions;
    using System.Threading.Tasks;

    #endregion

    public class DokUploadToolStarter
    {
        public async Task<int> RunDokUploadToolAsync(int firmenNr, string velvelorServerPath, IEnumerable<string> dokumentGuids, bool removeDocs)
        {
            string toolFileName = "DokUploadTool.exe";
            string toolFile = Path.Combine(Path.Combine(
                System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), "Codex\\Client\\Velvelor\\Tools\\DokUploadTool"), toolFileName);
            // The check runs before any argument is built, so a missing tool fails at once.
            if (!File.Exists(toolFile))
            {
                throw new FileNotFoundException(string.Format("Die Programm-Datei {0} wurde nicht gefunden.", toolFile));
            }

            // string.Format writes the enum by name, so the tool receives AppMode=DocumentUpload
            // or AppMode=DocumentRemoval.
            DokUploadToolAppMode appMode = (removeDocs) ? DokUploadToolAppMode.DocumentRemoval : DokUploadToolAppMode.DocumentUpload;
            // For example, GUIDs a and b become "a|b", and an empty sequence becomes an empty
            // string.
            var domStringList = string.Join("|", dokumentGuids);
            string cmdLine = string.Format("FirmenNr={0} VelvelorServerPath=\"{1}\" DokumentGuids=\"{2}\" AppMode={3}", firmenNr, EscapeQuotedArgument(velvelorServerPath), EscapeQuotedArgument(domStringList), appMode);


            var tcs = new TaskCompletionSource<int>();

            // EnableRaisingEvents must be true before Start, or Exited never fires and the awaited
            // task never completes.
            Process process = new Process
            {
                StartInfo = { FileName = toolFile, Arguments = cmdLine },
                EnableRaisingEvents = true
            };

            process.Exited += (sender, e) =>
            {
                Process localProcess = (Process)sender;
                int exitCode = localProcess.ExitCode;
                tcs.SetResult(exitCode);
            };

            process.Start();
            // There is no timeout, so this waits for as long as the tool runs.
            return await tcs.Task;
        }

        // Maskiert Anführungszeichen und abschließende Backslashes für ein Argument in Anführungszeichen
        private static string EscapeQuotedArgument(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return value;
            }
            // A quote becomes \" and the backslashes before it are doubled, so under Windows
            // argument rules x\" (x, backslash, quote) becomes x\\\" and is read back as x\".
            var escaped = Regex.Replace(value, "(\\\\*)\"", m => m.Groups[1].Value + m.Groups[1].Value + "\\\"");
            // Trailing backslashes are doubled so they do not escape the closing quote added by
            // the format string; C:\dir\ becomes C:\dir\\.
            return Regex.Replace(escaped, "(\\\\+)$", m => m.Groups[1].Value + m.Groups[1].Value);
        }

        private enum DokUploadToolAppMode
        {
            DocumentUpload = 0,
            DocumentRemoval = 1

        }

        public enum DokUploadToolExitCode
        {
            Done = 1


        }
    }
}
