/*
 * Link row that assigns a Dokument to a Mitarbeiter by their GUIDs.
 */
namespace Dokumentenmanagement.DB {
    public class MitarbeiterDokumente {
        public long ID { get; set; }
        public string DokumentGUID { get; set; }
        public string MitarbeiterGUID { get; set; }
    }
}
