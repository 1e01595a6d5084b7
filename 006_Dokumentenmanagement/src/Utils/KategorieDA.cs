/*
 * Reads and writes main and sub categories through Entity Framework. The load methods open their
 * own context, narrow the query by whichever filters are passed, and return materialized lists.
 * The save methods come in pairs: the overload without a context opens one, delegates to the
 * overload that takes a context, and commits with a single SaveChanges. The context overloads only
 * stage changes, so several saves can share one batch before the caller commits. Both save paths
 * give new entities a GUID and fill an empty CodexID from a number range shared by main and sub
 * categories.
 */
using Dokumentenmanagement.DB;
using System;
using System.Linq;
using System.Data.Entity;

namespace Dokumentenmanagement.Utils
{
    internal class KategorieDA
    {
        /// <summary>
        /// Uses the caller's context, so entries added there but not yet saved are also counted.
        /// </summary>
        private static string GetNextCodexID(DokumentenmanagementEntities context, bool istVorlagenKategorie, bool istInterneKategorie)
        {
            string prefix = istVorlagenKategorie ? "V" : "";
            prefix += istInterneKategorie ? "I" : "E";
            int intTmp;
            // Saved rows are combined with the tracked Local entries, so a category added in this
            // context but not yet saved still reserves its number; codes whose part after the
            // prefix is not an integer are dropped.
            var IDs1 = context.Hauptkategorien.Where(c => !string.IsNullOrEmpty(c.CodexID) && c.CodexID.StartsWith(prefix)).ToList()
                .Union(context.Hauptkategorien.Local.Where(c => !string.IsNullOrEmpty(c.CodexID) && c.CodexID.StartsWith(prefix)))
                .Where(c => int.TryParse(c.CodexID.Substring(prefix.Length), out intTmp))
                .Select(c => int.Parse(c.CodexID.Substring(prefix.Length)));
            // Sub categories are collected the same way, so both tables draw from one number range
            // per prefix and a sub category cannot get a number that a main category with the same
            // prefix already holds.
            var IDs2 = context.Unterkategorien.Where(c => !string.IsNullOrEmpty(c.CodexID) && c.CodexID.StartsWith(prefix)).ToList()
                .Union(context.Unterkategorien.Local.Where(c => !string.IsNullOrEmpty(c.CodexID) && c.CodexID.StartsWith(prefix)))
                .Where(c => int.TryParse(c.CodexID.Substring(prefix.Length), out intTmp))
                .Select(c => int.Parse(c.CodexID.Substring(prefix.Length)));
            // Duplicates between the two sources are removed by the Distinct below.
            var IDs = new System.Collections.Generic.List<int>();
            IDs.AddRange(IDs1);
            IDs.AddRange(IDs2);
            // Counts how many sorted numbers equal their position, which gives the smallest free
            // number from 0 upward and fills gaps: with E00, E01 and E03 the list is 0,1,3,
            // TakeWhile stops at 3 and the result is 2.
            int nextID = IDs.Distinct().OrderBy(c => c).ToList().TakeWhile((c, i) => c == i).Count();
            // The number is padded to two digits, so 2 becomes E02, while 100 and above keep all
            // their digits.
            return prefix + nextID.ToString("00");
        }

