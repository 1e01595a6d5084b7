using System;
using System.Collections.Generic;
using System.Linq;
using Dokumentenmanagement.DB;
using LinqKit;

namespace Dokumentenmanagement.Utils
{
    /// <summary>
    /// Datenzugriffsschicht für Verzeichnisse.
    /// </summary>
    public class VerzeichnisDA
    {
        /// <summary>
        /// Ruft eine Liste der gewünschten Verzeichnisse ab.
        /// </summary>
        /// <remarks>
        /// Parameter, die auf NULL gesetzt sind, bleiben bei der Abfrage unberücksichtigt
        /// Für <paramref name="verzeichnisGUID"/> und <paramref name="adresseKey"/> gilt: Ist der Parameter eine leere Zeichenfolge (und nicht NULL), so erfolgt ein Filter auf ein NULL-Wert in der Datenbank.
        /// </remarks>
        /// <param name="id">die id des gewünschten Verzeichnisses oder NULL für alle</param>
        /// <param name="verzeichnisGUID">die VerzeichnisGUID des gewünschten Verzeichnisses oder NULL für alle</param>
        /// <param name="firmenNr">die Firmennummer des gewünschten Verzeichnisses oder NULL für alle</param>
        /// <param name="adresseKey">der AdresseKey der gewünschten Verzeichnisse oder NULL für alle</param>
        /// <param name="auftragKey">der AuftragKey der gewünschten Verzeichnisse oder NULL für alle</param>
        /// <param name="hauptkategorieGUID">die HauptkategorieGUID der gewünschten Verzeichnisse oder NULL für alle</param>
        /// <param name="unterkategorieGUID">die UnterkategorieGUID der gewünschten Verzeichnisse oder NULL für alle</param>
        /// <param name="elternVerzeichnisGUID">die ElternVerzeichnisGUID der gewünschten Verzeichnisse oder NULL für alle</param>
        /// <param name="ordnerBezeichnung">die OrdnerBezeichnung der gewünschten Verzeichnisse oder NULL für alle</param>
        /// <param name="istOrdner">Filter auf Verzeichnisse, die Ordner sind bzw. nicht Ordner sind (oder NULL für alle)</param>
        /// <param name="elternVerzeichnisIstOrdner">Filter auf Verzeichnisse, deren übergeordnetes Verzeichnisse Ordner ist bzw. nicht ist (oder NULL für alle)</param>
        public static List<Verzeichnisse> LoadVerzeichnisse(int? id = null, string verzeichnisGUID = null, int? firmenNr = null, string adresseKey = null, string auftragKey = null, string hauptkategorieGUID = null, string unterkategorieGUID = null, string elternVerzeichnisGUID = null, string ordnerBezeichnung = null, bool? istOrdner = null, bool? elternVerzeichnisIstOrdner = null)
        {
            // Each call opens and disposes its own context, so the returned entities are detached
            // and lazy navigation properties cannot be loaded after return.
            using (DokumentenmanagementEntities ctx = new DokumentenmanagementEntities())
            {
                var q = ctx.Verzeichnisse.AsQueryable();
                if (id != null)
                {
                    q = q.Where(c => c.ID == id.Value);
                }
                if (verzeichnisGUID != null)
                {
                    // Inside this branch the value can only be the empty string, which by the
                    // documented rule means "match rows whose column is NULL or empty".
                    if (string.IsNullOrEmpty(verzeichnisGUID))
                    {
                        q = q.Where(c => string.IsNullOrEmpty(c.VerzeichnisGUID));
                    }
                    else
                    {
                        q = q.Where(c => c.VerzeichnisGUID == verzeichnisGUID);
                    }
                }
                if (firmenNr != null)
                {
                    q = q.Where(c => c.FirmenNr == firmenNr.Value);
                }
                if (adresseKey != null)
                {
                    if (string.IsNullOrEmpty(adresseKey))
                    {
                        q = q.Where(c => string.IsNullOrEmpty(c.AdresseKey));
                    }
                    else
                    {
                        q = q.Where(c => c.AdresseKey == adresseKey);
                    }
                }
                if (auftragKey != null)
                {
                    if (string.IsNullOrEmpty(auftragKey))
                    {
                        q = q.Where(c => string.IsNullOrEmpty(c.AuftragKey));
                    }
                    else
                    {
                        q = q.Where(c => c.AuftragKey == auftragKey);
                    }
                }
                if (hauptkategorieGUID != null)
                {
                    if (string.IsNullOrEmpty(hauptkategorieGUID))
                    {
                        q = q.Where(c => string.IsNullOrEmpty(c.HauptkategorieGUID));
                    }
                    else
                    {
                        q = q.Where(c => c.HauptkategorieGUID == hauptkategorieGUID);
                    }
                }
                if (unterkategorieGUID != null)
                {
                    if (string.IsNullOrEmpty(unterkategorieGUID))
                    {
                        q = q.Where(c => string.IsNullOrEmpty(c.UnterkategorieGUID));
                    }
                    else
                    {
                        q = q.Where(c => c.UnterkategorieGUID == unterkategorieGUID);
                    }
                }
                if (elternVerzeichnisGUID != null)
                {
                    if (string.IsNullOrEmpty(elternVerzeichnisGUID))
                    {
                        q = q.Where(c => string.IsNullOrEmpty(c.ElternVerzeichnisGUID));
                    }
                    else
                    {
                        q = q.Where(c => c.ElternVerzeichnisGUID == elternVerzeichnisGUID);
                    }
                }
                if (ordnerBezeichnung != null)
                {
                    if (string.IsNullOrEmpty(ordnerBezeichnung))
                    {
                        q = q.Where(c => string.IsNullOrEmpty(c.OrdnerBezeichnung));
                    }
                    else
                    {
                        q = q.Where(c => c.OrdnerBezeichnung == ordnerBezeichnung);
                    }
                }
                if (istOrdner != null)
                {
                    // A directory counts as a folder exactly when OrdnerBezeichnung is not empty;
                    // istOrdner filters on that same rule, so it also reaches the server.
                    q = q.Where(c => !string.IsNullOrEmpty(c.OrdnerBezeichnung) == istOrdner.Value);
                }
                // The query runs here, and the parent-folder filter below runs in memory because
                // it reads ElternVerzeichnis.IstOrdner, a property that cannot be translated into
                // SQL.
                var res = q.ToList();
                if (elternVerzeichnisIstOrdner != null)
                {
                    // A directory with no parent counts as "parent is not a folder", so root
                    // entries pass a filter for false.
                    res = res.Where(c => (c.ElternVerzeichnis != null && c.ElternVerzeichnis.IstOrdner) == elternVerzeichnisIstOrdner.Value).ToList();
                }
                return res;
            }
        }

