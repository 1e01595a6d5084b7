/*
 * Reads, stores, deletes, copies and moves document records of the document-management database,
 * and shares them with employees through sync buffers. Reads go through LoadDokumente, which turns
 * optional filters into a parameterized SQL condition for LoadDokumenteBySQL;
 * VerzeichnisStrukturEinlesen then links the loaded placements into a directory tree. Writes go
 * through SaveDokument, which extracts text (optionally after OCR), stores the file on disk or as
 * a DokumentContent row via SaveDokumentContent, and queues a history entry. Many public
 * operations come in pairs: one overload opens its own DokumentenmanagementEntities and calls
 * SaveChanges, and the other only queues changes on a caller's context so several steps commit
 * together. Move and copy build on the other operations: MoveDokument uses PlaceDokument and
 * DeleteDokumentAt, and CopyDokument uses Filename, SaveDokument and PlaceDokument.
 */
using Dokumentenmanagement.DB;
using Dokumentenmanagement.Logging;
using MsgReader.Outlook;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Entity;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices.WindowsRuntime;
using Common.CS.Utils;

namespace Dokumentenmanagement.Utils
{
    /// <summary>
    /// Static-only class with no fields of its own; every method works on a context passed in or on
    /// one it opens and disposes itself. Shared settings such as directories, storage modes, user
    /// and application name are read from CodexSSt.
    /// </summary>
    public class DokumentDA
    {
        #region Datenbank --> Programm
        /// <summary>
        /// Flat row shape for the query in LoadDokumenteBySQL: each property name equals a column
        /// alias there (d_ for Dokumente, v_ for Verzeichnisse, vd_ for the link table), which is
        /// how query columns land in properties. ToVerzDok then splits one row into the three
        /// entity objects.
        /// </summary>
        private class VerzeichnisseDokumenteFlat
        {
            public string d_Bezeichnung { get; set; }
            public string d_DokumentGUID { get; set; }
            public DateTime? d_ErstelltAm { get; set; }
            public string d_ErstelltDurch { get; set; }
            public string d_Filename { get; set; }
            public string d_FilenameMitPfad { get; set; }
            public long d_ID { get; set; }
            public bool d_InDBGespeichert { get; set; }
            public string d_Schlagworte { get; set; }
            public string d_Volltext { get; set; }
            public string d_BearbStatus { get; set; }
            public string d_DatenQuelle { get; set; }
            public string v_AdresseKey { get; set; }
            public string v_AuftragKey { get; set; }
            public string v_ElternVerzeichnisGUID { get; set; }
            public int v_FirmenNr { get; set; }
            public string v_HauptkategorieGUID { get; set; }
            public long v_ID { get; set; }
            public string v_OrdnerBezeichnung { get; set; }
            public string v_UnterkategorieGUID { get; set; }
            public string v_VerzeichnisGUID { get; set; }
            public long vd_ID { get; set; }



            /// <summary>
            /// Creates new Dokument and Verzeichnis objects for every row, not attached to any
            /// context; two rows of the same directory therefore give two separate Verzeichnisse
            /// instances, which VerzeichnisStrukturEinlesen later replaces with shared tree nodes.
            /// </summary>
            public VerzeichnisseDokumente ToVerzDok()
            {
                return new VerzeichnisseDokumente
                {
                    ID = vd_ID,
                    Dokument = new Dokumente
                    {
                        ErstelltAm = d_ErstelltAm,
                        Bezeichnung = d_Bezeichnung,
                        DokumentGUID = d_DokumentGUID,
                        ErstelltDurch = d_ErstelltDurch,
                        Filename = d_Filename,
                        FilenameMitPfad = d_FilenameMitPfad,
                        ID = d_ID,
                        InDBGespeichert = d_InDBGespeichert,
                        Schlagworte = d_Schlagworte,
                        Volltext = d_Volltext,
                        BearbStatus = d_BearbStatus,
                        DatenQuelle = d_DatenQuelle,
                    },
                    Verzeichnis = new Verzeichnisse
                    {
                        AdresseKey = v_AdresseKey,
                        AuftragKey = v_AuftragKey,
                        ElternVerzeichnisGUID = v_ElternVerzeichnisGUID,
                        FirmenNr = v_FirmenNr,
                        HauptkategorieGUID = v_HauptkategorieGUID,
                        ID = v_ID,
                        OrdnerBezeichnung = v_OrdnerBezeichnung,
                        UnterkategorieGUID = v_UnterkategorieGUID,
                        VerzeichnisGUID = v_VerzeichnisGUID,
                    }
                };
            }
        }

