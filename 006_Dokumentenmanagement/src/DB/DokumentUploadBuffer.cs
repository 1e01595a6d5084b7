namespace Dokumentenmanagement.DB {

    /// <summary>
    /// Holds raw document bytes per document GUID until they are moved to storage.
    /// </summary>
    public class DokumentUploadBuffer : IDokumentBuffer {
        public long ID { get; set; }
        public string DokumentGUID { get; set; }
        public byte[] Content { get; set; }
    }
}