        /// <summary>
        /// Liefert eine Liste der Unterordner der Hauptkategorie.
        /// </summary>
        /// <param name="firmenNr">Firmennummer</param>
        /// <param name="hauptkategorieGUID">Hauptkategorie-GUID</param>
        /// <param name="adresseKey">Adresse-Key</param>
        /// <param name="auftragKey">Auftrag-Key</param>
        /// <param name="rekursiv">Gibt an, ob rekursiv alle Unterordner inbegriffen werden sollen</param>
        /// <returns>Liste der Hauptkategorien-Ordner</returns>
        public static List<DB.Verzeichnisse> LoadHauptkategorienOrdner(int firmenNr, string hauptkategorieGUID, string adresseKey, string auftragKey, bool rekursiv = false)
        {
            // Non-recursive mode keeps only folders that hang directly under the main category: no
            // subcategory, and a parent that is not itself a folder.
            bool istOrdner = true;
            string unterkategorieGUID = null;
            bool? elternVerzeichnisIstOrdner = null;
            if (!rekursiv)
            {
                unterkategorieGUID = "";
                elternVerzeichnisIstOrdner = false;
            }
            // An empty auftragKey would filter on NULL order keys, so it becomes null here, which
            // drops the order filter altogether and returns folders of every order.
            if (string.IsNullOrEmpty(auftragKey))
            {
                auftragKey = null;
            }
            // Newest OrdnerDatum first; folders with the same date are sorted by name.
            return LoadVerzeichnisse(null, null, firmenNr, adresseKey, auftragKey, hauptkategorieGUID, unterkategorieGUID, null, null, istOrdner, elternVerzeichnisIstOrdner).OrderByDescending(c => c.OrdnerDatum).ThenBy(c => c.OrdnerBezeichnung).ToList();
        }