        /// <summary>
        /// A filter left null adds no condition; a string filter set to "" matches rows where that
        /// column equals "" or is NULL; any other string must match exactly. Single-value filters
        /// use placeholders {0} to {22}, in the order of the array built at the end; list-valued
        /// filters (allowed main categories, file extensions) get placeholders from {23} upward,
        /// with their values collected in zusatzParameter.
        /// </summary>
        public static List<VerzeichnisseDokumente> LoadDokumente(
            bool volltextEinlesen,
            IEnumerable<string> erlaubteHauptkategorienGUIDs = null,
            long? verzeichnisseDokumenteID = null,
            string verzeichnisGUID = null,
            string dokumentGUID = null,
            int? firmenNr = null,
            string adresseKey = null,
            string auftragKey = null,
            string hauptkategorieGUID = null,
            string unterkategorieGUID = null,
            string adressgruppeCodexID = null,
            string suchbegriff = null,
            bool suchbegriffInVolltextSuchen = false,
            DateTime? erstelltAmVon = null,
            DateTime? erstelltAmBis = null,
            string erstelltDurch = null,
            string filename = null,
            string fileExtensions = null,
            string filenameMitPfad = null,
            string bezeichnung = null,
            string schlagworte = null,
            string volltext = null,
            bool? inDBGespeichert = null,
            DateTime? ordnerDatumVon = null,
            DateTime? ordnerDatumBis = null,
            string bearbStatus = null,
            string datenQuelle = null)
        {
            // Seed condition that is always true, so every filter below can simply append " AND
            // ...".
            string sqlCond = "1=1";
            // Values for the variable-count placeholders; a value's position in this list plus 23
            // is its placeholder number, because the final parameter array puts the 23 fixed
            // values first.
            List<object> zusatzParameter = new List<object>();



            // A null list means no category restriction, while an empty list means that no
            // category is allowed.
            if (erlaubteHauptkategorienGUIDs != null)
            {
                if (erlaubteHauptkategorienGUIDs.Count() > 0)
                {
                    List<string> platzhalter = new List<string>();

                    foreach (string guid in erlaubteHauptkategorienGUIDs)
                    {
                        // Example: with two allowed GUIDs this yields "{23}, {24}"; a null GUID in
                        // the list is bound as an empty string.
                        platzhalter.Add("{" + (23 + zusatzParameter.Count) + "}");
                        zusatzParameter.Add(guid ?? "");
                    }

                    sqlCond += " AND v.[HauptkategorieGUID] IN (" +
                        string.Join(", ", platzhalter) + ")";
                }
                else
                {
                    // Always-false condition, so an empty allowed list returns no rows at all.
                    sqlCond += " AND 1=0";
                }
            }



            if (fileExtensions != null)
            {
                List<string> bedingungen = new List<string>();

                // Example: "pdf;msg" after two category GUIDs gives "(d.[Filename] LIKE {25} OR
                // d.[Filename] LIKE {26})" bound to "%.pdf" and "%.msg". A trailing separator, as
                // in "pdf;", adds an empty segment and the pattern "%.", which matches names
                // ending in a dot.
                foreach (string fileExt in fileExtensions.Split(';'))
                {
                    // The pattern "%." plus the extension anchors the match at the end of the
                    // name, so "pdf" matches "scan.pdf" but not "pdf_scan.txt".
                    bedingungen.Add("d.[Filename] LIKE {" + (23 + zusatzParameter.Count) + "}");
                    zusatzParameter.Add("%." + fileExt);
                }

                sqlCond += " AND (" + string.Join(" OR ", bedingungen) + ")";
            }



            if (verzeichnisseDokumenteID != null)
            {
                // The placeholder numbers in this chain are fixed indexes into the array built at
                // the end; reordering that array requires renumbering every condition here.
                sqlCond += " AND vd.[ID] = {0}";
            }



            if (verzeichnisGUID != null)
            {
                // Example: verzeichnisGUID "" gives "(d.[VerzeichnisGUID] = {1} OR
                // d.[VerzeichnisGUID] IS NULL)", so rows without a value are matched too; a
                // non-empty GUID gives only the equality.
                sqlCond += " AND (d.[VerzeichnisGUID] = {1}" +
                    (string.IsNullOrEmpty(verzeichnisGUID) ? " OR d.[VerzeichnisGUID] IS NULL" : "") +
                    ")";
            }



            if (dokumentGUID != null)
            {
                sqlCond += " AND (d.[DokumentGUID] = {2}" +
                    (string.IsNullOrEmpty(dokumentGUID) ? " OR d.[DokumentGUID] IS NULL" : "") +
                    ")";
            }



            if (firmenNr != null)
            {
                sqlCond += " AND v.[FirmenNr] = {3}";
            }



            if (adresseKey != null)
            {
                sqlCond += " AND (v.[AdresseKey] = {4}" +
                    (string.IsNullOrEmpty(adresseKey) ? " OR v.[AdresseKey] IS NULL" : "") +
                    ")";
            }



            if (auftragKey != null)
            {
                sqlCond += " AND (v.[AuftragKey] = {5}" +
                    (string.IsNullOrEmpty(auftragKey) ? " OR v.[AuftragKey] IS NULL" : "") +
                    ")";
            }



            if (hauptkategorieGUID != null)
            {
                sqlCond += " AND (v.[HauptkategorieGUID] = {6}" +
                    (string.IsNullOrEmpty(hauptkategorieGUID) ? " OR v.[HauptkategorieGUID] IS NULL" : "") +
                    ")";
            }



            if (unterkategorieGUID != null)
            {
                sqlCond += " AND (v.[UnterkategorieGUID] = {7}" +
                    (string.IsNullOrEmpty(unterkategorieGUID) ? " OR v.[UnterkategorieGUID] IS NULL" : "") +
                    ")";
            }



            if (bezeichnung != null)
            {
                sqlCond += " AND (d.[Bezeichnung] = {8}" +
                    (string.IsNullOrEmpty(bezeichnung) ? " OR d.[Bezeichnung] IS NULL" : "") +
                    ")";
            }



            if (schlagworte != null)
            {
                sqlCond += " AND (d.[Schlagworte] = {9}" +
                    (string.IsNullOrEmpty(schlagworte) ? " OR d.[Schlagworte] IS NULL" : "") +
                    ")";
            }



            if (volltext != null)
            {
                sqlCond += " AND (d.[Volltext] = {10}" +
                    (string.IsNullOrEmpty(volltext) ? " OR d.[Volltext] IS NULL" : "") +
                    ")";
            }


            // Holder shared by the date filters below; each branch overwrites its own parameter
            // with the truncated value, so the array built at the end binds the truncated form
            // rather than the caller's value.
            DateTime? fix;

            // Both creation-date bounds are inclusive (>= and <=); either may be given alone.
            if (erstelltAmVon != null)
            {
                sqlCond += " AND d.[ErstelltAm] >= {11}";
                fix = erstelltAmVon;
                erstelltAmVon = DateTimeHelper.TruncateMilliseconds(fix.Value);
            }



            if (erstelltAmBis != null)
            {
                sqlCond += " AND d.[ErstelltAm] <= {12}";
                fix = erstelltAmBis;
                erstelltAmBis = DateTimeHelper.TruncateMilliseconds(fix.Value);
            }



            if (erstelltDurch != null)
            {
                sqlCond += " AND (d.[ErstelltDurch] = {13}" +
                    (string.IsNullOrEmpty(erstelltDurch) ? " OR d.[ErstelltDurch] IS NULL" : "") +
                    ")";
            }



            if (filename != null)
            {
                sqlCond += " AND (d.[Filename] = {14}" +
                    (string.IsNullOrEmpty(filename) ? " OR d.[Filename] IS NULL" : "") +
                    ")";
            }



            if (filenameMitPfad != null)
            {
                sqlCond += " AND (d.[FilenameMitPfad] = {15}" +
                    (string.IsNullOrEmpty(filenameMitPfad) ? " OR d.[FilenameMitPfad] IS NULL" : "") +
                    ")";
            }



            // Null means either storage kind; true keeps only documents whose content is in
            // DokumentContent, false only those stored as files.
            if (inDBGespeichert != null)
            {
                sqlCond += " AND d.[InDBGespeichert] = {16}";
            }



            if (adressgruppeCodexID != null)
            {
                // Prefix match: the value bound here is adressgruppeCodexID + "%", so "ABC" finds
                // every address key that starts with "ABC".
                sqlCond += " AND v.[AdresseKey] LIKE {17}";
            }



            // All OR branches reuse placeholder {18}, bound to "%" + suchbegriff + "%", so the
            // term may appear anywhere in name, keywords, file name or creator. Volltext joins the
            // OR only when suchbegriffInVolltextSuchen is true. An empty term yields "%%", which
            // matches every non-NULL value.
            if (suchbegriff != null)
            {
                sqlCond += " AND (d.[Bezeichnung] LIKE {18}";

                sqlCond += " OR d.[Schlagworte] LIKE {18}";

                sqlCond += " OR d.[Filename] LIKE {18}";

                sqlCond += " OR d.[ErstelltDurch] LIKE {18}";

                if (suchbegriffInVolltextSuchen)
                    sqlCond += " OR d.[Volltext] LIKE {18}";

                sqlCond += ")";
            }



            // The folder-date filter reads a date from the directory's OrdnerBezeichnung rather
            // than from a date column.
            if (ordnerDatumVon != null || ordnerDatumBis != null)
            {
                // SQL expression for the text before the first space of OrdnerBezeichnung, or the
                // whole name when it has no space; a folder named "<date> Angebot" yields
                // "<date>".
                string ordnerBezDat = "(CASE WHEN CHARINDEX(' ', v.OrdnerBezeichnung) > 0 THEN LEFT(v.OrdnerBezeichnung, CHARINDEX(' ', v.OrdnerBezeichnung) - 1) ELSE v.OrdnerBezeichnung END)";
                // Converts that prefix to DATE only when ISDATE accepts it, otherwise the
                // expression is NULL; a comparison with NULL is never true, so folders whose names
                // do not start with a date are excluded as soon as either bound is set.
                string ordnerBezDatSql = $"(CASE WHEN ISDATE({ordnerBezDat}) = 1 THEN CONVERT(DATE, {ordnerBezDat}) END)";



                if (ordnerDatumVon != null)
                {
                    // The doubled braces in this interpolated string produce a literal "{19}"
                    // placeholder in the SQL.
                    sqlCond += $" AND {ordnerBezDatSql} >= {{19}}";
                    fix = ordnerDatumVon;
                    ordnerDatumVon = DateTimeHelper.TruncateMilliseconds(fix.Value);
                }



                if (ordnerDatumBis != null)
                {
                    sqlCond += $" AND {ordnerBezDatSql} <= {{20}}";
                    fix = ordnerDatumBis;
                    ordnerDatumBis = DateTimeHelper.TruncateMilliseconds(fix.Value);
                }
            }



            if (bearbStatus != null)
            {
                sqlCond += " AND (d.[BearbStatus] = {21}" +
                    (string.IsNullOrEmpty(bearbStatus) ? " OR d.[BearbStatus] IS NULL" : "") +
                    ")";
            }



            if (datenQuelle != null)
            {
                sqlCond += " AND (d.[DatenQuelle] = {22}" +
                    (string.IsNullOrEmpty(datenQuelle) ? " OR d.[DatenQuelle] IS NULL" : "") +
                    ")";
            }


            // The order of this array must match the placeholder numbers {0} to {22}. Every slot
            // is filled even when its filter is unused, and the list-filter values follow from
            // index 23. The pattern slots 17 and 18 are built here, so a null adressgruppeCodexID
            // becomes "%" and a null suchbegriff becomes "%%"; these values matter only when their
            // condition was added.
            return LoadDokumenteBySQL(sqlCond, volltextEinlesen, new object[] {
                verzeichnisseDokumenteID, verzeichnisGUID, dokumentGUID,
                firmenNr, adresseKey, auftragKey, hauptkategorieGUID, unterkategorieGUID,
                bezeichnung, schlagworte, volltext,
                erstelltAmVon, erstelltAmBis, erstelltDurch,
                filename, filenameMitPfad, inDBGespeichert,
                adressgruppeCodexID + "%", "%" + suchbegriff + "%",
                ordnerDatumVon, ordnerDatumBis,
                bearbStatus, datenQuelle }.Concat(zusatzParameter).ToArray());
        }

        /// <summary>
        /// Gibt die Dokumente im Datenbank als Verzeichnisse->Dokumente von Verzeichnisse gruppiert zurück.
        /// 
        /// Die Dokumente werden anhand der gegenwärtigen Parameterkonstellation selektiert.
        /// </summary>
        /// <returns>Liste von VerzeichnisseDokumente</returns>
        public static List<VerzeichnisseDokumente> LoadDokumenteBySQL(string sqlCond, bool volltextEinlesen, params object[] parameters)
        {
            // Inner joins go from Dokumente through the link table to Verzeichnisse, so each
            // result row is one placement: a document in two directories gives two rows, and a
            // document without a placement gives none. The Volltext column is selected only when
            // volltextEinlesen is true.
            string selectSQL = "SELECT vd.[ID] AS [vd_ID], d.[Bezeichnung] AS [d_Bezeichnung], d.[DokumentGUID] AS [d_DokumentGUID], d.[ErstelltAm] AS [d_ErstelltAm], d.[ErstelltDurch] AS [d_ErstelltDurch], d.[Filename] AS [d_Filename], d.[FilenameMitPfad] AS [d_FilenameMitPfad], d.[ID] AS [d_ID], d.[InDBGespeichert] AS [d_InDBGespeichert], d.[Schlagworte] AS [d_Schlagworte], d.[BearbStatus] AS [d_BearbStatus], d.[DatenQuelle] AS [d_DatenQuelle], v.[AdresseKey] AS [v_AdresseKey], v.[AuftragKey] AS [v_AuftragKey], v.[ElternVerzeichnisGUID] AS [v_ElternVerzeichnisGUID], v.[FirmenNr] AS [v_FirmenNr], v.[HauptkategorieGUID] AS [v_HauptkategorieGUID], v.[ID] AS [v_ID], v.[OrdnerBezeichnung] AS [v_OrdnerBezeichnung], v.[UnterkategorieGUID] AS [v_UnterkategorieGUID], v.[VerzeichnisGUID] AS [v_VerzeichnisGUID]" +
                (volltextEinlesen ? ", d.[Volltext] AS [d_Volltext]" : "") +
                " FROM Dokumente d" +
                " INNER JOIN VerzeichnisseDokumente vd ON d.DokumentGUID = vd.DokumentGUID" +
                " INNER JOIN Verzeichnisse v ON v.VerzeichnisGUID = vd.VerzeichnisGUID";

            // The condition text is appended to the SQL as is; only the values in parameters are
            // bound, so callers must put every value behind a {n} placeholder. A null or empty
            // condition returns every joined row.
            if (!string.IsNullOrEmpty(sqlCond))
                selectSQL += " WHERE " + sqlCond;

            List<VerzeichnisseDokumenteFlat> result;

            // Database.SqlQuery turns the {n} placeholders into parameters bound from the array;
            // ToList runs the query before the context is disposed.
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
                result = context.Database.SqlQuery<VerzeichnisseDokumenteFlat>(selectSQL, parameters).ToList();

            // Conversion runs after the context is gone, so the returned objects are not attached
            // to any context.
            return result.Select(c => c.ToVerzDok()).ToList();
        }

        #endregion



