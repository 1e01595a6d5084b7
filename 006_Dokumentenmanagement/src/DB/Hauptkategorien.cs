/*
 * Entity for a Hauptkategorie whose related Adressgruppen and Unterkategorien are lazy-loaded by
 * GUID. Each list getter opens its own short-lived context, caches the result in a private field
 * and returns that same list on later reads. Because the model mapping ignores list-typed
 * properties, the lists are never columns and are never saved with the entity.
 */
using System.Linq;
using System.Collections.Generic;

namespace Dokumentenmanagement.DB {
    public class Hauptkategorien {
        private List<Adressgruppen> _Adressgruppen;
        private List<Unterkategorien> _Unterkategorien;

        public long ID { get; set; }
        public string HauptkategorieGUID { get; set; }
        public string Bezeichnung { get; set; }
        public string CodexID { get; set; }
        public bool NurTextErlaubt { get; set; }
        public bool DruckenErlaubt { get; set; }
        public byte[] Icon { get; set; }
        public bool KonfigErlaubt { get; set; }
        public bool IstIntern { get; set; }
        public bool IstVorlage { get; set; }

        /// <summary>
        /// The Adressgruppen are found with two queries: first the GUIDs from the
        /// AdressgruppenHauptkategorien link table, then the matching Adressgruppen rows. Setting
        /// the property to null makes the next read load it again from the database.
        /// </summary>
        public List<Adressgruppen> Adressgruppen {
            get {
                if (_Adressgruppen == null) {
                    using (var dbContext = new DokumentenmanagementEntities()) {
                        var adressgruppenGUIDs = (from c in dbContext.AdressgruppenHauptkategorien
                                                  where c.HauptkategorieGUID == HauptkategorieGUID
                                                  select c.AdressgruppeGUID).ToList();
                        _Adressgruppen = (from c in dbContext.Adressgruppen
                                          where adressgruppenGUIDs.Contains(c.AdressgruppeGUID)
                                          select c).ToList();
                    }
                }
                return _Adressgruppen;
            }
            set { _Adressgruppen = value; }
        }

        /// <summary>
        /// The list is sorted by Reihenfolge in the database query. It is cached on first read, so
        /// later changes in the database are not seen.
        /// </summary>
        public List<Unterkategorien> Unterkategorien {
            get {
                if (_Unterkategorien == null) {
                    using (var dbContext = new DokumentenmanagementEntities()) {
                        _Unterkategorien = (from c in dbContext.Unterkategorien where c.HauptkategorieGUID == HauptkategorieGUID orderby c.Reihenfolge select c).ToList();
                    }
                }
                return _Unterkategorien;
            }
            set { _Unterkategorien = value; }
        }
    }
}
