/*
 * Starts an external program and lets the caller await its exit code. The Exited event completes a
 * TaskCompletionSource with that code.
 */
using System.Diagnostics;
using System.Threading.Tasks;

namespace CodexImageEditor.WinArchivDMS.Helpers
{
    internal class ProgramRunner
    {
        public static async Task<int> RunProgramAsync(string filePath, string cmdLineArgs)
        {
            // Turns the event-based Exited notification into an awaitable task.
            var tcs = new TaskCompletionSource<int>();

            var process = new Process
            {
                StartInfo = { FileName = filePath, Arguments = cmdLineArgs },
                EnableRaisingEvents = true
            };

            // This handler runs only because EnableRaisingEvents is true. Without it, tcs would
            // never complete and the await would hang.
            process.Exited += (sender, e) =>
            {
                var senderProcess = (Process)sender;
                tcs.SetResult(senderProcess.ExitCode);
            };

            process.Start();

            return await tcs.Task;
        }
    }
}
