/*
 * Entity row that ties a GUID and a CodexID to a Bezeichnung.
 */
namespace Dokumentenmanagement.DB {
    public class Geraete {
        public long ID { get; set; }
        public string GeraetGUID { get; set; }
        public string Bezeichnung { get; set; }
        public string CodexID { get; set; }
    }
}
