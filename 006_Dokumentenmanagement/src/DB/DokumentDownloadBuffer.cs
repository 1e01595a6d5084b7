using System;

namespace Dokumentenmanagement.DB
{
    /// <summary>
    /// Buffered copy of a document's content, used for downloads.
    /// </summary>
    public class DokumentDownloadBuffer : IDokumentBuffer
    {
        public Int64 ID { get; set; }
        public string DokumentGUID { get; set; }
        /// <summary>
        /// Datei als {byte[]}-Array insgesamt speichern.
        /// </summary>
        public byte[] Content { get; set; }

    }
}