        #region Datenbank --> Programm (Für gesamten Verzeichnistree über AdresseKey mit erlaubterHauptkategorienGUIDs)
        /// <summary>
        /// Builds the directory tree around the given placements. It loads all directories of the
        /// company numbers involved, optionally narrowed to one address and to the allowed main
        /// categories, and links each one to its category objects, its children and its parent. It
        /// then points each placement's Verzeichnis at the matching tree node and adds the
        /// placement's document to that node. Every element of verzdoks needs a non-null
        /// Verzeichnis, because its FirmenNr is read first.
        /// </summary>
        public static void VerzeichnisStrukturEinlesen(
            List<VerzeichnisseDokumente> verzdoks, string adresseKey, IEnumerable<string> erlaubteHauptkategorienGUIDs = null)
        {
            if (verzdoks == null)
                throw new ArgumentNullException(nameof(verzdoks));

            //Alle benötigten FirmenNrs

            List<int> firmenNummern = verzdoks.Select(c => c.Verzeichnis.FirmenNr).Distinct().ToList();



            //Verzeichnisse === unsere Baumstruktur, die den gesamten Inhalt anzeigen muss

            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                // Only these company numbers are loaded, so a directory of another company never
                // enters the tree, even when it is referenced as a parent.
                IQueryable<Verzeichnisse> verzQuery = context.Verzeichnisse.Where(c => firmenNummern.Contains(c.FirmenNr));



                // A null or empty adresseKey means no address restriction.
                if (!string.IsNullOrEmpty(adresseKey))
                {
                    verzQuery = verzQuery.Where(c => c.AdresseKey == adresseKey);
                }




                // As in LoadDokumente, null means no restriction, and an empty list matches no
                // directory, because Contains on an empty list is false.
                if (erlaubteHauptkategorienGUIDs != null)
                {
                    verzQuery = verzQuery.Where(c => erlaubteHauptkategorienGUIDs.Contains(c.HauptkategorieGUID));
                }



                // Sorted by VerzeichnisGUID so that alleVerzeichnisGUIDs, taken in the same order,
                // can be searched with BinarySearch in the loops below.
                List<Verzeichnisse> alleVerzeichnisse = verzQuery.OrderBy(c => c.VerzeichnisGUID).ToList();



                // Parallel to alleVerzeichnisse: index i holds the GUID of alleVerzeichnisse[i],
                // so a BinarySearch hit indexes straight into the directory list.
                List<string> alleVerzeichnisGUIDs = alleVerzeichnisse.Select(c => c.VerzeichnisGUID).ToList();



                // Child directories sorted by parent GUID, with parentGUIDs kept parallel, so all
                // children of one parent form a contiguous run that BinarySearch can hit.
                List<Verzeichnisse> allUnterverzeichnisse = alleVerzeichnisse.Where(c => !string.IsNullOrEmpty(c.ElternVerzeichnisGUID))
                                                                                    .OrderBy(c => c.ElternVerzeichnisGUID).ToList();



                List<string> parentGUIDs = allUnterverzeichnisse.Select(c => c.ElternVerzeichnisGUID).ToList();



                // All main and sub categories are loaded once and matched in memory instead of
                // being queried per directory; a GUID without a match leaves the navigation
                // property null.
                List<Hauptkategorien> alleHauptkategorien = context.Hauptkategorien.ToList();
                List<Unterkategorien> alleUnterkategorien = context.Unterkategorien.ToList();



                foreach (Verzeichnisse verz in alleVerzeichnisse)
                {
                    verz.Hauptkategorie = alleHauptkategorien.FirstOrDefault(c => c.HauptkategorieGUID == verz.HauptkategorieGUID);
                    verz.Unterkategorie = alleUnterkategorien.FirstOrDefault(c => c.UnterkategorieGUID == verz.UnterkategorieGUID);
                }


                // For each directory, the inner loop repeatedly finds any child whose parent GUID
                // equals this directory's GUID, moves it into subs and removes it from both
                // parallel lists. Removal keeps both lists sorted and parallel, and the loop ends
                // when BinarySearch returns a negative value. Example: parents [A, A, B] and
                // directory A: the first hit is index 0 or 1 and is removed, then the other A is
                // found, then nothing is. Each child is therefore assigned only once.
                foreach (Verzeichnisse verz in alleVerzeichnisse)
                {
                    var subs = new List<Verzeichnisse>();



                    while (true)
                    {
                        int indexOf = parentGUIDs.BinarySearch(verz.VerzeichnisGUID);

                        if (indexOf < 0)
                            break;

                        var unterverz = allUnterverzeichnisse[indexOf];

                        subs.Add(unterverz);
                        parentGUIDs.RemoveAt(indexOf);
                        allUnterverzeichnisse.RemoveAt(indexOf);
                    }


                    // Non-folders (IstOrdner false) come first. Folders follow, newest OrdnerDatum
                    // first and then by name. Non-folders have null for both of those keys, so
                    // among them only Unterkategorie.Reihenfolge decides, and entries without a
                    // subcategory sort first as null.
                    verz.UnterVerzeichnisse = subs
                        .OrderBy(c => c.IstOrdner)
                        .ThenByDescending(c => c.IstOrdner ? c.OrdnerDatum : null)
                        .ThenBy(c => c.IstOrdner ? c.OrdnerBezeichnung : null)
                        .ThenBy(c => c.Unterkategorie?.Reihenfolge)
                        .ToList();
                }


                // A parent GUID that is not in the loaded set, such as a root, another company or
                // a filtered category, leaves ElternVerzeichnis null.
                foreach (var verz in alleVerzeichnisse)
                {
                    int parIndex = alleVerzeichnisGUIDs.BinarySearch(verz.ElternVerzeichnisGUID);

                    verz.ElternVerzeichnis = parIndex < 0 ? null : alleVerzeichnisse[parIndex];
                }



                //Dokumente den passenden Verzeichnissen zuordnen

                foreach (var verz in alleVerzeichnisse)
                {
                    // Every node gets a new list, so its Dokumente holds exactly the documents of
                    // the placements passed in and nothing else.
                    verz.Dokumente = new List<Dokumente>();
                }



                foreach (VerzeichnisseDokumente verzdok in verzdoks)
                {
                    // When no loaded directory has this placement's VerzeichnisGUID, the
                    // placement's Verzeichnis becomes null and its document is added nowhere.
                    var parIndex2 = alleVerzeichnisGUIDs.BinarySearch(verzdok.VerzeichnisGUID);

                    verzdok.Verzeichnis = parIndex2 < 0 ? null : alleVerzeichnisse[parIndex2];

                    if (verzdok.Verzeichnis != null && verzdok.Dokument != null)
                        verzdok.Verzeichnis.Dokumente.Add(verzdok.Dokument);
                }
            }
        }
        #endregion



        #region Programm --> Datenbank
        /// <summary>
        /// Returns a local file path for the document's content, or "" when the content cannot be
        /// found. With edit, the path lies in the check-out directory under the fixed name
        /// &lt;GUID&gt;&lt;extension&gt;; otherwise a unique name is made in the temp directory.
        /// Only create writes the file: plain text documents get their Volltext, DB-stored
        /// documents the DokumentContent bytes, and file-stored documents a copy of
        /// FilenameMitPfadKorrigiert.
        /// </summary>
        public static string Filename(Dokumente dok, bool edit = false, bool create = false, bool readFromDownloadBuffer = true)
        {
            if (dok == null)
                throw new ArgumentNullException(nameof(dok));

            if (!edit && !create)
                throw new ArgumentException("edit == false && create == false");



            // The extension is taken from the last dot: "bericht.final.pdf" gives ".pdf", a name
            // without a dot gives "", and plain text documents always get ".txt".
            string extension = dok.IstNurTextDokument ? ".txt" : ((!string.IsNullOrEmpty(dok.Filename) && dok.Filename.IndexOf(".") >= 0
                ? dok.Filename.Substring(dok.Filename.LastIndexOf(".")) : ""));



            // For a synchronized document, downloaded buffer content is first stored as the
            // document's content in a separate context that is saved at once, and the buffer is
            // cleared even when it held no bytes. This must run before the create branch below,
            // because SaveDokumentContent updates InDBGespeichert and FilenameMitPfad, which that
            // branch reads.
            if (readFromDownloadBuffer && IsDokSynchronized(dok.DokumentGUID) & create)
            {
                byte[] dokContentBytes = DokumentBufferDA<DokumentDownloadBuffer>.ReadDokContent(dok.DokumentGUID);

                if (dokContentBytes != null && dokContentBytes.Length > 0)
                {
                    if (!Directory.Exists(CodexSSt.TempVerzeichnis))
                    {
                        Directory.CreateDirectory(CodexSSt.TempVerzeichnis);
                    }

                    string filePath2 = CodexSSt.TempVerzeichnis + "\\" + dok.DokumentGUID + extension;
                    filePath2 = FileHelper.CreateUniqueFilePath(filePath2);

                    // FileMode.Create truncates an existing file, so no bytes from a longer
                    // earlier file can remain.
                    using (var mf = new FileStream(filePath2, FileMode.Create))
                    {
                        mf.Write(dokContentBytes, 0, dokContentBytes.Count());
                        mf.Close();
                    }

                    SaveDokumentContent(dok, filePath2);
                }


                DokumentBufferDA<DokumentDownloadBuffer>.Clear(dok.DokumentGUID);
            }



            string path = "";


            if (edit)
            {
                if (!Directory.Exists(CodexSSt.AuscheckVerzeichnis))
                {
                    Directory.CreateDirectory(CodexSSt.AuscheckVerzeichnis);
                }

                // The check-out path is not made unique, so a document always maps to the same
                // file there across repeated edits.
                path = CodexSSt.AuscheckVerzeichnis + "\\" + dok.DokumentGUID + extension;
            }
            else
            {
                if (!Directory.Exists(CodexSSt.TempVerzeichnis))
                {
                    Directory.CreateDirectory(CodexSSt.TempVerzeichnis);
                }

                path = CodexSSt.TempVerzeichnis + "\\" + dok.DokumentGUID + extension;
                path = FileHelper.CreateUniqueFilePath(path);
            }



            // Without create, only the path is computed and returned; nothing is written and no
            // existence check takes place.
            if (create)
            {
                if (dok.IstNurTextDokument)
                {
                    // A null Volltext writes an empty file.
                    File.WriteAllText(path, dok.Volltext ?? "");
                }
                else
                {
                    if (dok.InDBGespeichert)
                    {
                        using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
                        {
                            // A missing DokumentContent row makes the method return "" instead of
                            // a path.
                            DokumentContent dokCont = context.DokumentContent.Where(c => c.DokumentGUID == dok.DokumentGUID).FirstOrDefault();

                            if (dokCont != null)
                            {
                                using (var mf = new FileStream(path, FileMode.Create))
                                {
                                    mf.Write(dokCont.Content, 0, dokCont.Content.Count());
                                    mf.Close();
                                }
                            }
                            else
                            {
                                path = "";
                            }
                        }
                    }
                    else
                    {
                        if (File.Exists(dok.FilenameMitPfadKorrigiert))
                        {
                            // Overwriting replaces a previous copy at the same target, which the
                            // fixed check-out path needs on repeated edits.
                            File.Copy(dok.FilenameMitPfadKorrigiert, path, true);
                        }
                        else
                        {
                            path = "";
                        }
                    }
                }
            }

            return path;
        }



