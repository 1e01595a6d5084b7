/*
 * Entity for an Unterkategorie whose parent Hauptkategorie is lazy-loaded by GUID. Setting the
 * parent object also keeps the GUID in step with it.
 */
using System.Linq;

namespace Dokumentenmanagement.DB {
    public class Unterkategorien {
        private Hauptkategorien _Hauptkategorie;

        public long ID { get; set; }
        public string Bezeichnung { get; set; }
        public string HauptkategorieGUID { get; set; }
        public string UnterkategorieGUID { get; set; }
        public string CodexID { get; set; }
        public byte[] Icon { get; set; }
        public int? Reihenfolge { get; set; }
        public bool IstIntern { get; set; }
        public bool IstVorlage { get; set; }

        public Hauptkategorien Hauptkategorie {
            get {
                // Loads only when nothing is cached and a GUID is set. The load goes through the
                // setter, so if no row matches, the getter returns null and HauptkategorieGUID is
                // reset to "".
                if (_Hauptkategorie == null && !string.IsNullOrEmpty(HauptkategorieGUID)) {
                    using (var dbContext = new DokumentenmanagementEntities()) {
                        Hauptkategorie = dbContext.Hauptkategorien.FirstOrDefault(c => c.HauptkategorieGUID == HauptkategorieGUID);
                    }
                }
                return _Hauptkategorie;
            }
            set {
                _Hauptkategorie = value;
                HauptkategorieGUID = _Hauptkategorie == null ? "" : _Hauptkategorie.HauptkategorieGUID;
            }
        }
    }
}
