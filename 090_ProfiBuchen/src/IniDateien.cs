/*
 * The public methods fix the file, section and key names: a post-calculation flag for suppliers in
 * a per-company file below Daten, and the payment types in konfig.ini there. Each read goes
 * through ReadIniValue or ReadIniValues, and the flag is written through WriteIniValue. A read
 * failure, including a missing file, is logged and yields an empty string or an empty dictionary;
 * a write failure is logged and not rethrown.
 */
using NLog;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;


namespace ProfiBuchen
{
    /// <summary>
    /// Reads and writes simple ini files under VelvelorServerPfad by matching lines of text.
    /// </summary>
    internal class IniDateien
    {


        private static readonly Logger Logger = LogManager.GetCurrentClassLogger();

        private string VelvelorServerPfad { get;  } = "";


        internal IniDateien(string velvelorServerPfad)
        {
            this.VelvelorServerPfad = velvelorServerPfad;
        }

        // Helper für INI-Dateien
        //------------------------------------------------------------

        private string ReadIniValue(string IniPath, string IniName, string KeyName, string ValueName)
        {
            // The section header must equal "[KeyName]" exactly, case-sensitive and without
            // surrounding spaces. The search ends at the next header, and the first line beginning
            // with "ValueName=" wins. The text after its first '=' is returned, so
            // "Nachkalkulation=1" yields "1". A missing key or section yields "", as does any
            // exception. File.OpenText decodes the file as UTF-8.
            try
            {

                string filePath = Path.Combine(IniPath, IniName);
                bool IniSectionFound = false;
                string Value = "";

                using (StreamReader sr = File.OpenText(filePath))
                {
                    string currentLine;
                    while ((currentLine = sr.ReadLine()) != null)
                    {
                        if ("[" + KeyName + "]" == currentLine) { IniSectionFound = true; }
                        else
                        {
                            if (currentLine.StartsWith("[") & IniSectionFound) { break; }
                            else if (IniSectionFound && currentLine.StartsWith(ValueName + "=")) { Value = currentLine; break; }
                        }
                    }
                }

                if (!string.IsNullOrEmpty(Value)) { return Value.Substring(Value.IndexOf("=") + 1); }
                else { return ""; }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
                return "";
            }

        }
        /// <summary>
        /// Collects the "number=text" lines of one section into a dictionary keyed by the number,
        /// so "3=abc" gives {3: "abc"}. Lines whose part before '=' is not an integer are skipped,
        /// and any text after a second '=' is dropped, so "2=a=b" gives "a". A numeric line without
        /// '=' or a repeated number throws, and the catch then discards everything read so far and
        /// returns an empty dictionary.
        /// </summary>
        private Dictionary<int, string> ReadIniValues(string IniPath, string IniName, string KeyName)
        {
            try
            {
                string filePath = Path.Combine(IniPath, IniName);
                Dictionary<int, string> Value = new Dictionary<int, string>();
                bool IniSectionFound = false;
                using (StreamReader sr = new StreamReader(filePath, Encoding.Default))
                {
                    string currentLine;
                    while ((currentLine = sr.ReadLine()) != null)
                    {
                        if ("[" + KeyName + "]" == currentLine) { IniSectionFound = true; }
                        else
                        {
                            if (currentLine.StartsWith("[") & IniSectionFound) { break; }
                            else if (IniSectionFound) { string[] r = currentLine.Split('='); int i = 0; if (int.TryParse(r[0], out i)) { Value.Add(i, r[1]); } }
                        }
                    }
                }
                return Value;
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
                return new Dictionary<int, string>();
            }
        }


        // OP-Einstellungen
        //------------------------------------------------------------

        internal bool GetOpIniNachkalkulation(int FirmenNr)
        {
            try
            {
                // FirmenNr is padded to three digits, so company 7 reads cdopini.007. Only the
                // exact value "1" counts as true; an absent key or file gives false.
                return ReadIniValue(Path.Combine(this.VelvelorServerPfad, "Daten"), "cdopini." + FirmenNr.ToString("000"), "Lieferanten", "Nachkalkulation") == "1";
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
                return false;
            }
        }

