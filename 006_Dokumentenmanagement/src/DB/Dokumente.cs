/*
 * Maps a document row and adds values derived from its columns. DokumentContent loads the stored
 * bytes lazily through a short-lived context, and only when the document is marked as stored in
 * the database. FilenameMitPfadKorrigiert rebuilds the saved path against the target directory
 * currently set in CodexSSt. IstNurTextDokument flags documents that have neither stored bytes nor
 * a file path.
 */
using System;
using System.Linq;
using Dokumentenmanagement.Utils;

namespace Dokumentenmanagement.DB
{
    /// <summary>
    /// Stellt eine Datei in der Datenbank dar.
    /// </summary>
    public class Dokumente
    {
        public Int64 ID { get; set; }
        public string DokumentGUID { get; set; }
        public string Filename { get; set; }
        public string Schlagworte { get; set; }
        public string FilenameMitPfad { get; set; }
        public string Bezeichnung { get; set; }
        public string ErstelltDurch { get; set; }
        public bool InDBGespeichert { get; set; }
        public string Volltext { get; set; }
        public DateTime? ErstelltAm { get; set; }
        public string BearbStatus { get; set; }
        public string DatenQuelle { get; set; }
        public bool? OCRTextErkannt { get; set; }
        private DokumentContent _DokumentContent;
        /// <summary>
        /// Dokument-Content
        /// </summary>
        public DokumentContent DokumentContent
        {
            get
            {
                // The query runs only when the cache is null and InDBGespeichert is set. If no
                // content row matches, the field stays null, so every later get queries again.
                if (_DokumentContent == null && this.InDBGespeichert)
                {
                    using (var ctx = new DokumentenmanagementEntities())
                    {
                        _DokumentContent = ctx.DokumentContent.FirstOrDefault(c => c.DokumentGUID == DokumentGUID);
                    }
                }
                return _DokumentContent;
            }
            set
            {
                // Assigning null clears the cache, so the next get reloads the content when
                // InDBGespeichert is set.
                _DokumentContent = value;
            }
        }
        /// <summary>
        /// Korrigiert den FilenameMitPfad-Eintrag, sodass er anschließend dem aktuellen Zielverzeichnis-Parameter entspricht.
        /// </summary>
        public string FilenameMitPfadKorrigiert
        {
            get
            {
                // The target directory must be set before any path is rebuilt, even when
                // FilenameMitPfad is null.
                if (string.IsNullOrEmpty(CodexSSt.ZielverzeichnisDokumente))
                {
                    throw new InvalidOperationException("Dokumente-Zielverzeichnis wurde nicht festgelegt.");
                }
                if (FilenameMitPfad == null)
                {
                    return "";
                }
                // The text after the last occurrence of this folder segment is appended to the
                // target directory. For example, target D:\Archiv\ and path
                // X:\a\WinArchivDMS\b\c.pdf give D:\Archiv\b\c.pdf.
                const string explizitVerzeichnis = "\\WinArchivDMS\\";
                int i = this.FilenameMitPfad.LastIndexOf(explizitVerzeichnis);
                if (i < 0)
                {
                    // A path without the segment is passed to FileHelper.ChangeDrive together with
                    // the target directory.
                    return FileHelper.ChangeDrive(this.FilenameMitPfad, CodexSSt.ZielverzeichnisDokumente);
                }
                else
                {
                    return CodexSSt.ZielverzeichnisDokumente.TrimEnd('\\') + "\\" + (FilenameMitPfad.Substring(i + explizitVerzeichnis.Length));
                }
            }
        }

        /// <summary>
        /// Gibt einen Wert, der angibt, ob es sich um ein reines Textungsdokument handelt.
        /// </summary>
        public bool IstNurTextDokument
        {
            get
            {
                // True only when nothing is stored in the database and no file path is set.
                return !this.InDBGespeichert && string.IsNullOrEmpty(FilenameMitPfad);
            }
        }
    }
}
