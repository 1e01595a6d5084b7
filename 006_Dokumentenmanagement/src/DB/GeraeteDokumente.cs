/*
 * Link row between a Geraet and a Dokument by GUID, with a FileItem string.
 */
namespace Dokumentenmanagement.DB {
    public class GeraeteDokumente {
        public long ID { get; set; }
        public string GeraetGUID { get; set; }
        public string DokumentGUID { get; set; }
        public string FileItem { get; set; }
    }
}