        /// <summary>
        /// A filter left null is skipped; for the string filters an empty string matches rows whose
        /// column is null or empty, and any other value must match exactly.
        /// </summary>
        public static System.Collections.Generic.List<Hauptkategorien> LoadHauptkategorien(bool? istVorlage = null, string adressgruppeGUID = null, bool? istIntern = null, bool? nurTextErlaubt = null, 
            string bezeichnung = null, string hauptkategorieGUID = null, string codexID = null)
        {
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                var queryable = context.Hauptkategorien.AsQueryable();
                
                if (istVorlage.HasValue)
                {
                    queryable = queryable.Where(c => c.IstVorlage == istVorlage.Value);
                }
                if (istIntern.HasValue)
                {
                    queryable = queryable.Where(c => c.IstIntern == istIntern.Value);
                }
                if (nurTextErlaubt.HasValue)
                {
                    queryable = queryable.Where(c => c.NurTextErlaubt == nurTextErlaubt.Value);
                }
                if (bezeichnung != null)
                {
                    if (string.IsNullOrEmpty(bezeichnung))
                    {
                        queryable = queryable.Where(c => string.IsNullOrEmpty(c.Bezeichnung));
                    }
                    else
                    {
                        queryable = queryable.Where(c => c.Bezeichnung == bezeichnung);
                    }
                }
                if (hauptkategorieGUID != null)
                {
                    if (string.IsNullOrEmpty(hauptkategorieGUID))
                    {
                        queryable = queryable.Where(c => string.IsNullOrEmpty(c.HauptkategorieGUID));
                    }
                    else
                    {
                        queryable = queryable.Where(c => c.HauptkategorieGUID == hauptkategorieGUID);
                    }
                }
                if (codexID != null)
                {
                    if (string.IsNullOrEmpty(codexID))
                    {
                        queryable = queryable.Where(c => string.IsNullOrEmpty(c.CodexID));
                    }
                    else
                    {
                        queryable = queryable.Where(c => c.CodexID == codexID);
                    }
                }

                // This database order by name is replaced when an address group is given.
                queryable = queryable.OrderBy(c => c.Bezeichnung);
                var hauptkategorien = queryable.ToList();

                // With an address group the result keeps only categories linked to that group, in
                // the order of the link's Reihenfolge; all link rows are loaded and matched in
                // memory.
                if (adressgruppeGUID != null)
                {
                    //bei Dropüown-Liste für Adressgruppen nicht queryable deklarieren, da .Reihenfolge ebenfalls verglichen wird und es nachher nicht mehr hoch und runter gesetzt werden kann.
                    hauptkategorien = context.AdressgruppenHauptkategorien.ToList().
                        Where(ag => ag.AdressgruppeGUID == adressgruppeGUID && hauptkategorien.Any(hk => hk.HauptkategorieGUID == ag.HauptkategorieGUID)).
                        OrderBy(ag => ag.Reihenfolge).Select(ag => hauptkategorien.FirstOrDefault(hk => hk.HauptkategorieGUID == ag.HauptkategorieGUID)).ToList();
                }

                // The entities are returned after the context that loaded them is disposed.
                return hauptkategorien;
            }
        }

