/*
 * Finds or creates the chain of Verzeichnisse rows that places a folder path under a main category
 * and, optionally, a subcategory, for one company, address and order. Each level is looked up by
 * its keys and its parent's VerzeichnisGUID. A new row with a fresh GUID is added to the context
 * only when none matches, so repeated calls reuse rows. The overload without a context opens one
 * and saves, while the one taking a context leaves saving to the caller. The deepest row is
 * returned.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using AbgleichVelvelor.Data.ModelDMS;

namespace AbgleichVelvelor.Lib.Logic
{
    using Verzeichnisse = AbgleichVelvelor.Data.ModelDMS.Verzeichnisse;

    internal class VerzeichnisDA
    {
        public static Verzeichnisse SaveVerzeichnis(int firmenNr, string adresseKey, string auftragKey, string hauptkategorieGUID, string unterkategorieGUID, string ordnerPfad)
        {
            using (DBContextDMS dbContext = new DBContextDMS())
            {
                Verzeichnisse result = SaveVerzeichnis(dbContext, firmenNr, adresseKey, auftragKey, hauptkategorieGUID, unterkategorieGUID, ordnerPfad);
                // Only this overload calls SaveChanges; callers of the other overload must save on
                // their own context.
                dbContext.SaveChanges();
                return result;
            }
        }

        /// <summary>
        /// Preconditions are a context, a nonzero company number and a main category GUID that
        /// exists in Hauptkategoriens. A template category must have no address key and no order
        /// key, and any other category needs an address key. A violation throws ArgumentException,
        /// or ArgumentNullException for the context, before anything is added.
        /// </summary>
        public static Verzeichnisse SaveVerzeichnis(DBContextDMS context, int firmenNr, string adresseKey, string auftragKey, string hauptkategorieGUID, string unterkategorieGUID, string ordnerPfad)
        {
            if (context == null)
                throw new ArgumentNullException(nameof(context));
            if (firmenNr == 0)
                throw new ArgumentException("FirmenNr leer", nameof(firmenNr));
            if (string.IsNullOrEmpty(hauptkategorieGUID))
                throw new ArgumentException("HauptkategorieGUID leer", nameof(hauptkategorieGUID));

            var dbHauptkategorie = context.Hauptkategoriens.FirstOrDefault(c => c.HauptkategorieGUID == hauptkategorieGUID);
            if (dbHauptkategorie == null)
                throw new ArgumentException("ungültige HauptkategorieGUID: Die Hauptkategorie mit der GUID " + hauptkategorieGUID + " wurde nicht in der Datenbank gefunden", nameof(hauptkategorieGUID));
            if (dbHauptkategorie.IstVorlage)
            {
                if (!string.IsNullOrEmpty(adresseKey))
                    throw new ArgumentException("Vorlagen-Kategorie: AdresseKey ist nicht leer", nameof(adresseKey));
                if (!string.IsNullOrEmpty(auftragKey))
                    throw new ArgumentException("Vorlagen-Kategorie: AuftragKey nicht leer", nameof(auftragKey));
            }
            else
            {
                if (string.IsNullOrEmpty(adresseKey))
                    throw new ArgumentException("AdresseKey leer", nameof(adresseKey));
            }

            // The top row has no subcategory and no folder name. A null and an empty order key
            // count as equal here, so a row stored with either form matches either.
            var dbRec = context.FindEntity<Verzeichnisse>(c =>
                    c.FirmenNr == firmenNr &&
                    c.AdresseKey == adresseKey &&
                    (c.AuftragKey == auftragKey || (string.IsNullOrEmpty(c.AuftragKey) && string.IsNullOrEmpty(auftragKey))) &&
                    c.HauptkategorieGUID == hauptkategorieGUID &&
                    string.IsNullOrEmpty(c.UnterkategorieGUID) &&
                    string.IsNullOrEmpty(c.OrdnerBezeichnung)
            );
            if (dbRec == null)
            {
                dbRec = new Verzeichnisse()
                {
                    VerzeichnisGUID = Guid.NewGuid().ToString(),
                    FirmenNr = firmenNr,
                    AdresseKey = adresseKey,
                    AuftragKey = auftragKey,
                    HauptkategorieGUID = hauptkategorieGUID
                };
                context.Verzeichnisses.Add(dbRec);
            }
            // Each level's GUID becomes the parent of the next level, which links the subcategory
            // and folder rows into a tree.
            string elternVerzeichnisGUID = dbRec.VerzeichnisGUID;

            // Unterkategorie muss eingetragen werden
            if (!string.IsNullOrEmpty(unterkategorieGUID))
            {
                dbRec = context.FindEntity<Verzeichnisse>(c =>
                    c.FirmenNr == firmenNr &&
                    c.AdresseKey == adresseKey &&
                    (c.AuftragKey == auftragKey || (string.IsNullOrEmpty(c.AuftragKey) && string.IsNullOrEmpty(auftragKey))) &&
                    c.HauptkategorieGUID == hauptkategorieGUID &&
                    c.UnterkategorieGUID == unterkategorieGUID &&
                    string.IsNullOrEmpty(c.OrdnerBezeichnung)
                );
                if (dbRec == null)
                {
                    dbRec = new Verzeichnisse()
                    {
                        VerzeichnisGUID = Guid.NewGuid().ToString(),
                        ElternVerzeichnisGUID = elternVerzeichnisGUID,
                        FirmenNr = firmenNr,
                        AdresseKey = adresseKey,
                        AuftragKey = auftragKey,
                        HauptkategorieGUID = hauptkategorieGUID,
                        UnterkategorieGUID = unterkategorieGUID
                    };
                    context.Verzeichnisses.Add(dbRec);
                }
                elternVerzeichnisGUID = dbRec.VerzeichnisGUID;
            }

            // sind die Ordner vorhanden, wenn der Pfad des Dateiverzeichnisses übergeben wird?
            if (!string.IsNullOrEmpty(ordnerPfad))
            {
                // Splits on backslashes, trims each part and drops empty ones. For example,
                // 'Akten\ Briefe\\Scans' gives Akten, Briefe and Scans, which become three nested
                // rows.
                List<string> ordnerBezeichnungen = ordnerPfad.Split('\\').Select(c => CorrectOrdnerBez(c)).Where(c => !string.IsNullOrEmpty(c)).ToList();
                foreach (string ordnerBezeichnung in ordnerBezeichnungen)
                {
                    // Folder rows are matched by parent GUID and name, so the same name under
                    // different parents yields separate rows. Null and empty subcategory or order
                    // keys count as equal.
                    dbRec = context.FindEntity<Verzeichnisse>(c =>
                        c.FirmenNr == firmenNr &&
                        c.AdresseKey == adresseKey &&
                        (c.AuftragKey == auftragKey || (string.IsNullOrEmpty(c.AuftragKey) && string.IsNullOrEmpty(auftragKey))) &&
                        c.HauptkategorieGUID == hauptkategorieGUID &&
                        (c.UnterkategorieGUID == unterkategorieGUID || (string.IsNullOrEmpty(c.UnterkategorieGUID) && string.IsNullOrEmpty(unterkategorieGUID))) &&
                        c.ElternVerzeichnisGUID == elternVerzeichnisGUID &&
                        c.OrdnerBezeichnung == ordnerBezeichnung
                    );
                    if (dbRec == null)
                    {
                        // On new folder rows, an empty order key or subcategory key is stored as
                        // null.
                        dbRec = new Verzeichnisse()
                        {
                            VerzeichnisGUID = Guid.NewGuid().ToString(),
                            ElternVerzeichnisGUID = elternVerzeichnisGUID,
                            FirmenNr = firmenNr,
                            AdresseKey = adresseKey,
                            AuftragKey = (string.IsNullOrEmpty(auftragKey) ? null : auftragKey),
                            HauptkategorieGUID = hauptkategorieGUID,
                            UnterkategorieGUID = (string.IsNullOrEmpty(unterkategorieGUID) ? null : unterkategorieGUID),
                            OrdnerBezeichnung = ordnerBezeichnung
                        };
                        context.Verzeichnisses.Add(dbRec);
                    }
                    elternVerzeichnisGUID = dbRec.VerzeichnisGUID;
                }
            }
            // Returns the deepest level reached. That is the top row when there is neither a
            // subcategory nor a path, and the last level before the loop when the path holds only
            // separators or blanks.
            return dbRec;
        }

        // Standardisiert die Darstellung des Ordners
        public static string CorrectOrdnerBez(string ordnerBez)
        {
            // Backslashes become slashes and surrounding blanks are trimmed. A blank or null name
            // returns null so the Where above can drop it: '  Briefe ' gives 'Briefe' and '   '
            // gives null.
            string s = (ordnerBez ?? "").Replace(@"\", "/").Trim();
            return string.IsNullOrEmpty(s) ? null : s;
        }

    }
}