        internal Dictionary<int, string> GetKonfigIniZahlungsarten()
        {
            try
            {
                // Reads the Zahlungsarten section of konfig.ini, in the number=text format that
                // ReadIniValues accepts.
                return ReadIniValues(Path.Combine(this.VelvelorServerPfad, "Daten"), "konfig.ini", "Zahlungsarten");
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
                return new Dictionary<int, string>();
            }
        }
        //------------------------------------------------------------

        private void WriteIniValue(string IniPath, string IniName, string KeyName, string ValueName, string Value)
        {
            // Rewrites the whole file with Encoding.Default after one of three edits. An existing
            // "ValueName=" line in the section is replaced in place. Otherwise the new line is
            // inserted just before the next section header, or appended at the end when the
            // section is last. A missing section is appended at the end together with the new
            // line. The file must already exist, since ReadAllLines throws otherwise and the catch
            // only logs.
            try
            {
                string filePath = Path.Combine(IniPath, IniName);
                bool IniSectionFound = false;
                bool settingFound = false;
                int indexIniSectionEnd = 0;
                string[] lines = File.ReadAllLines(filePath, Encoding.Default);

                // Überprüfen, ob Ini-File bereits den Abschnitt enthält, dort sich hinstellen und Value hinschreiben.
                // Wenn der Abschnitt nicht vorhanden ist, gleich an letzter Stelle einsetzen
                for (int i = 0; i < lines.Count(); i++)
                {
                    if ("[" + KeyName + "]" == lines[i]) { IniSectionFound = true; }
                    else
                    {
                        if (lines[i].StartsWith("[") & IniSectionFound)
                        {
                            // Marks the position of the following header: with the lines [A], x=1,
                            // [B] and a new key y in section A, index 2 puts y=2 between x=1 and
                            // [B].
                            indexIniSectionEnd = i;
                            break;
                        }
                        else if (IniSectionFound && lines[i].StartsWith(ValueName + "="))
                        {
                            settingFound = true;
                            lines[i] = ValueName + "=" + Value;
                            break;
                        }
                    }

                }

                // Abschnitt ist der letzte der Datei: Wert am Ende anhängen
                if (IniSectionFound && !settingFound && indexIniSectionEnd == 0) indexIniSectionEnd = lines.Length;

                // Neues Array zum Schreiben der INI-Datei
                int newArraySize = lines.Length;
                // Adds one extra slot for a new key line, and one more below for a new section
                // header.
                if (!settingFound) newArraySize += 1;
                if (!IniSectionFound)
                {
                    newArraySize += 1;
                    // -1 never equals j, so nothing is inserted in the copy loop, and the header
                    // and the value go into the two extra slots after it.
                    indexIniSectionEnd = -1; // dann an das Ende anhaengen
                }

                string[] newArray = new string[newArraySize];
                int j = 0;
                foreach (string line in lines)
                {
                    // Inserts the new line before the header at indexIniSectionEnd; from then on j
                    // runs one ahead of the source index, so no second insertion can match.
                    if (!settingFound && j == indexIniSectionEnd)
                    {
                        newArray[j++] = ValueName + "=" + Value;
                    }
                    newArray[j++] = line;
                }
                // Handles a section that is last in the file: indexIniSectionEnd equals
                // lines.Length, and the loop has ended with j at that same value.
                if (!settingFound && j == indexIniSectionEnd)
                {
                    newArray[j] = ValueName + "=" + Value;
                }
                if (!IniSectionFound)
                {
                    newArray[lines.Length] = "[" + KeyName + "]";
                    newArray[lines.Length + 1] = ValueName + "=" + Value;
                }
                File.WriteAllLines(filePath, newArray, Encoding.Default);
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
            }
        }

        // Einstellungen schreiben


        internal void SetOpIniNachkalkulation(int FirmenNr, bool Value)
        {
            try
            {
                // Writes "1" or "0", the values GetOpIniNachkalkulation tests for.
                WriteIniValue(Path.Combine(VelvelorServerPfad, "Daten"), "cdopini." + FirmenNr.ToString("000"), "Lieferanten", "Nachkalkulation", (Value) ? "1" : "0");
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
            }
        }
    }
}
