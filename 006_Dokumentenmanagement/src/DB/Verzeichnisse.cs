/*
 * Entity for a directory node in a tree linked by GUIDs. Each node can carry a Hauptkategorie, an
 * Unterkategorie, a parent and its own documents. Navigation properties load lazily, each in its
 * own new context, and are cached per instance. The object setters write the matching GUID back,
 * so the object and the key stay in step. A node counts as a folder when OrdnerBezeichnung is set;
 * the folder path and the folder date are derived from that name and from the chain of parents.
 */
using System.Collections.Generic;
using System.Linq;
using Dokumentenmanagement.Utils;
using System;

namespace Dokumentenmanagement.DB {
    public class Verzeichnisse {
        private Hauptkategorien _Hauptkategorie;
        private Unterkategorien _Unterkategorie;
        private Verzeichnisse _ElternVerzeichnis;
        private List<Verzeichnisse> _UnterVerzeichnisse;
        private List<Dokumente> _Dokumente;

        public long ID { get; set; }
        public string VerzeichnisGUID { get; set; }
        public int FirmenNr { get; set; }
        public string AdresseKey { get; set; }
        public string AuftragKey { get; set; }
        public string HauptkategorieGUID { get; set; }
        public string UnterkategorieGUID { get; set; }
        public string ElternVerzeichnisGUID { get; set; }
        public string OrdnerBezeichnung { get; set; }
        /// <summary>
        /// The lazy load runs through the setter, so if no row matches, HauptkategorieGUID becomes
        /// "".
        /// </summary>
        public Hauptkategorien Hauptkategorie {
            get {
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
        /// <summary>
        /// Same pattern as Hauptkategorie; a failed lookup clears UnterkategorieGUID to "".
        /// </summary>
        public Unterkategorien Unterkategorie {
            get {
                if (_Unterkategorie == null && !string.IsNullOrEmpty(UnterkategorieGUID)) {
                    using (var dbContext = new DokumentenmanagementEntities()) {
                        Unterkategorie = dbContext.Unterkategorien.FirstOrDefault(c => c.UnterkategorieGUID == UnterkategorieGUID);
                    }
                }
                return _Unterkategorie;
            }
            set {
                _Unterkategorie = value;
                UnterkategorieGUID = _Unterkategorie == null ? "" : _Unterkategorie.UnterkategorieGUID;
            }
        }
        /// <summary>
        /// The lazy load runs through the setter, so a missing parent row resets
        /// ElternVerzeichnisGUID to "", and the node then looks like a root.
        /// </summary>
        public Verzeichnisse ElternVerzeichnis {
            get {
                if (_ElternVerzeichnis == null && !string.IsNullOrEmpty(ElternVerzeichnisGUID)) {
                    using (var dbContext = new DokumentenmanagementEntities()) {
                        ElternVerzeichnis = dbContext.Verzeichnisse.FirstOrDefault(c => c.VerzeichnisGUID == ElternVerzeichnisGUID);
                    }
                }
                return _ElternVerzeichnis;
            }
            set {
                _ElternVerzeichnis = value;
                ElternVerzeichnisGUID = _ElternVerzeichnis == null ? "" : _ElternVerzeichnis.VerzeichnisGUID;
            }
        }
        public List<Verzeichnisse> UnterVerzeichnisse {
            get {
                if (_UnterVerzeichnisse == null) {
                    // A node without a GUID cannot have children, so it gets an empty list instead
                    // of a query.
                    if (string.IsNullOrEmpty(VerzeichnisGUID)) {
                        _UnterVerzeichnisse = new List<Verzeichnisse>();
                    } else {
                        using (var dbContext = new DokumentenmanagementEntities()) {
                            // The rows are materialised before sorting because IstOrdner,
                            // OrdnerDatum and Unterkategorie are computed in C#. Non-folders come
                            // first (false sorts before true). Folders follow, newest OrdnerDatum
                            // first; a null date counts as lowest, so undated folders come after
                            // dated ones. Ties are broken by OrdnerBezeichnung and then by
                            // Unterkategorie.Reihenfolge. That last key can load one
                            // Unterkategorie from the database per child.
                            _UnterVerzeichnisse = (from c in dbContext.Verzeichnisse where c.ElternVerzeichnisGUID == VerzeichnisGUID select c).ToList().OrderBy(c => c.IstOrdner).ThenByDescending(c => (c.IstOrdner ? c.OrdnerDatum : null)).ThenBy(c => (c.IstOrdner ? c.OrdnerBezeichnung : null)).ThenBy(c => c.Unterkategorie?.Reihenfolge).ToList();
                        }
                    }
                }
                return _UnterVerzeichnisse;
            }
            set {
                _UnterVerzeichnisse = value;
            }
        }
        /// <summary>
        /// Not cached; every read walks the tree again. Each level's direct children are added
        /// before their own descendants. For example, if A has children B and C, and B has child D,
        /// A gives [B, C, D].
        /// </summary>
        public List<Verzeichnisse> UnterVerzeichnisseRekursiv {
            get {
                var unterverzeichnisse = new List<Verzeichnisse>();

                unterverzeichnisse.AddRange(UnterVerzeichnisse);
                foreach (var item in UnterVerzeichnisse) {
                    unterverzeichnisse.AddRange(item.UnterVerzeichnisseRekursiv);
                }
                return unterverzeichnisse;
            }
        }
        public List<Dokumente> Dokumente {
            get {
                if (_Dokumente == null) {
                    using (var dbContext = new DokumentenmanagementEntities()) {
                        // Two queries: first the document GUIDs from the VerzeichnisseDokumente
                        // link table, then the matching Dokumente rows.
                        var dokGuids = (from c in dbContext.VerzeichnisseDokumente where c.VerzeichnisGUID == VerzeichnisGUID select c.DokumentGUID).ToList();
                        _Dokumente = (from c in dbContext.Dokumente where dokGuids.Contains(c.DokumentGUID) select c).ToList();
                    }
                }
                return _Dokumente;
            }
            set {
                _Dokumente = value;
            }
        }
        /// <summary>
        /// Any non-empty OrdnerBezeichnung makes the node a folder.
        /// </summary>
        public bool IstOrdner { get { return !string.IsNullOrEmpty(OrdnerBezeichnung); } }
        /// <summary>
        /// Joins folder names upwards with backslashes and stops at the first ancestor that is not
        /// a folder. For example, a folder "Akten" under a non-folder root, with child "Briefe",
        /// gives "Akten\Briefe" for the child. Each step can lazy-load a parent.
        /// </summary>
        public string OrdnerPfad {
            get {
                if (!IstOrdner) {
                    return null;
                }

                if (ElternVerzeichnis == null || !ElternVerzeichnis.IstOrdner) {
                    return OrdnerBezeichnung;
                }

                return ElternVerzeichnis.OrdnerPfad + "\\" + OrdnerBezeichnung;
            }
        }
        /// <summary>
        /// Parses the part of OrdnerBezeichnung before the first space as a date, using the current
        /// culture. If that part does not parse, or the name is empty, the result is null; for
        /// example, "Briefe alt" tries "Briefe" and gives null.
        /// </summary>
        public DateTime? OrdnerDatum {
            get {
                if (!string.IsNullOrEmpty(OrdnerBezeichnung)) {
                    var datumString = OrdnerBezeichnung;
                    var trenner = datumString.IndexOf(" ");
                    if (trenner >= 0) {
                        datumString = datumString.Substring(0, trenner);
                    }
                    DateTime? datum;
                    if (DateTime.TryParse(datumString, out var datumTmp)) {
                        datum = datumTmp;
                    } else {
                        datum = null;
                    }
                    return datum;
                } else {
                    return null;
                }
            }
        }
    }
}
