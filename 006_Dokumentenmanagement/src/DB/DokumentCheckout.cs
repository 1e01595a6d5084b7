/*
 * Checkout record for a document GUID, giving who checked it out, when if known, and from which
 * computer and program.
 */
using System;

namespace Dokumentenmanagement.DB
{
    public class DokumentCheckout
    {
        public Int64 ID { get; set; }
        public string DokumentGUID { get; set; }
        public string AusgechecktDurch { get; set; }
        public DateTime? AusgechecktAm { get; set; }
        public string Computer { get; set; }
        public string Programm { get; set; }

    }
}