        /// <summary>
        /// Liefert eine Liste der Unterordner der Unterkategorie.
        /// </summary>
        /// <param name="firmenNr">Firmennummer</param>
        /// <param name="unterkategorieGUID">Unterkategorie-GUID</param>
        /// <param name="adresseKey">Adresse-Key</param>
        /// <param name="auftragKey">Auftrag-Key</param>
        /// <param name="rekursiv">Gibt an, ob rekursiv alle Unterordner inbegriffen werden sollen</param>
        /// <returns>Liste der Unterkategorien-Ordner</returns>
        public static List<DB.Verzeichnisse> LoadUnterkategorienOrdner(int firmenNr, string unterkategorieGUID, string adresseKey, string auftragKey, bool rekursiv = false)
        {
            bool istOrdner = true;
            bool? elternVerzeichnisIstOrdner = null;
            // Non-recursive mode keeps only the first folder level under the subcategory, whose
            // parent is the subcategory entry rather than another folder.
            if (!rekursiv)
            {
                elternVerzeichnisIstOrdner = false;
            }
            // As above, an empty auftragKey removes the order filter instead of matching entries
            // without an order.
            if (string.IsNullOrEmpty(auftragKey))
            {
                auftragKey = null;
            }
            return LoadVerzeichnisse(null, null, firmenNr, adresseKey, auftragKey, null, unterkategorieGUID, null, null, istOrdner, elternVerzeichnisIstOrdner).OrderByDescending(c => c.OrdnerDatum).ThenBy(c => c.OrdnerBezeichnung).ToList();
        }

        /// <summary>
        /// Speichert das Verzeichnis in der Datenbank
        /// </summary>
        public static Verzeichnisse SaveVerzeichnis(int firmenNr, string adresseKey, string auftragKey, string hauptkategorieGUID, string unterkategorieGUID, string ordnerPfad)
        {
            using (DokumentenmanagementEntities ctx = new DokumentenmanagementEntities())
            {
                var returnValue = SaveVerzeichnis(ctx, firmenNr, adresseKey, auftragKey, hauptkategorieGUID, unterkategorieGUID, ordnerPfad);
                ctx.SaveChanges();
                return returnValue;
            }
        }

