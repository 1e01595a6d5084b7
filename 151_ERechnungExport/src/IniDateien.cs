/*
 * Reads and writes INI-style text files line by line, where a bracketed header line opens each
 * section. All three methods take the folder and the file name as arguments; the server path given
 * to the constructor is only stored. A section header must match the whole line exactly, so case,
 * spaces and trailing text matter, and only the first matching section is used. Errors are logged
 * and end in an empty result or an unwritten change instead of an exception.
 */
using NLog;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace ERechnungExport
{
    class IniDateien
    {
        static readonly Logger Logger = LogManager.GetCurrentClassLogger();
        string VelvelorServerPfad { get; } = "";

        internal IniDateien(string velvelorServerPfad)
        {
            this.VelvelorServerPfad = velvelorServerPfad;
        }

        /// <param name="IniPath">Pfad ohne Datei</param>
        /// <param name="IniName">nur Dateinamen</param>
        private string ReadIniValue(string IniPath, string IniName, string KeyName, string ValueName)
        {
            // Scans from the header to the next section for the first line starting with
            // ValueName=, and returns everything after its first '=', so Pfad=C:\a=b gives C:\a=b.
            // A missing file, section or entry gives an empty string. File.OpenText reads the file
            // as UTF-8, while the other two methods use Encoding.Default.
            try
            {
                string IniFileName = Path.Combine(IniPath, IniName);
                bool Keyfound = false;
                string retValue = "";
                using (StreamReader sr = File.OpenText(IniFileName))
                {
                    string s;
                    while ((s = sr.ReadLine()) != null)
                    {
                        if ("[" + KeyName + "]" == s)
                        {
                            Keyfound = (true);
                        }
                        else
                        {
                            if ((s.StartsWith("[")) & Keyfound)
                            {
                                break;
                            }
                            else if ((Keyfound && (s.StartsWith(ValueName + "="))))
                            {
                                retValue = s;
                                break;
                            }
                        }
                    }
                }

                if (!string.IsNullOrEmpty(retValue))
                {
                    return retValue.Substring(retValue.IndexOf("=") + 1);
                }
                return "";
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod()?.Name);
                return "";
            }
        }
        private Dictionary<int, string> ReadIniValues(string IniPath, string IniName, string KeyName)
        {
            // Collects those entries of one section whose name before the first '=' parses as an
            // integer, mapping each to the text between the first and second '=', so 3=Rechnung
            // gives 3 → Rechnung. Other lines are skipped. A line holding only a number with no
            // '=', or a repeated number, throws, and the catch then discards everything read so
            // far.
            try
            {
                string IniFileName = Path.Combine(IniPath, IniName);
                Dictionary<int, string> retValue = new Dictionary<int, string>();
                bool Keyfound = false;
                using (StreamReader sr = new StreamReader(IniFileName, System.Text.Encoding.Default))
                {
                    string s;
                    while ((s = sr.ReadLine()) != null)
                    {
                        if ("[" + KeyName + "]" == s)
                        {
                            Keyfound = (true);
                        }
                        else
                        {
                            if ((s.StartsWith("[")) & Keyfound)
                            {
                                break;
                            }
                            else if ((Keyfound))
                            {
                                string[] values = s.Split('=');
                                int key = 0;
                                if (int.TryParse(values[0], out key))
                                {
                                    retValue.Add(key, values[1]);
                                }
                            }
                        }
                    }
                }
                return retValue;
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod()?.Name);
                return new Dictionary<int, string>();
            }
        }

        private void WriteIniValue(string IniPath, string IniName, string KeyName, string ValueName, string Value)
        {
            // Updates an existing entry in place. Otherwise it inserts the entry, creating the
            // section if needed, and then rewrites the whole file. A missing file throws on
            // reading and is only logged, so this method never creates a file.
            try
            {
                string IniFileName = Path.Combine(IniPath, IniName);
                bool Keyfound = false;
                bool Valuefound = false;

                string[] lines = File.ReadAllLines(IniFileName, System.Text.Encoding.Default);
                int linecounter = lines.Length;
                for (int no = 0; no < lines.Count(); no++)
                {
                    string s = lines[no];
                    if ("[" + KeyName + "]" == s)
                    {
                        Keyfound = (true);
                    }
                    else
                    {
                        if ((s.StartsWith("[")) & Keyfound)
                        {
                            // linecounter marks where a new entry goes: at the next section's
                            // header line, or at lines.Length when the section runs to the end of
                            // the file.
                            linecounter = no;
                            break;
                        }
                        else if ((Keyfound && (s.StartsWith(ValueName + "="))))
                        {
                            Valuefound = true;
                            lines[no] = ValueName + "=" + Value;
                            break;
                        }
                    }
                }

                int neededlines = lines.Length;
                if (!Valuefound) neededlines++;
                // Without the section, both the header and the entry are appended, and a
                // linecounter of -1 keeps the copy loop from inserting anywhere.
                if (!Keyfound)
                {
                    neededlines++; linecounter = -1;
                }
                string[] newLines = new string[neededlines];
                int offset = 0;
                // Example: lines [A], x=1, [B] with a new entry y=2 in A give linecounter 2 and
                // four slots. The loop copies [A] and x=1, inserts y=2 when offset reaches 2, then
                // copies [B]. Until that single insert, offset equals the index in lines.
                foreach (string s in lines)
                {
                    if (!Valuefound && offset == linecounter) newLines[offset++] = ValueName + "=" + Value;
                    newLines[offset++] = s;
                }
                // Covers a section that runs to the end of the file: the loop has copied every
                // line, offset now equals lines.Length, and the entry is appended.
                if (!Valuefound && Keyfound && offset == linecounter) newLines[offset++] = ValueName + "=" + Value;
                if (!Keyfound)
                {
                    newLines[lines.Length] = "[" + KeyName + "]";
                    newLines[lines.Length + 1] = ValueName + "=" + Value;
                }
                File.WriteAllLines(IniFileName, newLines, System.Text.Encoding.Default);
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod()?.Name);
            }
        }
    }
}
