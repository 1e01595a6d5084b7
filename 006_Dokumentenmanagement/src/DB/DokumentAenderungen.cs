/*
 * Change-log record noting who changed the document with this GUID, and optionally when.
 */
using System;

namespace Dokumentenmanagement.DB
{
    public class DokumentAenderungen
    {
        public Int64 ID { get; set; }
        public string DokumentGUID { get; set; }
        public string GeaendertDurch { get; set; }
        public DateTime? GeaendertAm { get; set; }

    }
}
