using Dokumentenmanagement.DB;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Linq;

namespace Dokumentenmanagement.Utils
{
    public class DokumentEditStarter
    {
        public bool EditDokument(string dokumentGUID)
        {
            Dokumente dok = null;
            using (var ctx = new DokumentenmanagementEntities())
            {
                dok = ctx.Dokumente.FirstOrDefault(o => o.DokumentGUID == dokumentGUID);
            }

            // Prüfen, ob die Dokumenten-Daten (Bezeichnungen) in der Tabelle Dokumente vorhanden ist
            if (dok == null)
            {
                Message.Instance.ShowMsg(string.Format("Das Dokument mit der GUID {0} wurde nicht in der Datenbank gefunden.", dokumentGUID), "Achtung", Interfaces.MsgButton.OK, Interfaces.MsgImage.None, Interfaces.MsgResult.None);
                return false;
            }

            return EditDokumentIntern(dok);
        }

        private List<string> _EditedDokGUIDs = new List<string>();

        private bool EditDokumentIntern(Dokumente dok)
        {
            if (dok == null)
            {
                throw new ArgumentNullException("dok");
            }

            // 130/4608: Es ist nicht (mehr) erlaubt, das Dokument ein zweites Mal zur Bearbeitung zu öffnen, weil Änderungen am Dokument dann verlorengehen können.
            if (_EditedDokGUIDs.Contains(dok.DokumentGUID))
            {
                Message.Instance.ShowMsg("Das Dokument wurde bereits zur Bearbeitung geöffnet.", "Dokument öffnen", Interfaces.MsgButton.OK, Interfaces.MsgImage.Asterisk, Interfaces.MsgResult.None);
                return false;
            }

            bool istCOC;
            using (var ctx = new DokumentenmanagementEntities())
            {
                istCOC = ctx.DokumentCheckout.Any(c => c.DokumentGUID == dok.DokumentGUID && c.AusgechecktDurch == CodexSSt.AngemeldeterUser && c.Computer == Environment.MachineName);
            }

            bool showCodexPdfEditor = false;
            bool showCodexImageEditor = false;
            if (!istCOC)
            {
                // Dokument wurde nicht ausgecheckt --> PDFBearbeiten und externes Editieren verhindern
                if (string.Equals(Path.GetExtension(dok.Filename), ".pdf", StringComparison.OrdinalIgnoreCase))
                {
                    showCodexPdfEditor = CodexSSt.CodexPdfAnzeige && (!CodexSSt.DisableDokumentBearbeitung);
                }

                if (Utils.FileHelper.IsImageFile(dok.Filename))
                {
                    showCodexImageEditor = CodexSSt.BetaBildEditor && CodexSSt.CodexBildAnzeige && (!CodexSSt.DisableDokumentBearbeitung);
                }
            }

            SqlConnectionStringBuilder scsb = new SqlConnectionStringBuilder();
            scsb.ConnectionString = EfConnectionStringHelper.ExtractConnectionString(CodexSSt.ConnectionString);

            string exe;
            string args;
            bool ueberschriebeneDateierweiterung;

            if (showCodexPdfEditor) // Codex PDF Editor
            {
                exe = CodexSSt.CodexPdfEditorDateipfad;
                args =
                    "DokumentGUID=\"" + dok.DokumentGUID + "\" " +
                    "SqlServerName=\"" + scsb.DataSource + "\" " +
                    "SqlUserName=\"" + scsb.UserID + "\" " +
                    "SqlPassword=\"" + scsb.Password + "\"" +
                    string.Format(" UserName=\"{0}\" UserId={1}", CodexSSt.AngemeldeterUser, CodexSSt.VelvelorBenutzerNr) +
                    " " +
                    "AppName=\"" + CodexSSt.AppName + "\" " +
                    "VelvelorServerPath=\"" + CodexSSt.VelvelorServerPfad + "\"";
                ueberschriebeneDateierweiterung = false;
            }
            else if (showCodexImageEditor) // Codex Image Editor
            {
                string myProgramData = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);

                // Verwende immer "CodexImageEditor.WinArchivDMS", denn der CodexImageEditor ist mit allen Dokumentenverwaltungen kompatibel.
                exe = Path.Combine(myProgramData, @"Codex\Client\Velvelor\Tools\" + "CodexImageEditor\\CodexImageEditor.WinArchivDMS\\CodexImageEditor.WinArchivDMS.exe");

                args =
                    "DokumentGUID=\"" + dok.DokumentGUID + "\" " +
                    "SqlServerName=\"" + scsb.DataSource + "\" " +
                    "SqlUserName=\"" + scsb.UserID + "\" " +
                    "SqlPassword=\"" + scsb.Password + "\"" +
                    string.Format(" UserName=\"{0}\" UserId={1}", CodexSSt.AngemeldeterUser, CodexSSt.VelvelorBenutzerNr) +
                    " " +
                    "AppName=\"" + CodexSSt.AppName + "\"";
                ueberschriebeneDateierweiterung = true;
            }
            else // Externer Editor
            {
                // Bearbeiten des ausgecheckten Dokuments mit entsprechenden Editor
                string tmpPath = DokumentDA.Filename(dok, istCOC, !istCOC, true);
                if (File.Exists(tmpPath))
                {
                    exe = "explorer";
                    args = "\"" + tmpPath + "\"";
                    ueberschriebeneDateierweiterung = false;
                }
                else
                {
                    Message.Instance.ShowMsg(string.Format("Die Dokument-Datei mit der GUID {0} wurde nicht gefunden.", dok.DokumentGUID), "Achtung", Interfaces.MsgButton.OK, Interfaces.MsgImage.None, Interfaces.MsgResult.None);
                    return false;
                }

                if (istCOC)
                {
                    Message.Instance.ShowMsg("Das Dokument kann jetzt bearbeitet werden.", "Hinweis zur Dokumentenbearbeitung", Interfaces.MsgButton.OK, Interfaces.MsgImage.Asterisk, Interfaces.MsgResult.None);
                }
            }

            System.Diagnostics.Process processEditor = new System.Diagnostics.Process()
            {
                StartInfo =
                {
                    FileName = exe,
                    Arguments = args
                }
            };
            processEditor.StartInfo.WindowStyle = ueberschriebeneDateierweiterung ? ProcessWindowStyle.Hidden : ProcessWindowStyle.Normal;
            processEditor.EnableRaisingEvents = true;
            processEditor.Exited += (sender, e) =>
            {
                _EditedDokGUIDs.Remove(dok.DokumentGUID);

                if (showCodexPdfEditor || showCodexImageEditor)
                {
                    // Ergebnis aus Editor auswerten
                    var process = (Process)sender;
                    int exitCode = process.ExitCode;

                    var handler = CodexEditorClosed;
                    if (handler != null)
                    {
                        handler(dok.DokumentGUID, exitCode);
                    }
                }
            };
            processEditor.Start();

            if (showCodexPdfEditor || showCodexImageEditor || istCOC)
            {
                _EditedDokGUIDs.Add(dok.DokumentGUID);
            }
            return true;
        }

        public event CodexEditorClosedDelegate CodexEditorClosed;
        public delegate void CodexEditorClosedDelegate(string dokumentGUID, int exitCode);
        public enum CodexEditorExitCode
        {
            Error = -1,
            Closed = 0,
            Saved = 1,
        }
    }
}