        /// <summary>
        /// Speichert das Verzeichnis in der Datenbank
        /// </summary>
        public static Verzeichnisse SaveVerzeichnis(DokumentenmanagementEntities context, int firmenNr, string adresseKey, string auftragKey, string hauptkategorieGUID, string unterkategorieGUID, string ordnerPfad)
        {
            if (context == null)
            {
                throw new ArgumentNullException("context");
            }
            if (firmenNr == 0)
            {
                throw new ArgumentException("FirmenNr leer", "firmenNr");
            }
            if (string.IsNullOrEmpty(hauptkategorieGUID))
            {
                throw new ArgumentException("HauptkategorieGUID leer", "hauptkategorieGUID");
            }
            var hk = context.Hauptkategorien.FirstOrDefault(c => c.HauptkategorieGUID == hauptkategorieGUID);
            if (hk == null)
            {
                throw new ArgumentException("ungültige HauptkategorieGUID: Die Hauptkategorie mit der GUID " + hauptkategorieGUID + " wurde nicht in der Datenbank gefunden", "hauptkategorieGUID");
            }
            // Template categories must not be tied to an address or order; every other category
            // needs an address.
            if (hk.IstVorlage)
            {
                if (!string.IsNullOrEmpty(adresseKey))
                {
                    throw new ArgumentException("Vorlagen-Kategorie: AdresseKey ist nicht leer", "adresseKey");
                }
                if (!string.IsNullOrEmpty(auftragKey))
                {
                    throw new ArgumentException("Vorlagen-Kategorie: AuftragKey nicht leer", "auftragKey");
                }
            }
            else if (string.IsNullOrEmpty(adresseKey))
            {
                throw new ArgumentException("AdresseKey leer", "adresseKey");
            }
            // The AuftragKey test treats null and empty as equal, so an entry stored with either
            // value is found again for a null or empty key.
            var rootE = context.FindEntity<Verzeichnisse>(c => c.FirmenNr == firmenNr && c.AdresseKey == adresseKey && (c.AuftragKey == auftragKey || (string.IsNullOrEmpty(c.AuftragKey) && string.IsNullOrEmpty(auftragKey))) && c.HauptkategorieGUID == hauptkategorieGUID && string.IsNullOrEmpty(c.UnterkategorieGUID) && string.IsNullOrEmpty(c.OrdnerBezeichnung));
            if (rootE == null)
            {
                // New entries are only added to the context here, and later lookups in the same
                // call find them only if FindEntity also checks entities that are added but not
                // yet saved.
                rootE = new Verzeichnisse
                {
                    VerzeichnisGUID = Guid.NewGuid().ToString(),
                    FirmenNr = firmenNr,
                    AdresseKey = adresseKey,
                    AuftragKey = auftragKey,
                    HauptkategorieGUID = hauptkategorieGUID
                };
                context.Verzeichnisse.Add(rootE);
            }
            var elternGUID = rootE.VerzeichnisGUID;
            var aktuellesVerzeichnis = rootE;
            // Without a subcategory, folders hang directly under the main category root.
            if (!string.IsNullOrEmpty(unterkategorieGUID))
            {
                var ukE = context.FindEntity<Verzeichnisse>(c => c.FirmenNr == firmenNr && c.AdresseKey == adresseKey && (c.AuftragKey == auftragKey || (string.IsNullOrEmpty(c.AuftragKey) && string.IsNullOrEmpty(auftragKey))) && c.HauptkategorieGUID == hauptkategorieGUID && c.UnterkategorieGUID == unterkategorieGUID && string.IsNullOrEmpty(c.OrdnerBezeichnung));
                if (ukE == null)
                {
                    ukE = new Verzeichnisse
                    {
                        VerzeichnisGUID = Guid.NewGuid().ToString(),
                        ElternVerzeichnisGUID = elternGUID,
                        FirmenNr = firmenNr,
                        AdresseKey = adresseKey,
                        AuftragKey = auftragKey,
                        HauptkategorieGUID = hauptkategorieGUID,
                        UnterkategorieGUID = unterkategorieGUID,
                    };
                    context.Verzeichnisse.Add(ukE);
                }
                elternGUID = ukE.VerzeichnisGUID;
                aktuellesVerzeichnis = ukE;
            }
            if (!string.IsNullOrEmpty(ordnerPfad))
            {
                // Path segments are split on backslash and trimmed, and empty segments are
                // skipped, so "A\\\\ B\\" gives the folders "A" and "B" nested in that order.
                foreach (var ob in ordnerPfad.Split('\\').Select(c => CorrectOrdnerBez(c)).Where(c => !string.IsNullOrEmpty(c)).ToList())
                {
                    var obE = context.FindEntity<Verzeichnisse>(c => c.FirmenNr == firmenNr && c.AdresseKey == adresseKey && (c.AuftragKey == auftragKey || (string.IsNullOrEmpty(c.AuftragKey) && string.IsNullOrEmpty(auftragKey))) && c.HauptkategorieGUID == hauptkategorieGUID && (c.UnterkategorieGUID == unterkategorieGUID || (string.IsNullOrEmpty(c.UnterkategorieGUID) && string.IsNullOrEmpty(unterkategorieGUID))) && c.ElternVerzeichnisGUID == elternGUID && c.OrdnerBezeichnung == ob);
                    if (obE == null)
                    {
                        obE = new Verzeichnisse
                        {
                            VerzeichnisGUID = Guid.NewGuid().ToString(),
                            ElternVerzeichnisGUID = elternGUID,
                            FirmenNr = firmenNr,
                            AdresseKey = adresseKey,
                            AuftragKey = string.IsNullOrEmpty(auftragKey) ? null : auftragKey,
                            HauptkategorieGUID = hauptkategorieGUID,
                            UnterkategorieGUID = string.IsNullOrEmpty(unterkategorieGUID) ? null : unterkategorieGUID,
                            OrdnerBezeichnung = ob
                        };
                        context.Verzeichnisse.Add(obE);
                    }
                    elternGUID = obE.VerzeichnisGUID;
                    aktuellesVerzeichnis = obE;
                }
            }
            return aktuellesVerzeichnis;
        }


