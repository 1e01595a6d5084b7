/*
 * Buffer row for thumbnail bytes; it has the same shape as DokumentUploadBuffer.
 */
namespace Dokumentenmanagement.DB {
    public class ThumbUploadBuffer : IDokumentBuffer {
        public long ID { get; set; }
        public string DokumentGUID { get; set; }
        public byte[] Content { get; set; }
    }
}
