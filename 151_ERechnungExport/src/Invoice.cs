/*
 * Holds one document-management entry listed as an invoice row: display fields, the archive key
 * used to fetch its file, and the temporary file path set when it is previewed.
 */
using System;

namespace ERechnungExport
{
    class Invoice
    {
        public bool Ausgewaehlt { get; set; }
        public String AdressNr { get; set; }
        public String AdressName { get; set; }
        public String Bezeichnung { get; set; }
        public String AuftragsNr { get; set; }
        public String Schlagwort { get; set; }
        public DateTime ErstelltAm { get; set; }
        /// <summary>
        /// Uses the current culture's short date pattern, so the text follows system settings.
        /// </summary>
        public String ErstelltAmText { get { return ErstelltAm.ToShortDateString(); } }
        public String ErstelltDurch { get; set; }
        public String FileName { get; set; }
        public String TempFileName { get; set; }
        public String ArchivDMSGuid { get; set; }

    }
}
