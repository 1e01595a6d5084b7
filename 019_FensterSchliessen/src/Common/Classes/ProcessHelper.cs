/*
 * Closes or kills every running process with a given name, and runs a program to completion.
 * Closing asks each process's main window to close, waits half a second and looks the processes up
 * again, repeating until none remain or forty rounds pass. Killing ends them at once. Each method
 * turns failures into a return value, or into a wrapped exception when the caller asks for one.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic.CompilerServices;

namespace FensterSchliessen.Common.Classes
{
    public class ProcessHelper
    {
        private const int WM_SYSCOMMAND = 274;
        private const int SC_CLOSE = 61536;

        [return: MarshalAs(UnmanagedType.I4)]
        [DllImport("user32", EntryPoint = "SendMessageA", CharSet = CharSet.Ansi, SetLastError = true, ExactSpelling = true)]
        private static extern int SendMessage([In] nint hwnd, [In] int wMsg, [In] int wParam, [In] ref int lParam);

        public ProcessHelper()
        {
        }

        /// <summary>
        /// True only when no process with the name is left. Any negative code from the helper
        /// (round limit, refused close, or swallowed exception) gives false.
        /// </summary>
        public static bool CloseProcessMainWindows(string pstrProcessName, bool pbolThrowException)
        {
            int intReturnCode = CloseProcessMainWindows(pstrProcessName, pbolThrowException, 1);
            return intReturnCode == 0;
        }

        /// <summary>
        /// Codes: 0 means none are left, -1 means an exception was swallowed, -2 means the round
        /// limit was passed, and -3 means a close request was refused.
        /// </summary>
        private static int CloseProcessMainWindows(string pstrProcessName, bool pbolThrowException, int pintRecursionDepth)
        {
            int intReturnCode = -1;

            try
            {
                // Starting from depth 1, rounds 1 to 40 send close requests. The 41st call returns
                // -2 without checking whether the processes are gone.
                if (pintRecursionDepth > 40)
                {
                    intReturnCode = -2;
                    return intReturnCode;
                }

                Process[] rprocs = Process.GetProcessesByName(pstrProcessName);
                if (rprocs.Count() == 0)
                {
                    intReturnCode = 0;
                    return intReturnCode;
                }

                foreach (Process rproc in rprocs)
                {
                    // CloseMainWindow only asks the process to close, and returns false when it
                    // has no usable main window. One such process aborts the whole attempt.
                    if (!rproc.CloseMainWindow())
                    {
                        intReturnCode = -3;
                        return intReturnCode;
                    }
                }

                // Gives the processes time to exit before the next round looks them up by name
                // again, so stragglers get another request.
                Thread.Sleep(500);
                intReturnCode = CloseProcessMainWindows(pstrProcessName, pbolThrowException, pintRecursionDepth + 1);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                if (pbolThrowException)
                {
                    throw new Exception(ex.Message, ex);
                }
                ProjectData.ClearProjectError();
            }

            return intReturnCode;
        }

        /// <summary>
        /// True also when nothing matches. A failure on one process stops the loop, so later
        /// processes keep running.
        /// </summary>
        public static bool KillProcess(string pstrProcessName, bool pbolThrowException)
        {
            bool bolSuccess = false;

            try
            {
                Process[] rprocs = Process.GetProcessesByName(pstrProcessName);

                foreach (Process rproc in rprocs)
                {
                    rproc.Kill();
                }

                bolSuccess = true;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                if (pbolThrowException)
                {
                    throw new Exception(ex.Message, ex);
                }
                ProjectData.ClearProjectError();
            }

            return bolSuccess;
        }

        /// <summary>
        /// Blocks until the started program exits. Returns an empty string on success; otherwise it
        /// returns a German message naming the file, followed by the exception details.
        /// </summary>
        public static string StartProcessSync(
            string pstrFileName,
            string pstrCmdLineArgs,
            bool pbolThrowException,
            ref int pintOutExitCode,
            ProcessWindowStyle penuWindowStyle = ProcessWindowStyle.Normal,
            bool pbolRunAsAdmin = false)
        {
            string strErrMsg = "Das folgende Programm konnte nicht gestartet werden:\r\n";
            if (!string.IsNullOrEmpty(pstrFileName))
            {
                strErrMsg = strErrMsg + pstrFileName + "\r\n";
            }

            // Reset first, so a failed start leaves the exit code at 0. Only the returned message
            // reveals the failure.
            pintOutExitCode = 0;

            try
            {
                using (Process rproc = new Process())
                {
                    rproc.StartInfo.FileName = pstrFileName;
                    rproc.StartInfo.Arguments = pstrCmdLineArgs;
                    rproc.StartInfo.WindowStyle = penuWindowStyle;
                    rproc.StartInfo.Verb = pbolRunAsAdmin ? "runas" : "";
                    rproc.Start();
                    rproc.WaitForExit();

                    pintOutExitCode = rproc.ExitCode;

                    // Cleared only after the program ran and exited, so any non-empty result means
                    // failure.
                    strErrMsg = "";
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                strErrMsg = strErrMsg + "\r\nDetails:\r\n" + ex.Message;
                if (pbolThrowException)
                {
                    throw new Exception(strErrMsg, ex);
                }
                ProjectData.ClearProjectError();
            }

            return strErrMsg;
        }
    }
}
