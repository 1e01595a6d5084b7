/*
 * Command-line entry point that closes all processes with a given name. Arguments are parsed into
 * AppSettings, then a graceful close is tried. If that fails and Force=1 was passed, the processes
 * are killed instead. Returns 0 on success and -1 on any failure, and shows message boxes for bad
 * arguments and unexpected errors.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using FensterSchliessen.Common.Classes;

namespace FensterSchliessen
{
    internal sealed class Program
    {
        /// <summary>
        /// Reads name=value arguments with names matched case-insensitively. For example,
        /// ProcessName=editor Force=1 gives ProcessName "editor" and Force true. Returns false
        /// after a message box if either setting is missing or parsing fails.
        /// </summary>
        private static bool GetAppSettings(string[] pCmdLineArgs)
        {
            bool ret = false;
            try
            {
                string strValue = "";
                var dicPairs = new Dictionary<string, string>(StringComparer.InvariantCultureIgnoreCase);

                int loopTo = Information.UBound(pCmdLineArgs, 1);
                for (int pass = 0; pass <= loopTo; pass++)
                {
                    string strPairText = pCmdLineArgs[pass];
                    // Splits at the first '=' only, so a value may itself contain '='. An argument
                    // without '=' becomes a name with an empty value.
                    int intIndex = strPairText.IndexOf("=");
                    string name = (intIndex >= 0) ? strPairText.Substring(0, intIndex) : strPairText;
                    string value = (intIndex >= 0) ? strPairText.Substring(intIndex + 1) : "";
                    // A repeated name, even with different case, makes Add throw. The catch below
                    // then shows an error box and returns false.
                    dicPairs.Add(name, value);
                }

                AppSettings.ProcessName = "";
                if (dicPairs.TryGetValue("ProcessName", out strValue))
                    AppSettings.ProcessName = strValue;
                if (string.IsNullOrEmpty(AppSettings.ProcessName))
                {
                    Interaction.MsgBox("Parameter 'ProcessName' fehlt.", MsgBoxStyle.Critical, "Parameter-Prüfung");
                    return ret;
                }

                // Any Force value other than exactly "1" becomes false. Only an absent Force stays
                // null and is rejected.
                AppSettings.Force = null;
                if (dicPairs.TryGetValue("Force", out strValue))
                    AppSettings.Force = string.Equals(strValue, "1");
                if (Information.IsNothing(AppSettings.Force))
                {
                    Interaction.MsgBox("Parameter 'Force' fehlt.", MsgBoxStyle.Critical, "Parameter-Prüfung");
                    return ret;
                }

                ret = true;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Interaction.MsgBox("Fehler: " + ex.Message + " in Modul:Program.GetAppSettings()", MsgBoxStyle.Critical, "Fehlermeldung...");
                ProjectData.ClearProjectError();
            }

            return ret;
        }

        [STAThread]
        public static int Main(string[] pCmdLineArgs)
        {
            int ret = -1;

            try
            {
                if (!GetAppSettings(pCmdLineArgs))
                    return ret;

                // Force only matters when the close attempt fails. Without it, -1 is returned and
                // the processes are left running.
                if (!ProcessHelper.CloseProcessMainWindows(AppSettings.ProcessName, false))
                {
                    if (AppSettings.Force == false)
                        return ret;

                    if (!ProcessHelper.KillProcess(AppSettings.ProcessName, false))
                        return ret;

                    // Kill may return before the processes have ended, so this pause gives them
                    // time to disappear before returning 0.
                    Thread.Sleep(500);
                }

                ret = 0;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Interaction.MsgBox("Fehler: " + ex.Message + " in Modul:Program.Main()", MsgBoxStyle.Critical, "Fehlermeldung...");
                ProjectData.ClearProjectError();
            }

            return ret;
        }
    }
}