        /// <summary>
        /// Uses the same filter rule as LoadHauptkategorien: null skips a filter, an empty string
        /// matches null or empty columns.
        /// </summary>
        public static System.Collections.Generic.List<Unterkategorien> LoadUnterkategorien(bool? istVorlage = null, string hauptkategorieGUID = null, bool? istIntern = null, string bezeichnung = null,
            string unterkategorieGUID = null, string codexID = null)
        {
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                var queryable = context.Unterkategorien.AsQueryable();
                
                if (istVorlage.HasValue)
                {
                    queryable = queryable.Where(c => c.IstVorlage == istVorlage.Value);
                }
                if (hauptkategorieGUID != null)
                {
                    if (string.IsNullOrEmpty(hauptkategorieGUID))
                    {
                        queryable = queryable.Where(c => string.IsNullOrEmpty(c.HauptkategorieGUID));
                    }
                    else
                    {
                        queryable = queryable.Where(c => c.HauptkategorieGUID == hauptkategorieGUID);
                    }
                }
                if (istIntern.HasValue)
                {
                    queryable = queryable.Where(c => c.IstIntern == istIntern.Value);
                }
                if (bezeichnung != null)
                {
                    if (string.IsNullOrEmpty(bezeichnung))
                    {
                        queryable = queryable.Where(c => string.IsNullOrEmpty(c.Bezeichnung));
                    }
                    else
                    {
                        queryable = queryable.Where(c => c.Bezeichnung == bezeichnung);
                    }
                }
                if (unterkategorieGUID != null)
                {
                    if (string.IsNullOrEmpty(unterkategorieGUID))
                    {
                        queryable = queryable.Where(c => string.IsNullOrEmpty(c.UnterkategorieGUID));
                    }
                    else
                    {
                        queryable = queryable.Where(c => c.UnterkategorieGUID == unterkategorieGUID);
                    }
                }
                if (codexID != null)
                {
                    if (string.IsNullOrEmpty(codexID))
                    {
                        queryable = queryable.Where(c => string.IsNullOrEmpty(c.CodexID));
                    }
                    else
                    {
                        queryable = queryable.Where(c => c.CodexID == codexID);
                    }
                }

                // Sorting runs in memory while the context is still open, first by the main
                // category's name, then by Reihenfolge; a sub category whose Hauptkategorie is
                // null sorts under an empty name, so it comes first.
                return queryable.ToList().OrderBy(c => c.Hauptkategorie == null ? "" : c.Hauptkategorie.Bezeichnung).ThenBy(c => c.Reihenfolge).ToList();
            }
        }

        /// <summary>
        /// The category and its address group links are committed together in one SaveChanges.
        /// </summary>
        public static void SaveHauptkategorie(Hauptkategorien hauptkategorie, System.Collections.Generic.List<string> adressgruppenGUIDs = null)
        {
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                SaveHauptkategorie(context, hauptkategorie, adressgruppenGUIDs);
                context.SaveChanges();
            }
        }

        /// <summary>
        /// Only stages changes; nothing reaches the database until the caller calls SaveChanges on
        /// the same context.
        /// </summary>
        public static void SaveHauptkategorie(DokumentenmanagementEntities context, Hauptkategorien hauptkategorie, System.Collections.Generic.List<string> adressgruppenGUIDs = null)
        {
            if (context == null) { throw new ArgumentNullException(nameof(context)); }
            if (hauptkategorie == null) { throw new ArgumentNullException(nameof(hauptkategorie)); }
            if (string.IsNullOrEmpty(hauptkategorie.Bezeichnung)) { throw new ArgumentException("Bezeichnung leer", "hauptkategorie.Bezeichnung"); }
            // A template category may not be restricted to text.
            if (hauptkategorie.IstVorlage && hauptkategorie.NurTextErlaubt) { throw new ArgumentException("hauptkategorie.IstVorlage == true && hauptkategorie.NurTextErlaubt == true", "hauptkategorie.NurTextErlaubt"); }

            // ID 0 marks a new category, which gets a fresh GUID that replaces any the caller set;
            // otherwise the entity is attached as Modified, so all its columns are written.
            if (hauptkategorie.ID == 0)
            {
                hauptkategorie.HauptkategorieGUID = Guid.NewGuid().ToString();
                context.Hauptkategorien.Add(hauptkategorie);
            }
            else
            {
                context.Entry(hauptkategorie).State = EntityState.Modified;
            }

            // The category is already in Local here, but its CodexID is still empty, so
            // GetNextCodexID does not count it.
            if (string.IsNullOrEmpty(hauptkategorie.CodexID))
            {
                // The code is computed against the caller's context, including categories added in
                // the same unsaved batch.
                hauptkategorie.CodexID = GetNextCodexID(context, hauptkategorie.IstVorlage, hauptkategorie.IstIntern);
            }


            // A null list leaves links untouched and an empty list removes every link of this
            // category; links not in the list are deleted and missing ones are added.
            if (adressgruppenGUIDs != null)
            {
                var adressgruppenHauptkategoriensOld = context.AdressgruppenHauptkategorien.Where(c => c.HauptkategorieGUID == hauptkategorie.HauptkategorieGUID).ToList().
                    Where(c => !adressgruppenGUIDs.Contains(c.AdressgruppeGUID)).ToList();
                context.AdressgruppenHauptkategorien.RemoveRange(adressgruppenHauptkategoriensOld);
                foreach (var adressgruppeGUID in adressgruppenGUIDs)
                {
                    // This lookup and the Reihenfolge query below read the database, not Local, so
                    // links staged earlier in the same unsaved batch are not seen.
                    var adressgruppenHauptkategorien = context.AdressgruppenHauptkategorien.FirstOrDefault(c => c.HauptkategorieGUID == hauptkategorie.HauptkategorieGUID && c.AdressgruppeGUID == adressgruppeGUID);
                    if (adressgruppenHauptkategorien == null)
                    {
                        // The new link goes to the end of its group: a null Reihenfolge counts as
                        // 0 and an empty group yields 0 + 1 = 1, so with links at 1, 2 and 5 it
                        // gets 6.
                        adressgruppenHauptkategorien = new AdressgruppenHauptkategorien()
                        {
                            AdressgruppeGUID = adressgruppeGUID,
                            HauptkategorieGUID = hauptkategorie.HauptkategorieGUID,
                            Reihenfolge = context.AdressgruppenHauptkategorien.Where(c => c.AdressgruppeGUID == adressgruppeGUID).Select(c => c.Reihenfolge ?? 0).DefaultIfEmpty().Max() + 1
                        };
                        context.AdressgruppenHauptkategorien.Add(adressgruppenHauptkategorien);
                    }
                }
            }
        }

        /// <summary>
        /// The sub category is committed in its own SaveChanges.
        /// </summary>
        public static void SaveUnterkategorie(Unterkategorien unterkategorie)
        {
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                SaveUnterkategorie(context, unterkategorie);
                context.SaveChanges();
            }
        }

        /// <summary>
        /// Only stages changes, like the main category overload.
        /// </summary>
        public static void SaveUnterkategorie(DokumentenmanagementEntities context, Unterkategorien unterkategorie)
        {
            if (context == null) { throw new ArgumentNullException(nameof(context)); }
            if (unterkategorie == null) { throw new ArgumentNullException(nameof(unterkategorie)); }
            if (string.IsNullOrEmpty(unterkategorie.HauptkategorieGUID)) { throw new ArgumentException("HauptkategorieGUID leer", "unterkategorie.HauptkategorieGUID"); }
            if (string.IsNullOrEmpty(unterkategorie.Bezeichnung)) { throw new ArgumentException("Bezeichnung leer", "unterkategorie.Bezeichnung"); }

            // The parent is looked up in the database, so a main category staged in this context
            // but not yet saved is not found and the save throws.
            var hauptkategorie = context.Hauptkategorien.FirstOrDefault(c => c.HauptkategorieGUID == unterkategorie.HauptkategorieGUID);
            if (hauptkategorie == null) { throw new ArgumentException("ungültige HauptkategorieGUID: Die Hauptkategorie mit der GUID " + unterkategorie.HauptkategorieGUID + " wurde nicht in der Datenbank gefunden", "unterkategorie.HauptkategorieGUID"); }
            // Template status must match the parent; IstIntern is not compared.
            if (unterkategorie.IstVorlage != hauptkategorie.IstVorlage) { throw new ArgumentException("ungültige HauptkategorieGUID: Die Hauptkategorie '" + hauptkategorie.Bezeichnung + "' mit der GUID " + unterkategorie.HauptkategorieGUID + " ist " + (hauptkategorie.IstVorlage ? "eine" : "keine") + " Vorlagen-Kategorie", "unterkategorie.HauptkategorieGUID"); }

            if (unterkategorie.ID == 0)
            {
                unterkategorie.UnterkategorieGUID = Guid.NewGuid().ToString();
                // A new sub category is placed after its siblings under the same main category:
                // siblings at 1 and 3 give 4, none gives 1.
                unterkategorie.Reihenfolge = context.Unterkategorien.Where(c => c.HauptkategorieGUID == unterkategorie.HauptkategorieGUID).Select(c => c.Reihenfolge ?? 0).DefaultIfEmpty().Max() + 1;
                context.Unterkategorien.Add(unterkategorie);
            }
            else
            {
                context.Entry(unterkategorie).State = EntityState.Modified;
            }

            // Draws from the same counter as main categories with the same prefix.
            if (string.IsNullOrEmpty(unterkategorie.CodexID))
            {
                unterkategorie.CodexID = GetNextCodexID(context, unterkategorie.IstVorlage, unterkategorie.IstIntern);
            }
        }
    }
}
