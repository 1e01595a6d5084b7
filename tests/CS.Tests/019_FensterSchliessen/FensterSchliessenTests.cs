/*
 * Starts looping shell processes under a name made fresh for each test, runs the closing program
 * with ProcessName and Force arguments, and checks its exit code and which targets are still
 * running afterwards. Every target a test starts is killed before the test ends, whatever the
 * asserts find.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace CS.Tests.FensterSchliessen
{
    /// <summary>Runs FensterSchliessen.exe as its caller does, on processes of a name made for the test.</summary>
    public class FensterSchliessenTests
    {
        /// <summary>
        /// The program is expected next to the test assembly.
        /// </summary>
        private static string Exe => Path.Combine(Path.GetDirectoryName(typeof(FensterSchliessenTests).Assembly.Location), "FensterSchliessen.exe");

        // A copy of bash under a unique name; the script ignores SIGTERM when asked, so that no close request ends it.
        private static Process StartTarget(string name, bool ignoreTerm)
        {
            string file = Path.Combine(Path.GetTempPath(), name);
            // The process name is taken from the copied file's name, so the copy makes the targets
            // findable by that name; an existing copy is reused.
            if (!File.Exists(file)) File.Copy("/bin/bash", file);
            string script = (ignoreTerm ? "trap '' TERM; " : "") + "while true; do sleep 1; done";
            var p = Process.Start(new ProcessStartInfo(file, "-c \"" + script + "\"") { UseShellExecute = false });
            // Gives the shell time to start before the program looks for it.
            System.Threading.Thread.Sleep(300);
            return p;
        }

        private static int Run(string args)
        {
            // The exit code is read only after the program has ended.
            var p = Process.Start(new ProcessStartInfo("mono", "\"" + Exe + "\" " + args) { UseShellExecute = false });
            p.WaitForExit();
            return p.ExitCode;
        }

        [Fact]
        public void Force1_KillsAllProcessesOfTheName()
        {
            string name = "fs" + Guid.NewGuid().ToString("N").Substring(0, 8);
            var first = StartTarget(name, true);
            var second = StartTarget(name, true);

            int exitCode = Run("ProcessName=" + name + " Force=1");
            // A single & runs both waits, each for up to 2000 ms, even when the first one fails.
            bool bothGone = first.WaitForExit(2000) & second.WaitForExit(2000);
            // Leftovers are killed before the asserts, so a failing test leaves no process behind.
            if (!first.HasExited) first.Kill();
            if (!second.HasExited) second.Kill();

            Assert.Equal(0, exitCode);
            Assert.True(bothGone);
        }

        [Fact]
        public void Force0_ProcessThatDoesNotClose_IsLeftAndExitIsMinus1()
        {
            string name = "fs" + Guid.NewGuid().ToString("N").Substring(0, 8);
            var target = StartTarget(name, true);
            try
            {
                // Unix exit codes run from 0 to 255, so -1 arrives as 255, and the unchecked sbyte
                // cast turns 255 back into -1.
                Assert.Equal(-1, unchecked((sbyte)Run("ProcessName=" + name + " Force=0")));
                Assert.False(target.HasExited);
            }
            finally
            {
                target.Kill();
            }
        }

        [Fact]
        public void NoProcessOfTheName_IsSuccess()
        {
            Assert.Equal(0, Run("ProcessName=fsnone" + Guid.NewGuid().ToString("N").Substring(0, 8) + " Force=0"));
        }
    }
}
