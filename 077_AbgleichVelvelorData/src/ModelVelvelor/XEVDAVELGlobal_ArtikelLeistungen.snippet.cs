/*
 * Entity for the XEVDAVELGlobal_ArtikelLeistungen table, keyed by RecordNr. Unlike in
 * Velvelor_Mitarbeiter, FirmenNr here may be null.
 */
using System;

namespace AbgleichVelvelor.Data.ModelVelvelor
{
    public partial class XEVDAVELGlobal_ArtikelLeistungen
    {
        public int RecordNr { get; set; }
        public int? FirmenNr { get; set; }
        /// <summary>
        /// The mapping limits this to one character.
        /// </summary>
        public string PosArt { get; set; }
        public string Nr { get; set; }
        public string Kurztext { get; set; }
        public string Mengeneinheit { get; set; }
        public DateTime? ErstelltAm { get; set; }
        public string ErstelltVon { get; set; }
        public string Gruppe { get; set; }
        public int? LfdNr { get; set; }
        public string Bezeichnung { get; set; }
    }
}