        /// <summary>
        /// Cuts string columns of dok to the maximum lengths that EfEntityMetaData reports for the
        /// Dokumente mapping. Filename is shortened in front of its extension so the extension
        /// survives: with a limit of 20, "Jahresbericht_Entwurf.pdf" (25 characters) becomes
        /// "Jahresbericht_En.pdf". Schlagworte, Bezeichnung, ErstelltDurch, BearbStatus and
        /// DatenQuelle are simply cut at the limit; Volltext and FilenameMitPfad are not touched.
        /// </summary>
        private static void TruncateDokumentTextColumns(Dokumente dok, DbContext context)
        {
            int maxLength = EfEntityMetaData.GetMaxLength<Dokumente>(context, d => d.Filename);

            if (!string.IsNullOrEmpty(dok.Filename) && dok.Filename.Length > maxLength)
            {
                string extension = dok.Filename.IndexOf(".") >= 0 ? dok.Filename.Substring(dok.Filename.LastIndexOf(".")) : "";

                dok.Filename = dok.Filename.Substring(0, maxLength - extension.Length) + extension;
            }



            maxLength = EfEntityMetaData.GetMaxLength<Dokumente>(context, d => d.Schlagworte);

            if (!string.IsNullOrEmpty(dok.Schlagworte) && dok.Schlagworte.Length > maxLength)
                dok.Schlagworte = dok.Schlagworte.Substring(0, maxLength);



            maxLength = EfEntityMetaData.GetMaxLength<Dokumente>(context, d => d.Bezeichnung);

            if (!string.IsNullOrEmpty(dok.Bezeichnung) && dok.Bezeichnung.Length > maxLength)
                dok.Bezeichnung = dok.Bezeichnung.Substring(0, maxLength);



            maxLength = EfEntityMetaData.GetMaxLength<Dokumente>(context, d => d.ErstelltDurch);

            if (!string.IsNullOrEmpty(dok.ErstelltDurch) && dok.ErstelltDurch.Length > maxLength)
                dok.ErstelltDurch = dok.ErstelltDurch.Substring(0, maxLength);



            maxLength = EfEntityMetaData.GetMaxLength<Dokumente>(context, d => d.BearbStatus);

            if (!string.IsNullOrEmpty(dok.BearbStatus) && dok.BearbStatus.Length > maxLength)
                dok.BearbStatus = dok.BearbStatus.Substring(0, maxLength);



            maxLength = EfEntityMetaData.GetMaxLength<Dokumente>(context, d => d.DatenQuelle);

            if (!string.IsNullOrEmpty(dok.DatenQuelle) && dok.DatenQuelle.Length > maxLength)
                dok.DatenQuelle = dok.DatenQuelle.Substring(0, maxLength);
        }