        /// <summary>
        /// Löscht das angegebene Verzeichnis aus der Datenbank, falls möglich.
        /// </summary>
        /// <param name="verzeichnisGUID">Verzeichnis-GUID</param>
        /// <param name="ordnerLöschenErlaubt">Gibt an, ob ein Ordner gelöscht werden darf</param>
        /// <returns>TRUE, wenn das Verzeichnis in der Datenbank gelöscht wurde, ansonsten FALSE</returns>
        public static bool DeleteVerzeichnis(string verzeichnisGUID, bool ordnerLöschenErlaubt = true)
        {
            using (DokumentenmanagementEntities ctx = new DokumentenmanagementEntities())
            {
                var returnValue = DeleteVerzeichnis(ctx, verzeichnisGUID, ordnerLöschenErlaubt);
                ctx.SaveChanges();
                return returnValue;
            }
        }

        /// <summary>
        /// Löscht das angegebene Verzeichnis aus der Datenbank, falls möglich.
        /// </summary>
        /// <param name="context">Entity-Context</param>
        /// <param name="verzeichnisGUID">Verzeichnis-GUID</param>
        /// <param name="ordnerLöschenErlaubt">Gibt an, ob ein Ordner gelöscht werden darf</param>
        /// <returns>TRUE, wenn das Verzeichnis in der Datenbank gelöscht wurde, ansonsten FALSE</returns>
        public static bool DeleteVerzeichnis(DokumentenmanagementEntities context, string verzeichnisGUID, bool ordnerLöschenErlaubt)
        {
            if (context == null)
            {
                throw new ArgumentNullException("context");
            }
            var v = context.FindEntity<Verzeichnisse>(c => c.VerzeichnisGUID == verzeichnisGUID);
            if (v == null)
            {
                return false;
            }
            if (!ordnerLöschenErlaubt && v.IstOrdner)
            {
                return false;
            }
            // An entry that still has child directories or linked documents is kept and false is
            // returned.
            if (context.FindEntities<Verzeichnisse>(c => c.ElternVerzeichnisGUID == verzeichnisGUID).Count() != 0)
            {
                return false;
            }
            if (context.FindEntities<VerzeichnisseDokumente>(c => c.VerzeichnisGUID == verzeichnisGUID).Count() != 0)
            {
                return false;
            }
            context.Verzeichnisse.Remove(v);
            // The parent is checked in the same context before SaveChanges; the parent check
            // counts the child removed above as gone only if FindEntities leaves out entities
            // marked deleted in the context.
            if (!string.IsNullOrEmpty(v.ElternVerzeichnisGUID))
            {
                // The parent's result is ignored; the return value reports only the requested
                // entry.
                DeleteVerzeichnis(context, v.ElternVerzeichnisGUID, false);
            }
            return true;
        }

        /// <summary>
        /// Korrigiert die Ordnerbezeichnung: führt ein Trim auf die Eingabe aus und liefert einen whitespace-String als NULL zurück.
        /// </summary>
        /// <param name="ordnerBez">Eingabewert</param>
        /// <returns>die korrigierte Ordnerbezeichnung</returns>
        public static string CorrectOrdnerBez(string ordnerBez)
        {
            // A backslash inside a single name becomes "/" so it cannot later be read as a path
            // separator; null, empty and whitespace all give null.
            string returnValue = (ordnerBez ?? "").Replace("\\", "/").Trim();
            if (!string.IsNullOrEmpty(returnValue))
            {
                return returnValue;
            }
            return null;
        }
    }
}
