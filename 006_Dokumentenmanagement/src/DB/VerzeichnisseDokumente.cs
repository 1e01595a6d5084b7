/*
 * Link row between a Verzeichnis and a Dokument, with both ends lazy-loaded by GUID through their
 * setters. Each load uses its own context and is cached on the instance.
 */
using System.Linq;

namespace Dokumentenmanagement.DB {
    public class VerzeichnisseDokumente {
        private Dokumente _Dokument;
        private Verzeichnisse _Verzeichnis;

        public long ID { get; set; }
        public string DokumentGUID { get; set; }
        public string VerzeichnisGUID { get; set; }

        public Dokumente Dokument {
            get {
                // Loads only when nothing is cached and a GUID is set. The result goes through the
                // setter, so if no Dokument matches, DokumentGUID is reset to "".
                if (_Dokument == null && !string.IsNullOrEmpty(DokumentGUID)) {
                    using (var dbContext = new DokumentenmanagementEntities()) {
                        Dokument = dbContext.Dokumente.FirstOrDefault(c => c.DokumentGUID == DokumentGUID);
                    }
                }
                return _Dokument;
            }
            set {
                _Dokument = value;
                DokumentGUID = _Dokument == null ? "" : _Dokument.DokumentGUID;
            }
        }
        public Verzeichnisse Verzeichnis {
            get {
                // Same pattern as Dokument: a failed lookup leaves the property null and clears
                // VerzeichnisGUID to "".
                if (_Verzeichnis == null && !string.IsNullOrEmpty(VerzeichnisGUID)) {
                    using (var dbContext = new DokumentenmanagementEntities()) {
                        Verzeichnis = dbContext.Verzeichnisse.FirstOrDefault(c => c.VerzeichnisGUID == VerzeichnisGUID);
                    }
                }
                return _Verzeichnis;
            }
            set {
                _Verzeichnis = value;
                VerzeichnisGUID = _Verzeichnis == null ? "" : _Verzeichnis.VerzeichnisGUID;
            }
        }
    }
}
