/*
 * Entity for the XEVDAVELGlobal_Synchro table, keyed by RecordNr.
 */
using System;

namespace AbgleichVelvelor.Data.ModelVelvelor
{
    public partial class XEVDAVELGlobal_Synchro
    {
        public int RecordNr { get; set; }
        public string BezugAuf { get; set; }
        public string Bereich { get; set; }
        public DateTime? SynchronisiertAm { get; set; }
        public string SynchronisiertVon { get; set; }
        /// <summary>
        /// Left null on insert, it becomes false through the database default.
        /// </summary>
        public bool? Löschen { get; set; }
        public int? FirmenNr { get; set; }
    }
}