        /// <summary>
        /// Dok editieren oder neu erstellen.
        /// </summary>
        public static void SaveDokument(Dokumente dok, string geaendertDurch, bool nurTextErlaubt, bool performOCR, string dateipfad = null, DateTime? geaendertAm = null)
        {
            // Everything queued by the overload below, including content rows and the history
            // entry, is committed by this single SaveChanges.
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                SaveDokument(context, dok, geaendertDurch, nurTextErlaubt, performOCR, dateipfad, geaendertAm);

                context.SaveChanges();
            }
        }

        /// <summary>
        /// Dok editieren oder neu erstellen.
        /// </summary>
        public static void SaveDokument(DokumentenmanagementEntities context, Dokumente dok, string geaendertDurch, bool nurTextErlaubt, bool performOCR, string dateipfad = null, DateTime? geaendertAm = null)
        {
            if (context == null)
                throw new ArgumentNullException(nameof(context));

            if (dok == null)
                throw new ArgumentNullException(nameof(dok));

            // A new document needs a source file unless it is text-only.
            if (dok.ID == 0 && string.IsNullOrEmpty(dateipfad) && !nurTextErlaubt)
                throw new ArgumentException("dateipfad leer", nameof(dateipfad));

            // An existing document must already have its GUID, since content, placements and
            // history are all keyed by it.
            if (dok.ID != 0 && string.IsNullOrEmpty(dok.DokumentGUID))
                throw new ArgumentException("dok.DokumentGUID leer", "dok.DokumentGUID");

            if (dok.ErstelltAm == null)
                throw new ArgumentNullException("dok.ErstelltAm");

            if (dok.ErstelltDurch == null)
                throw new ArgumentNullException("dok.ErstelltDurch");

            // Only new documents must name their data source; an update may leave DatenQuelle
            // unchanged.
            if (dok.ID == 0 && string.IsNullOrEmpty(dok.DatenQuelle))
                throw new ArgumentException("dok.DatenQuelle leer", "dok.DatenQuelle");



            // The entity state is set before any content is handled; SaveDokumentContent later
            // sets the state itself only when it finds dok Unchanged or Detached.
            if (dok.ID == 0)
            {
                // A GUID supplied by the caller is kept; CopyDokument passes "", so one is
                // generated here.
                if (string.IsNullOrEmpty(dok.DokumentGUID))
                    dok.DokumentGUID = Guid.NewGuid().ToString();

                context.Entry(dok).State = EntityState.Added;
            }
            else
            {
                context.Entry(dok).State = EntityState.Modified;
            }



            // Text-only documents keep no file references; their content is Volltext, from which
            // Filename later produces a .txt file.
            if (nurTextErlaubt)
            {
                dok.InDBGespeichert = false;
                dok.FilenameMitPfad = null;
                dok.Filename = null;
            }



            //Dok in DB extrahieren
            if (!string.IsNullOrEmpty(dateipfad))
            {
                // Reset whenever a new file arrives, so no OCR flag from an earlier file remains;
                // it stays null when no OCR is attempted.
                dok.OCRTextErkannt = null;



                // OCR runs only for PDF input (extension compared in lower case) and only when
                // performOCR is set; a failing OCR is logged and treated like a result without
                // text.
                if (performOCR && Path.GetExtension(dateipfad).ToLower() == ".pdf")
                {
                    if (!Directory.Exists(CodexSSt.TempVerzeichnis))
                    {
                        Directory.CreateDirectory(CodexSSt.TempVerzeichnis);
                    }

                    string tempOCRDokumentDateipfad = CodexSSt.TempVerzeichnis + "\\" + dok.DokumentGUID + ".pdf";
                    tempOCRDokumentDateipfad = FileHelper.CreateUniqueFilePath(tempOCRDokumentDateipfad);



                    var ocrHelper = new OCRHelper();
                    string ocrText = "";

                    try
                    {
                        ocrText = ocrHelper.PerformOCR(dateipfad, tempOCRDokumentDateipfad);
                    }
                    catch (Exception ex1)
                    {
                        DmsLogger.Instance.WriteEntry($"OCR-Texterkennung fehlgeschlagen\n{ex1}", TraceEventType.Warning);
                    }

                    bool ocrTextErkannt = !string.IsNullOrWhiteSpace(ocrText);

                    if (ocrTextErkannt)
                    {
                        // The original file name is kept before dateipfad is swapped; otherwise
                        // the stored Filename would become the temporary <GUID>.pdf name.
                        if (string.IsNullOrEmpty(dok.Filename))
                        {
                            dok.Filename = Path.GetFileName(dateipfad);
                        }

                        // From here on, the OCR result PDF is both the source of the extracted
                        // text and the stored content.
                        dateipfad = tempOCRDokumentDateipfad;
                    }

                    // True when OCR returned non-blank text, false when it returned blank text or
                    // failed.
                    dok.OCRTextErkannt = ocrTextErkannt;
                }



                //Auszug
                dok.Volltext = ExtractDokumentText(dateipfad);
            }




            //Dateiablegen
            if (!nurTextErlaubt && !string.IsNullOrEmpty(dateipfad))
            {
                // The name is taken from the path only when the caller did not supply one.
                if (string.IsNullOrEmpty(dok.Filename))
                    dok.Filename = Path.GetFileName(dateipfad);



                // Stores the bytes on disk or in DokumentContent and sets FilenameMitPfad and
                // InDBGespeichert to match.
                SaveDokumentContent(context, dok, dateipfad);



                //Sync-Tabellen
                if (IsDokSynchronized(context, dok.DokumentGUID))
                {
                    // For a document already shared with employees, the new content is queued in
                    // the upload buffer so that the shared copy is replaced; a failure is only
                    // logged and does not stop the save.
                    byte[] dokContentBytes = GetBytes(dateipfad);

                    if (!PushDokToUploadBuffers(context, dok.DokumentGUID, dokContentBytes, FileHelper.IsImageFile(dateipfad)))
                        DmsLogger.Instance.WriteEntry($"Das Dokument mit der GUID {dok.DokumentGUID} konnte nicht in den Upload-Buffer übertragen werden.", TraceEventType.Error);
                }
            }



            // Truncation runs after Filename may have been filled from the path, so that value is
            // cut to the column length too.
            TruncateDokumentTextColumns(dok, context);



            //Feinheiten
            if (geaendertAm == null)
                geaendertAm = dok.ID == 0 ? dok.ErstelltAm : DateTime.Now;



            // ErstelltAm cannot be null here because null was rejected above; both timestamps pass
            // through DateTimeHelper.TruncateMilliseconds, the helper LoadDokumente also applies
            // to its date filters.
            dok.ErstelltAm = DateTimeHelper.TruncateMilliseconds(dok.ErstelltAm.Value);
            geaendertAm = DateTimeHelper.TruncateMilliseconds(geaendertAm.Value);



            // Set only for an existing text-only document whose stored Volltext differs from the
            // new one.
            bool volltextWurdeAlsTextText = false;

            if (dok.ID != 0 && nurTextErlaubt)
            {
                // AsNoTracking reads the row from the database; a tracking query with the same key
                // would return the attached dok, which already carries the new values.
                Dokumente dokImContext = context.Dokumente.AsNoTracking().FirstOrDefault(c => c.ID == dok.ID);

                if (dokImContext != null)
                {
                    // Example: stored null and new "" count as unchanged because both are empty,
                    // while stored "a" and new "b" count as changed.
                    volltextWurdeAlsTextText = !string.Equals(dokImContext.Volltext, dok.Volltext) && (!string.IsNullOrEmpty(dokImContext.Volltext) || !string.IsNullOrEmpty(dok.Volltext));
                }
            }



            //Datei wird innerhalb DB neu abgelegt, oder Boolean
            //"Dokument wird als Text gespeichert" wurde aktiviert (erlaubt statt Dokument-Content) sowie ein neuer VolltextBoolean
            if ((dok.ID == 0) || !string.IsNullOrEmpty(dateipfad) || volltextWurdeAlsTextText)
            {
                // A history row is queued for a new document, for every newly supplied file, and
                // for changed text of a text-only document; edits that touch only metadata add
                // none. For a new document, geaendertAm defaults to ErstelltAm.
                ErgaenzeDokumentHistorie(context, dok.DokumentGUID, geaendertAm, geaendertDurch);
            }
        }



        /// <summary>
        /// Only adds the row to the context; it is written when the caller saves.
        /// </summary>
        private static void ErgaenzeDokumentHistorie(DokumentenmanagementEntities context, string dokumentGUID, DateTime? geaendertAm, string geaendertDurch)
        {
            var alteDok = new DokumentAenderungen()
            {
                DokumentGUID = dokumentGUID,
                GeaendertAm = geaendertAm,
                GeaendertDurch = geaendertDurch,
            };

            context.DokumentAenderungen.Add(alteDok);
        }

        /// <summary>
        /// Overload with its own context, used by Filename for downloaded content; it saves
        /// immediately, independent of any context the caller may hold.
        /// </summary>
        private static void SaveDokumentContent(Dokumente dok, string filenameMitPfad)
        {
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                SaveDokumentContent(context, dok, filenameMitPfad);

                context.SaveChanges();
            }
        }

        /// <summary>
        /// Puts the file's bytes where the storage settings say: on disk at
        /// ZielverzeichnisDokumente\&lt;creation year&gt;\&lt;GUID&gt;&lt;extension&gt;, removing
        /// any DokumentContent row, or in the document's DokumentContent row. It then deletes a
        /// previous file of this document when its name changed. Finally it sets FilenameMitPfad to
        /// the disk path, or to null with InDBGespeichert true for database storage.
        /// </summary>
        private static void SaveDokumentContent(DokumentenmanagementEntities context, Dokumente dok, string filenameMitPfad)
        {
            if (dok.ErstelltAm == null)
                throw new ArgumentNullException("dok.ErstelltAm");

            if (string.IsNullOrEmpty(dok.DokumentGUID))
                throw new ArgumentException("dok.DokumentGUID leer", "dok.DokumentGUID");

            if (string.IsNullOrEmpty(filenameMitPfad))
                throw new ArgumentException("filenameMitPfad leer", nameof(filenameMitPfad));

            if (!File.Exists(filenameMitPfad))
                throw new FileNotFoundException("Datei nicht gefunden", filenameMitPfad);

            // Empty files are rejected before anything is stored.
            if (new FileInfo(filenameMitPfad).Length == 0)
                throw new FileFormatException("Datei leer (0 KB)\n\n" + filenameMitPfad);



            string ziel = null;

            // Images and other documents follow separate settings: with Dokumentspeicherung set to
            // Filesystem and Bildspeicherung not, a file that FileHelper.IsImageFile classes as an
            // image goes into DokumentContent and any other file goes to disk.
            if ((CodexSSt.Dokumentspeicherung == Dokumentspeicherung.Filesystem && !FileHelper.IsImageFile(filenameMitPfad)) || (CodexSSt.Bildspeicherung == Dokumentspeicherung.Filesystem && FileHelper.IsImageFile(filenameMitPfad)))
            {
                //Bestehendes Dokument überschreiben
                if (string.IsNullOrEmpty(CodexSSt.ZielverzeichnisDokumente))
                {
                    throw new InvalidOperationException(@"Dokumente-Zielverzeichnis wurde nicht festgelegt.");
                }

                // The year folder comes from ErstelltAm, so later edits keep the document in the
                // same folder.
                ziel = CodexSSt.ZielverzeichnisDokumente.TrimEnd('\\') + "\\" + dok.ErstelltAm.Value.Year.ToString();

                if (!Directory.Exists(ziel))
                {
                    Directory.CreateDirectory(ziel);
                }

                string fileExtension = Path.GetExtension(filenameMitPfad);

                ziel = ziel + "\\" + dok.DokumentGUID + fileExtension;



                // Overwrites an existing file with the same GUID and extension.
                File.Copy(filenameMitPfad, ziel, true);



                // Once the content is on disk, a DokumentContent copy would be stale, so it is
                // removed.
                DokumentContent dokContent = context.DokumentContent.FirstOrDefault(c => c.DokumentGUID == dok.DokumentGUID);

                if (dokContent != null)
                {
                    context.DokumentContent.Remove(dokContent);
                }
            }
            else
            {
                DokumentContent dokContent = context.DokumentContent.FirstOrDefault(c => c.DokumentGUID == dok.DokumentGUID);

                if (dokContent == null)
                {
                    dokContent = new DokumentContent()
                    {
                        DokumentGUID = dok.DokumentGUID
                    };
                }

                // ID 0 marks the row created just above; an existing row is updated in place.
                context.Entry(dokContent).State = dokContent.ID == 0 ? EntityState.Added : EntityState.Modified;

                dokContent.Content = GetBytes(filenameMitPfad);
            }




            //Wenn Dokumentspeicherung von Filesystem wechselt, oder
            //der alte Dateiname (ohne Pfad) nicht mit dem neuen übereinstimmt (z.B. bei Textdokumenten),
            //dann Vordokument löschen.
            if (dok.ID != 0 && !string.IsNullOrEmpty(dok.FilenameMitPfad) && dok.FilenameMitPfad.IndexOf("\\" + dok.DokumentGUID + ".", StringComparison.OrdinalIgnoreCase) >= 0 &&
               (!string.Equals(Path.GetFileName(dok.FilenameMitPfad), Path.GetFileName(ziel), StringComparison.OrdinalIgnoreCase)))
            {
                // The old file is removed only for an existing document whose old path contains
                // "\<GUID>.", the form of name this method writes, and whose file name differs
                // from the new one. With database storage ziel is null, so Path.GetFileName gives
                // null and such an old file always counts as different. Example: an old
                // <GUID>.docx replaced by a .pdf on disk deletes the .docx. A failed delete is
                // only logged.
                if (File.Exists(dok.FilenameMitPfadKorrigiert))
                {
                    try
                    {
                        DmsLogger.Instance.WriteEntry($"SaveDokumentContent: Lösche die voherige Dokument-Datei {Path.GetFileName(dok.FilenameMitPfadKorrigiert)}", TraceEventType.Information);
                        File.Delete(dok.FilenameMitPfadKorrigiert);
                    }
                    catch (Exception ex)
                    {
                        DmsLogger.Instance.WriteEntry($"{nameof(SaveDokumentContent)}: Fehler beim Löschen der voherigen Dokument-Datei {Path.GetFileName(dok.FilenameMitPfadKorrigiert)}\n{ex}", TraceEventType.Warning);
                    }
                }
            }






            // Makes sure dok gets written: via Filename it arrives here on a fresh context where
            // it is Detached, while an Added or Modified state set by SaveDokument is left alone.
            if (context.Entry(dok).State == EntityState.Unchanged || context.Entry(dok).State == EntityState.Detached)
                context.Entry(dok).State = dok.ID == 0 ? EntityState.Added : EntityState.Modified;

            dok.FilenameMitPfad = ziel;
            // InDBGespeichert follows ziel: it is true exactly when the content went into
            // DokumentContent.
            dok.InDBGespeichert = string.IsNullOrEmpty(ziel);
        }






        /// <summary>
        /// Reads the whole file into memory; both streams are disposed before the bytes are
        /// returned.
        /// </summary>
        private static byte[] GetBytes(string filePath)
        {
            byte[] result = null;

            using (var strm = File.OpenRead(filePath))
                using (var mf = new MemoryStream())
                {
                    strm.CopyTo(mf);
                    result = mf.ToArray();
                }

            return result;
        }



        /// <summary>
        /// Returns the document's text for the Volltext column: PDFs through PdfTextExtractor, .txt
        /// files read whole, .msg files as the body text of the Outlook message, and "" for other
        /// extensions. Reading errors are logged as warnings and also give "", so a bad file does
        /// not stop SaveDokument; only an empty path throws, and it does so before the try block.
        /// </summary>
        private static string ExtractDokumentText(string filenameMitPfad)
        {
            if (string.IsNullOrEmpty(filenameMitPfad))
                throw new Exception("Der Filename ist nicht gefüllt");


            try
            {
                string ext = Path.GetExtension(filenameMitPfad).ToLower();

                switch (ext)
                {
                    case ".pdf":
                        return PdfTextExtractor.ExtractTextFromPdfFile(filenameMitPfad);

                    case ".txt":
                        return File.ReadAllText(filenameMitPfad);

                    case ".msg":
                        using (var fileReader = new MsgReader.Outlook.Storage.Message(filenameMitPfad, FileAccess.Read))
                            return fileReader.BodyText;

                    default:
                        return "";
                }
            }
            catch (Exception ex)
            {
                DmsLogger.Instance.WriteEntry("ExtractDokumentText: Fehler beim Extrahieren des Dokument-Texts\n" +
                    $"Datei-Pfad: {filenameMitPfad}\n{ex}", TraceEventType.Warning);

                return "";
            }
        }



        /// <summary>
        /// Passes 50000 and thumb: true to ImageCompressor.CompressToSize; on failure it logs and
        /// returns null, which PushDokToUploadBuffers turns into a warning instead of a thumbnail.
        /// </summary>
        private static byte[] CompressImageToThumb(byte[] imageBytes)
        {
            try
            {
                return ImageCompressor.CompressToSize(imageBytes, 50000, thumb: true);
            }
            catch (Exception ex)
            {
                DmsLogger.Instance.WriteEntry($"Bildkomprimierung fehlgeschlagen\n{ex}", TraceEventType.Warning);
                return null;
            }
        }
        #endregion



        #region Dokumente löschen
        /// <summary>
        /// Löscht Beziehung zwischen einem Dokument und einem bestimmten Verzeichnis (Placement).
        /// 
        /// Wenn das Dokument anschließend ohne Verzeichnis besteht, wird auch das Dokument mit gelöscht.
        /// Wenn das Verzeichnis anschließend keine Dokumente mehr enthält, wird auch das Verzeichnis gelöscht
        /// (außer es handelt sich um ein Root-Verzeichnis).
        /// </summary>
        public static bool DeleteDokumentAt(string dokumentGUID, string verzeichnisGUID)
        {
            // All database removals, including those of document and directory, commit together in
            // this single SaveChanges.
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                bool result = DeleteDokumentAt(context, dokumentGUID, verzeichnisGUID);

                context.SaveChanges();

                return result;
            }
        }

        /// <summary>
        /// Löscht Beziehung zwischen einem Dokument und einem bestimmten Verzeichnis (Placement).
        /// 
        /// Wenn das Dokument anschließend ohne Verzeichnis besteht, wird auch das Dokument mit gelöscht.
        /// Wenn das Verzeichnis anschließend keine Dokumente mehr enthält, wird auch das Verzeichnis gelöscht
        /// (außer es handelt sich um ein Root-Verzeichnis).
        /// </summary>
        public static bool DeleteDokumentAt(DokumentenmanagementEntities context, string dokumentGUID, string verzeichnisGUID)
        {
            if (context == null)
                throw new ArgumentNullException(nameof(context));



            // Returns false without changing anything when this document is not placed in this
            // directory.
            VerzeichnisseDokumente vd = context.FindEntity<VerzeichnisseDokumente>(c => c.DokumentGUID == dokumentGUID && c.VerzeichnisGUID == verzeichnisGUID);

            if (vd == null)
                return false;

            context.VerzeichnisseDokumente.Remove(vd);



            // The document itself is cleaned up only when FindEntities finds no remaining
            // placement of it; otherwise document and content stay in place, still reachable
            // through the other directories.
            if (context.FindEntities<VerzeichnisseDokumente>(c => c.DokumentGUID == dokumentGUID).Count() == 0)
            {
                DokumentContent dokCont = context.FindEntity<DokumentContent>(c => c.DokumentGUID == dokumentGUID);

                if (dokCont != null)
                {
                    context.DokumentContent.Remove(dokCont);
                }



                DokumentCheckout dokCheck = context.FindEntity<DokumentCheckout>(c => c.DokumentGUID == dokumentGUID);

                if (dokCheck != null)
                {
                    context.DokumentCheckout.Remove(dokCheck);
                }



                {
                    // Device links, history rows and employee access rows of the document are
                    // removed along with it.
                    List<GeraeteDokumente> geraeteDokumente = context.FindEntities<GeraeteDokumente>(c => c.DokumentGUID == dokumentGUID);

                    if (geraeteDokumente.Count() > 0)
                    {
                        context.GeraeteDokumente.RemoveRange(geraeteDokumente);
                    }
                }



                {
                    List<DokumentAenderungen> dokAenderungen = context.FindEntities<DokumentAenderungen>(c => c.DokumentGUID == dokumentGUID);

                    if (dokAenderungen.Count() > 0)
                    {
                        context.DokumentAenderungen.RemoveRange(dokAenderungen);
                    }
                }



                {
                    List<MitarbeiterDokumente> mitarbDoks = context.FindEntities<MitarbeiterDokumente>(c => c.DokumentGUID == dokumentGUID);

                    if (mitarbDoks.Count > 0)
                    {
                        context.MitarbeiterDokumente.RemoveRange(mitarbDoks);
                    }
                }



                //Sync-Tabellen
                DokumentBufferDA<DokumentDownloadBuffer>.Clear(context, dokumentGUID);
                // Pending upload, download and thumbnail buffer entries of the document are
                // cleared as well.
                DokumentBufferDA<DokumentUploadBuffer>.Clear(context, dokumentGUID);
                DokumentBufferDA<ThumbUploadBuffer>.Clear(context, dokumentGUID);



                Dokumente dok = context.FindEntity<Dokumente>(c => c.DokumentGUID == dokumentGUID);

                if (dok != null)
                {
                    context.Dokumente.Remove(dok);

                    // A file on disk is deleted immediately, before the caller saves; a failed
                    // delete is only logged.
                    if (!dok.InDBGespeichert && File.Exists(dok.FilenameMitPfadKorrigiert))
                    {
                        try
                        {
                            File.Delete(dok.FilenameMitPfadKorrigiert);
                        }
                        catch (Exception ex)
                        {
                            DmsLogger.Instance.WriteEntry($"{nameof(DeleteDokumentAt)}: Fehler beim Löschen der Dokument-Datei {Path.GetFileName(dok.FilenameMitPfadKorrigiert)}\n{ex}", TraceEventType.Warning);
                        }
                    }
                }
            }



            //Verzeichnis löschen, wenn es keine Dokumente mehr enthält
            if (context.FindEntities<VerzeichnisseDokumente>(c => c.VerzeichnisGUID == verzeichnisGUID).Count() == 0)
            {
                // This check runs after every removed placement, whether or not the document
                // itself was deleted.
                VerzeichnisDA.DeleteVerzeichnis(context, verzeichnisGUID, false);
            }


            // True means that one placement was removed.
            return true;
        }

        public static int DeleteDokumentEverywhere(string dokumentGUID)
        {
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                int result = DeleteDokumentEverywhere(context, dokumentGUID);

                context.SaveChanges();

                return result;
            }
        }

        /// <summary>
        /// Löscht Beziehung zwischen einem Dokument und JEDEM Verzeichnis (Placement).
        /// 
        /// Dokumente ab, die ohne Verzeichnis bestehen würden, werden ebenfalls gelöscht.
        /// Verzeichnis ab, die keine Dokumente mehr enthalten, werden ebenfalls gelöscht
        /// (außer es handelt sich um ein Root-Verzeichnis).
        /// </summary>
        /// <param name="dokumentGUID"></param>
        /// <returns>Anzahl der gelöschten Beziehungen zwischen Dokumenten und Verzeichnissen</returns>
        public static int DeleteDokumentEverywhere(DokumentenmanagementEntities context, string dokumentGUID)
        {
            if (context == null)
                throw new ArgumentNullException(nameof(context));



            int result = 0;

            // The directory GUIDs are materialized with ToList before the loop, so removing
            // placements inside it does not change the sequence being enumerated; a document
            // placed in three directories returns 3.
            foreach (string verzGUID in context.VerzeichnisseDokumente.Where(c => c.DokumentGUID == dokumentGUID).Select(c => c.VerzeichnisGUID).ToList())
            {
                if (DeleteDokumentAt(context, dokumentGUID, verzGUID))
                {
                    result++;
                }
            }

            return result;
        }
        #endregion



        #region Dokumente verschieben und kopieren
        /// <summary>
        /// Dokument zuweisen oder verschieben (von Quelle zu Ziel).
        /// 
        /// Gibt den Destination-Verzeichnis-Platzhalter-Datensatz zurück;
        /// wird das Dokument nicht gefunden, wird null zurückgegeben.
        /// </summary>
        /// <returns>Destination-Platzhalter-Datensatz</returns>
        public static VerzeichnisseDokumente PlaceDokument(string dokumentGUID, int firmenNr, string adresseKey, string auftragKey, string hauptkategorieGUID, string unterkategorieGUID, string ordnerPfad)
        {
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                VerzeichnisseDokumente verzDok = PlaceDokument(context, dokumentGUID, firmenNr, adresseKey, auftragKey, hauptkategorieGUID, unterkategorieGUID, ordnerPfad);

                context.SaveChanges();

                return verzDok;
            }
        }

        /// <summary>
        /// Dokument zuweisen oder verschieben (von Quelle zu Ziel).
        /// 
        /// Gibt den Destination-Verzeichnis-Platzhalter-Datensatz zurück;
        /// wird das Dokument nicht gefunden, wird null zurückgegeben.
        /// </summary>
        /// <returns>Destination-Platzhalter-Datensatz</returns>
        public static VerzeichnisseDokumente PlaceDokument(DokumentenmanagementEntities context, string dokumentGUID, int firmenNr, string adresseKey, string auftragKey, string hauptkategorieGUID, string unterkategorieGUID, string ordnerPfad)
        {
            if (context == null)
                throw new ArgumentNullException(nameof(context));

            if (string.IsNullOrEmpty(dokumentGUID))
                throw new ArgumentException("dokumentGUID leer", nameof(dokumentGUID));



            // A missing document yields null before any directory is looked up or created.
            Dokumente sourceDok = context.FindEntity<Dokumente>(c => c.DokumentGUID == dokumentGUID);


            if (sourceDok == null)
                return null;



            //Ziel Verzeichnis holen oder erstellen
            var destVerz = VerzeichnisDA.SaveVerzeichnis(context, firmenNr, adresseKey, auftragKey, hauptkategorieGUID, unterkategorieGUID, ordnerPfad);


            //VerzeichnisDokument holen oder erstellen
            var destVerzDok = context.FindEntity<VerzeichnisseDokumente>(c => c.DokumentGUID == dokumentGUID && c.VerzeichnisGUID == destVerz.VerzeichnisGUID);


            // An existing placement is returned unchanged, so placing a document twice never
            // creates a duplicate link; placements in other directories stay, and removing them is
            // left to MoveDokument.
            if (destVerzDok == null)
            {
                destVerzDok = new VerzeichnisseDokumente
                {
                    ID = 0,
                    DokumentGUID = dokumentGUID,
                    VerzeichnisGUID = destVerz.VerzeichnisGUID
                };


                // The link is only queued; it reaches the database with the caller's SaveChanges.
                context.VerzeichnisseDokumente.Add(destVerzDok);
            }



            return destVerzDok;
        }



        /// <summary>
        /// Dokument kopieren (von Quelle zu Ziel). Die Felder "ID", "DokumentGUID" und "DatenQuelle" werden nicht kopiert.
        /// 
        /// Gibt den Destination-Verzeichnis-Platzhalter-Datensatz zurück;
        /// wird das Quelldokument nicht gefunden, wird null zurückgegeben.
        /// </summary>
        /// <returns>Destination-Platzhalter-Datensatz</returns>
        public static VerzeichnisseDokumente CopyDokument(string sourceDokumentGUID, int destFirmenNr, string destAdresseKey, string destAuftragKey, string destHauptkategorieGUID, string destUnterkategorieGUID, string destOrdnerPfad)
        {
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                VerzeichnisseDokumente verzDok = CopyDokument(context, sourceDokumentGUID, destFirmenNr, destAdresseKey, destAuftragKey, destHauptkategorieGUID, destUnterkategorieGUID, destOrdnerPfad);

                context.SaveChanges();

                return verzDok;
            }
        }

        /// <summary>
        /// Dokument kopieren (von Quelle zu Ziel). Die Felder "ID", "DokumentGUID" und "DatenQuelle" werden nicht kopiert.
        /// 
        /// Gibt den Destination-Verzeichnis-Platzhalter-Datensatz zurück;
        /// wird das Quelldokument nicht gefunden, wird null zurückgegeben.
        /// </summary>
        /// <returns>Destination-Platzhalter-Datensatz</returns>
        public static VerzeichnisseDokumente CopyDokument(DokumentenmanagementEntities context, string sourceDokumentGUID, int destFirmenNr, string destAdresseKey, string destAuftragKey, string destHauptkategorieGUID, string destUnterkategorieGUID, string destOrdnerPfad)
        {
            // AppName goes into the copy's DatenQuelle, so it must be set before anything is
            // copied.
            if (string.IsNullOrEmpty(CodexSSt.AppName))
                throw new InvalidOperationException(@"Der Name der Applikation wurde nicht festgelegt.");



            var sourceDok = context.FindEntity<Dokumente>(c => c.DokumentGUID == sourceDokumentGUID);

            if (sourceDok == null)
                return null;



            //Feldinhalte kopieren
            var destDok = new Dokumente();
            // Copies the public instance properties declared on Dokumente itself, not inherited
            // ones, into the new object; ID and DokumentGUID are reset below so that SaveDokument
            // treats it as new and generates a GUID.
            Mapper.Map(sourceDok, destDok, BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Public);


            destDok.ID = 0;
            destDok.DokumentGUID = "";



            string datenQuelle = destDok.DatenQuelle ?? "";
            // An earlier copy note is dropped before the new one is appended, so repeated copies
            // do not stack notes: "Scan (Kopie durch A)" copied by application B becomes "Scan
            // (Kopie durch B)". A null DatenQuelle gives " (Kopie durch B)" with a leading space.
            int posKopierteVon = datenQuelle.IndexOf("(Kopie");

            if (posKopierteVon >= 0)
                datenQuelle = datenQuelle.Substring(0, posKopierteVon).TrimEnd();


            datenQuelle = datenQuelle + " (Kopie durch " + CodexSSt.AppName + ")";
            destDok.DatenQuelle = datenQuelle;



            // Source content path: text-only copies need none; DB-stored sources are written to a
            // temp file by Filename, which returns "" when no content exists, and SaveDokument
            // then rejects the non-text copy; file-stored sources use their stored file directly.
            // SaveDokument copies the content again into the new document's own storage.
            string dateipfad = sourceDok.IstNurTextDokument ? "" : (sourceDok.InDBGespeichert ? DokumentDA.Filename(sourceDok, false, true, readFromDownloadBuffer: true) : sourceDok.FilenameMitPfadKorrigiert);

            // The copy is saved as a new document by the signed-in user at the current time, with
            // OCR following the global setting.
            SaveDokument(context, destDok, CodexSSt.AngemeldeterUser, sourceDok.IstNurTextDokument, CodexSSt.OCRTextErkennung, dateipfad, DateTime.Now);



            // destDok.DokumentGUID was generated inside SaveDokument; the new document row and its
            // placement are both written by the caller's SaveChanges.
            return PlaceDokument(context, destDok.DokumentGUID, destFirmenNr, destAdresseKey, destAuftragKey, destHauptkategorieGUID, destUnterkategorieGUID, destOrdnerPfad);
        }



        /// <summary>
        /// Dokument-Beziehung (=> nicht Dokument-Datensatz) verschieben (von Quelle zu Ziel).
        /// 
        /// Gibt den Destination-Verzeichnis-Platzhalter-Datensatz zurück;
        /// wird die Quell-Beziehung nicht gefunden, wird null zurückgegeben.
        /// </summary>
        /// <returns>Destination-Platzhalter-Datensatz</returns>
        public static VerzeichnisseDokumente MoveDokument(string sourceDokumentGUID, string sourceVerzeichnisGUID, int destFirmenNr, string destAdresseKey, string destAuftragKey, string destHauptkategorieGUID, string destUnterkategorieGUID, string destOrdnerPfad)
        {
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                VerzeichnisseDokumente verzDok = MoveDokument(context, sourceDokumentGUID, sourceVerzeichnisGUID, destFirmenNr, destAdresseKey, destAuftragKey, destHauptkategorieGUID, destUnterkategorieGUID, destOrdnerPfad);

                context.SaveChanges();

                return verzDok;
            }
        }

        /// <summary>
        /// Dokument-Beziehung (=> nicht Dokument-Datensatz) verschieben (von Quelle zu Ziel).
        /// 
        /// Gibt den Destination-Verzeichnis-Platzhalter-Datensatz zurück;
        /// wird die Quell-Beziehung nicht gefunden, wird null zurückgegeben.
        /// </summary>
        /// <returns>Destination-Platzhalter-Datensatz</returns>
        public static VerzeichnisseDokumente MoveDokument(DokumentenmanagementEntities context, string sourceDokumentGUID, string sourceVerzeichnisGUID, int destFirmenNr, string destAdresseKey, string destAuftragKey, string destHauptkategorieGUID, string destUnterkategorieGUID, string destOrdnerPfad)
        {
            if (string.IsNullOrEmpty(sourceDokumentGUID))
                throw new ArgumentException("sourceDokumentGUID leer.", nameof(sourceDokumentGUID));

            if (string.IsNullOrEmpty(sourceVerzeichnisGUID))
                throw new ArgumentException("sourceVerzeichnisGUID leer.", nameof(sourceVerzeichnisGUID));

            // The destination needs a company number and a main category; address, order,
            // subcategory and folder path may be empty.
            if (destFirmenNr == 0)
                throw new ArgumentException("destFirmenNr ist 0.", nameof(destFirmenNr));

            if (string.IsNullOrEmpty(destHauptkategorieGUID))
                throw new ArgumentException("destHauptkategorieGUID leer.", nameof(destHauptkategorieGUID));



            // The source placement must exist, otherwise null is returned and nothing changes.
            var sourceVerzDok = context.FindEntity<VerzeichnisseDokumente>(c => c.DokumentGUID == sourceDokumentGUID && c.VerzeichnisGUID == sourceVerzeichnisGUID);


            if (sourceVerzDok == null)
                return null;





            //Destination-Verzeichnis und -VerzeichnisDokument holen oder anlegen
            VerzeichnisseDokumente destVerzDok = PlaceDokument(context, sourceDokumentGUID, destFirmenNr, destAdresseKey, destAuftragKey, destHauptkategorieGUID, destUnterkategorieGUID, destOrdnerPfad);


            // PlaceDokument returns null only when the document row is missing, which is turned
            // into an exception here.
            if (destVerzDok == null)
                throw new Exception("Dokument-Zuordnung fehlgeschlagen", new NullReferenceException("destVerzDok == null"));



            //VerzeichnisseDokumente verschieben = nur neu ablegen falls zuvor als Quelle angegeben
            if (destVerzDok.VerzeichnisGUID != sourceVerzeichnisGUID)
            {
                // The source placement is removed only when the target is a different directory;
                // moving into the same directory keeps the single link. DeleteDokumentAt may then
                // also delete the source directory if it is left empty.
                DeleteDokumentAt(context, sourceDokumentGUID, sourceVerzeichnisGUID);
            }


            return destVerzDok;
        }
        #endregion





        #region Zugangsrechte-Methoden auf CodexAppPro (MitarbeiterDokument)
        /// <summary>
        /// Rows in MitarbeiterDokumente grant access; a row with an empty MitarbeiterGUID stands
        /// for all employees, so this list may contain null or "".
        /// </summary>
        public static List<string> GetMitarbeiterGUIDsByDokumentGUID(string dokumentGUID)
        {
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                return context.MitarbeiterDokumente.Where(x => x.DokumentGUID == dokumentGUID).Select(x => x.MitarbeiterGUID).ToList();
            }
        }

        public static List<string> GetDokumentGUIDsByMitarbeiterGUID(string mitarbeiterGUID)
        {
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                return context.MitarbeiterDokumente.Where(x => x.MitarbeiterGUID == mitarbeiterGUID).Select(x => x.DokumentGUID).ToList();
            }
        }

        /// <summary>
        /// A document counts as synchronized as soon as any MitarbeiterDokumente row exists for it,
        /// whether for one employee or for all.
        /// </summary>
        public static bool IsDokSynchronized(string dokumentGUID)
        {
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                return IsDokSynchronized(context, dokumentGUID);
            }
        }

        public static bool IsDokSynchronized(DokumentenmanagementEntities context, string dokumentGUID)
        {
            return context.FindEntities<MitarbeiterDokumente>(c => c.DokumentGUID == dokumentGUID).Count() > 0;
        }

        /// <summary>
        /// Queues the content in the document upload buffer and, for images when
        /// CodexSSt.BetaThumbUpload is set, a compressed thumbnail as well. The return value
        /// reflects only the document write; a missing thumbnail is only logged.
        /// </summary>
        private static bool PushDokToUploadBuffers(DokumentenmanagementEntities context, string dokumentGUID, byte[] dokContentBytes, bool isImageFile)
        {
            bool result = DokumentBufferDA<DokumentUploadBuffer>.WriteDokContent(context, dokumentGUID, dokContentBytes);



            if (isImageFile && CodexSSt.BetaThumbUpload)
            {
                byte[] thumbBytes = CompressImageToThumb(dokContentBytes);

                if (thumbBytes != null)
                {
                    DokumentBufferDA<ThumbUploadBuffer>.WriteDokContent(context, dokumentGUID, thumbBytes);
                }
                else
                {
                    DmsLogger.Instance.WriteEntry($"Für das Dokument mit der DokumentGUID {dokumentGUID} konnte kein Bild-Thumb erstellt werden", TraceEventType.Warning);
                }
            }


            return result;
        }

        /// <summary>
        /// Shared core of both upload methods; it reports problems through error instead of
        /// throwing and returns at the first one. It finds the document, writes its content to a
        /// temp file via Filename (which also takes in downloaded buffer content), pushes the bytes
        /// to the upload buffers, removes rows with empty MitarbeiterGUID, and adds a row for each
        /// given GUID that is not yet present. Nothing is saved here.
        /// </summary>
        private static void UploadDokToCodexAppProIntern(DokumentenmanagementEntities context, string dokumentGUID, IEnumerable<string> mitarbeiterGUIDs, out string error)
        {
            error = "";

            if (string.IsNullOrEmpty(dokumentGUID))
            {
                error = "\"dokumentGUID\" kann nicht NULL oder leer sein.";
                return;
            }


            // An empty list is treated as an error, not as a call that does nothing.
            if (mitarbeiterGUIDs == null || mitarbeiterGUIDs.Count() == 0)
            {
                error = "\"mitarbeiterGUIDs\" kann nicht NULL oder leer sein.";
                return;
            }



            #region Dok-Datensatz. wichtige Infos sammeln
            var dokumentDataset = context.FindEntity<Dokumente>(c => c.DokumentGUID == dokumentGUID);

            if (dokumentDataset == null)
            {
                error = @"Der Dokument-Datensatz mit der GUID " + dokumentGUID + " wurde nicht in der Datenbank gefunden.";
                return;
            }



            // With create true, every call writes a temp copy, even for file-stored documents; a
            // "" result fails the File.Exists check below and produces the not-found error.
            string filenameMitPfad = DokumentDA.Filename(dokumentDataset, false, true, readFromDownloadBuffer: true);

            if (!File.Exists(filenameMitPfad))
            {
                error = @"Die Dokument-Datei mit der GUID " + dokumentGUID + " wurde nicht gefunden.";
                return;
            }
            #endregion



            //Dokument-Datei (und ggf. Thumb) übertragen
            byte[] dokContentBytes = GetBytes(filenameMitPfad);

            if (!PushDokToUploadBuffers(context, dokumentDataset.DokumentGUID, dokContentBytes, FileHelper.IsImageFile(filenameMitPfad)))
            {
                error = @"Das Dokument mit der GUID " + dokumentGUID + " konnte nicht in den Upload-Buffer übertragen werden.";
                return;
            }



            //Sync-Tabelle (server-push) bereinigen, z.B.: von einem MitarbeiterGUID==null auf bestimmten MitarbeiterGUID einstellen
            List<MitarbeiterDokumente> mdok2s = context.FindEntities<MitarbeiterDokumente>(x => x.DokumentGUID == dokumentGUID && string.IsNullOrEmpty(x.MitarbeiterGUID));

            // Adding specific employees removes the all-employees rows, so a document shared with
            // everyone becomes one shared with just those employees.
            context.MitarbeiterDokumente.RemoveRange(mdok2s);




            //Zugangsrechte einstellen
            foreach (string mitarbeiterGUID in mitarbeiterGUIDs)
            {
                // Existing grants are kept, so repeating the call adds no duplicates.
                var mdok = context.FindEntity<MitarbeiterDokumente>(x => x.DokumentGUID == dokumentGUID && x.MitarbeiterGUID == mitarbeiterGUID);

                if (mdok == null)
                {
                    context.MitarbeiterDokumente.Add(new MitarbeiterDokumente
                    {
                        DokumentGUID = dokumentGUID,
                        MitarbeiterGUID = mitarbeiterGUID
                    });
                }
            }
        }

        /// <summary>
        /// Hinzufügen von mehreren Dokument-Mitarbeiter-Zugangsrechten mit der gleichen Dokument-GUID.
        /// </summary>
        /// <param name="mitarbeiterGUIDs">Die MitarbeiterGUIDs der Mitarbeiter, die dieses Dokument Zugriffsrechte erhalten sollen.</param>
        /// <returns>True wenn ein Fehler aufgetreten ist, sonst false</returns>
        public static bool UploadDokToCodexAppPro(string dokumentGUID, IEnumerable<string> mitarbeiterGUIDs, out string error)
        {
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                // Null and empty GUIDs are filtered out, so this method never creates an
                // all-employees row; a list holding only empty entries ends in the
                // "mitarbeiterGUIDs" error.
                List<string> realMitarbeiterGUIDs = mitarbeiterGUIDs.Where(x => !string.IsNullOrEmpty(x)).ToList();

                UploadDokToCodexAppProIntern(context, dokumentGUID, realMitarbeiterGUIDs, out error);

                // SaveChanges runs whether or not error was set, committing whatever was queued
                // before an early return.
                context.SaveChanges();

                // Example: success leaves error as "" and returns false, while a missing document
                // returns true with the message in error.
                return !string.IsNullOrEmpty(error);
            }
        }

        /// <summary>
        /// Dokument wird für alle Mitarbeiter freigegeben (ein Zugangsrecht ohne MitarbeiterGUID). Bisherige Zugangsrechte werden entfernt.
        /// </summary>
        /// <returns>True wenn ein Fehler aufgetreten ist, sonst false</returns>
        public static bool UploadDokToCodexAppProForAll(string dokumentGUID, out string error)
        {
             using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                //Zugangsrechteschema löschen
                {
                    // All grants of the document are removed first, specific and general, before
                    // the single general grant is added.
                    List<MitarbeiterDokumente> mitarbDoks = context.FindEntities<MitarbeiterDokumente>(x => x.DokumentGUID == dokumentGUID);

                    context.MitarbeiterDokumente.RemoveRange(mitarbDoks);
                }

                //neues Zugangsrechteschema einstellen
                UploadDokToCodexAppProIntern(context, dokumentGUID, new List<string> { null }, out error);

                context.SaveChanges();

                return !string.IsNullOrEmpty(error);
            }
        }


        /// <summary>
        /// Removes the all-employees rows and the grants of the given employees. When FindEntities
        /// then finds no grant left, the document and thumbnail upload buffers are cleared, so
        /// nothing stays queued for a document shared with nobody. Errors are reported through
        /// error, as in the upload counterpart.
        /// </summary>
        private static void RemoveDokFromCodexAppProIntern(DokumentenmanagementEntities context, string dokumentGUID,
            IEnumerable<string> mitarbeiterGUIDs, out string error)
        {
            error = "";


            if (string.IsNullOrEmpty(dokumentGUID))
            {
                error = "\"dokumentGUID\" kann nicht NULL oder leer sein.";
                return;
            }


            if (mitarbeiterGUIDs == null || mitarbeiterGUIDs.Count() == 0)
            {
                error = "\"mitarbeiterGUIDs\" kann nicht NULL oder leer sein.";
                return;
            }



            //Zugangsrechte ohne MitarbeiterGUID löschen...
            {
                // A general grant is withdrawn whenever specific employees lose access, so the
                // document is no longer shared with all employees.
                List<MitarbeiterDokumente> mitarbDoks = context.FindEntities<MitarbeiterDokumente>(x => x.DokumentGUID == dokumentGUID && string.IsNullOrEmpty(x.MitarbeiterGUID));

                context.MitarbeiterDokumente.RemoveRange(mitarbDoks);
            }



            //...und die der angegebenen Mitarbeiter löschen
            foreach (string mitarbeiterGUID in mitarbeiterGUIDs)
            {
                var mdok = context.FindEntity<MitarbeiterDokumente>(x => x.DokumentGUID == dokumentGUID && x.MitarbeiterGUID == mitarbeiterGUID);

                if (mdok != null)
                {
                    context.MitarbeiterDokumente.Remove(mdok);
                }
            }



            //Dok aus Upload-Buffer löschen falls notwendig
            if (context.FindEntities<MitarbeiterDokumente>(x => x.DokumentGUID == dokumentGUID).ToList().Count == 0)
            {
                DokumentBufferDA<DokumentUploadBuffer>.Clear(context, dokumentGUID);
                DokumentBufferDA<ThumbUploadBuffer>.Clear(context, dokumentGUID);
            }
        }

        /// <summary>
        /// Entzug von mehreren Mitarbeiter-Dokument-Zugangsrechten mit der gleichen Dokument-GUID.
        /// </summary>
        /// <param name="mitarbeiterGUIDs">Die MitarbeiterGUIDs der Mitarbeiter, die die Zugriffsrechte für diese Dokument verlohren haben.</param>
        /// <returns>True wenn ein Fehler aufgetreten ist, sonst false</returns>
        public static bool RemoveDokFromCodexAppPro(string dokumentGUID, IEnumerable<string> mitarbeiterGUIDs, out string error)
        {
            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                // Empty GUIDs are dropped here; the intern method removes rows with an empty
                // MitarbeiterGUID anyway.
                List<string> realMitarbeiterGUIDs = mitarbeiterGUIDs.Where(x => !string.IsNullOrEmpty(x)).ToList();

                RemoveDokFromCodexAppProIntern(context, dokumentGUID, realMitarbeiterGUIDs, out error);

                context.SaveChanges();

                return !string.IsNullOrEmpty(error);
            }
        }

        /// <summary>
        /// Collects every current grant, including rows with an empty MitarbeiterGUID, and
        /// withdraws them all; when there is none, nothing changes and false is returned.
        /// </summary>
        public static bool RemoveDokFromCodexAppProForAll(string dokumentGUID, out string error)
        {
            error = "";

            using (DokumentenmanagementEntities context = new DokumentenmanagementEntities())
            {
                List<string> mitarbeiterGUIDs = context.FindEntities<MitarbeiterDokumente>(x => x.DokumentGUID == dokumentGUID).Select(x => x.MitarbeiterGUID).ToList();

                if (mitarbeiterGUIDs.Count > 0)
                {
                    RemoveDokFromCodexAppProIntern(context, dokumentGUID, mitarbeiterGUIDs, out error);

                    context.SaveChanges();
                }

                return !string.IsNullOrEmpty(error);
            }
        }
        #endregion
    }
}
