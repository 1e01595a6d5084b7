/*
 * Shared shape of the upload buffer rows: an ID, a DokumentGUID and the raw Content bytes.
 */
namespace Dokumentenmanagement.DB {
    public interface IDokumentBuffer {
        long ID { get; set; }
        string DokumentGUID { get; set; }
        byte[] Content { get; set; }
    }
}
