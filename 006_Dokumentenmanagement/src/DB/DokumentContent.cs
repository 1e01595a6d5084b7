/*
 * Holds a document's stored bytes, keyed by the document GUID.
 */
using System;

namespace Dokumentenmanagement.DB
{
    public class DokumentContent
    {
        public Int64 ID { get; set; }
        public string DokumentGUID { get; set; }
        public byte[] Content { get; set; }

    }
}
