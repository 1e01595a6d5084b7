/*
 * Pulls documents changed since a given time from the Codex web service, writes each file into a
 * folder under the document path and registers it with the document management component. An
 * existing document gets its file, metadata and filing replaced, and a new one is added. Main and
 * sub categories are resolved against the DMS database first. Two further methods act on the
 * server side: one sends the GUIDs of all documents in the DMS database, and the other deletes
 * items of projects or repair orders that have no synchro entry. Each method opens its own
 * database contexts and reports failure by logging and returning false rather than throwing.
 */
using AbgleichVelvelor.Data.ModelDMS;
using AbgleichVelvelor.Data.ModelVelvelor;
using AbgleichVelvelor.Data.ModelVelvelorMandant;
using AbgleichVelvelor.Lib.Logic;
using AbgleichVelvelor.Lib.Utils;
using AbgleichVelvelor.Shared;
using Dokumentenmanagement.API;
using Microsoft.EntityFrameworkCore;
namespace AbgleichVelvelor.Lib.Abgleich
{
    internal class Dokumente
    {
        readonly CodexServices _swaggerClient;
        readonly ILogger _logger;
        readonly IDokumentenmanagement _dokuMan;
        readonly string _connectionStringDMS;
        readonly string _connectionStringVelvelorMandant;
        readonly string _connectionStringVelvelor;
        /// <summary>
        /// Builds the base folders for order and address documents from the dokuPath given to the
        /// constructor.
        /// </summary>
        readonly DokuPathHelper _dokuPathHelper;

        public Dokumente(CodexServices swaggerClient, ILogger logger, IDokumentenmanagement dokuMan, string dokuPath, string connectionStringDMS, string connectionStringVelvelorMandant, string connectionStringVelvelor)
        {
            _swaggerClient = swaggerClient;
            _logger = logger;
            _dokuMan = dokuMan;
            _connectionStringDMS = connectionStringDMS;
            _connectionStringVelvelorMandant = connectionStringVelvelorMandant;
            _connectionStringVelvelor = connectionStringVelvelor;
            _dokuPathHelper = new DokuPathHelper(dokuPath);
        }

        /// <summary>
        /// Returns true only if no DMS call logged an error. A failing DMS call marks the run as
        /// failed, but the loop goes on with the next document. An exception stops the remaining
        /// documents and returns false through the catch.
        /// </summary>
        public async Task<bool> AbgleichenZuVelvelor(string kundeNr, string kennungServices, string passwordServices, DateTime lastUpdate)
        {
            try
            {
                using (DBContextDMS contextDMS = new DBContextDMS(_connectionStringDMS))
                {
                    using (DBContextVelvelorMandant contextMandant = new DBContextVelvelorMandant(_connectionStringVelvelorMandant))
                    {
                        bool errorsOccured = false;
                        // Asks the service for documents changed since lastUpdate; each container
                        // carries the document, its directory data, the raw file bytes and its
                        // change history.
                        foreach (DokumentContainer container in await _swaggerClient.GetDokumenteV1Async(kundeNr, kennungServices, passwordServices, "ABGLEICH", "codex", lastUpdate))
                        {
                            Lib.Dokumente dok = container.Dokument;
                            Lib.Verzeichnisse verz = container.Verzeichniss;
                            string extraInfo = verz.OrdnerBezeichnung;
                            byte[] contentBytes = container.Content;
                            // Takes the newest change entry so that the displayed user and date
                            // come from the last edit. With no change entries, both fall back to
                            // the creator and the creation time.
                            DokumentAenderungen? aend = container.Aenderungen?.OrderByDescending(c => c.GeaendertAm).FirstOrDefault();
                            string angezeigterBenutzerName = aend == null ? dok.ErstelltDurch : aend.GeaendertDurch;
                            DateTime? letztesAeandDatum = aend == null ? dok.ErstelltAm?.LocalDateTime : aend.GeaendertAm?.LocalDateTime;

                            // AuftragKey carries a one-letter prefix that is cut off here. For
                            // example, "R1234" gives auftragKey "1234" and isRepAuftrag true,
                            // while "P1234" gives "1234" and false.
                            string auftragKey = String.IsNullOrEmpty(verz.AuftragKey) ? "" : verz.AuftragKey.Substring(1);
                            bool isRepAuftrag = !String.IsNullOrEmpty(verz.AuftragKey) && verz.AuftragKey.StartsWith("R");
                            string adresseKey = verz.AdresseKey;
                            string adressgruppe = Adressgruppe.FromAdresseKey(adresseKey);
                            // The group's length is cut off the front of the key: if
                            // FromAdresseKey returns "K" for "K100", partnerNr is "100".
                            string partnerNr = String.IsNullOrEmpty(adresseKey) ? "" : adresseKey.Substring(adressgruppe.Length);
                            string path;
                            // Documents linked to an order go under that order's folder, and all
                            // others go under the address folder.
                            if (!String.IsNullOrEmpty(auftragKey))
                                path = _dokuPathHelper.GetAuftragDokuPath(auftragKey, isRepAuftrag, partnerNr, adressgruppe);
                            else
                                path = _dokuPathHelper.GetAdresseDokuPath(partnerNr, adressgruppe);
                            // Images and other files land in separate subfolders, and images are
                            // further grouped into a dd.MM.yy folder named after their creation
                            // date when that date is known.
                            string importDir = FileHelper.IsImageFile(dok.Filename) ? "Bilder" : "DokuApp";
                            path = Path.Combine(path, importDir);
                            if (FileHelper.IsImageFile(dok.Filename))
                            {
                                string? dmyForThumb = dok.ErstelltAm?.LocalDateTime.ToString("dd.MM.yy");
                                if (!String.IsNullOrEmpty(dmyForThumb))
                                    path = Path.Combine(path, dmyForThumb);
                            }
                            // CreateDirectory also creates any missing parent folders.
                            if (!Directory.Exists(path))
                                Directory.CreateDirectory(path);

                            // Invalid filename characters become underscores, and the path then
                            // passes through CreateUniqueFilePath before FileMode.Create, which
                            // would otherwise truncate an existing file of that name.
                            string savePath = Path.Combine(path, FileHelper.ReplaceInvalidFileNameChars(dok.Filename, "_"));
                            savePath = FileHelper.CreateUniqueFilePath(savePath);
                            using (FileStream targetStream = new FileStream(savePath, FileMode.Create))
                            {
                                // The whole payload is written in one call; a null Content throws
                                // here and ends the whole run through the catch.
                                targetStream.Write(contentBytes, 0, contentBytes.Count());
                                targetStream.Close();
                            }

                            string? codexId;

                            // die Kennung der Hauptkatagorie oder der Unterkatagorie suchen.
                            // Falls die Unterkategorie gefunden wird, wird die Hauptkategorie über sie ermittelt:
                            Data.ModelDMS.Hauptkategorien? haupt = null;
                            // When the subcategory is found, its own HauptkategorieGUID decides
                            // the main category and the directory's main category GUID is ignored.
                            Data.ModelDMS.Unterkategorien? unterkategorie = contextDMS.Unterkategoriens.FirstOrDefault(c => c.UnterkategorieGUID == verz.UnterkategorieGUID);
                            if (unterkategorie == null)
                                haupt = contextDMS.Hauptkategoriens.FirstOrDefault(c => c.HauptkategorieGUID == verz.HauptkategorieGUID);
                            else
                                haupt = contextDMS.Hauptkategoriens.FirstOrDefault(c => c.HauptkategorieGUID == unterkategorie.HauptkategorieGUID);
                            // falls Haupt-Kennung nicht gefunden wurde; ist es wahrscheinlich Fotos oder Bilder
                            if (haupt == null)
                            {
                                // First throws if this fixed main category row is absent, which
                                // aborts the run through the catch; the subcategory is dropped so
                                // the main category's CodexID is used.
                                haupt = contextDMS.Hauptkategoriens.First(c => c.HauptkategorieGUID == "3b802fcf-8e65-488f-bdc3-45c9696e9b15");
                                unterkategorie = null;
                            }
                            // codexId is the subcategory's CodexID when one was resolved, else the
                            // main category's.
                            if (unterkategorie != null)
                                codexId = unterkategorie.CodexID;
                            else
                                codexId = haupt.CodexID;

                            // sichtVerz stays "unberechnet" only for one specific subcategory
                            // GUID; for every other subcategory, and when none was resolved, it
                            // becomes null.
                            string? sichtVerz = "unberechnet";
                            if (unterkategorie?.UnterkategorieGUID != "f6e7755c-2b5d-4ba9-ae73-f273019b013d")
                                sichtVerz = null;

                            // An empty data source falls back to the document management
                            // component's app name.
                            string? datenQuelle = String.IsNullOrEmpty(dok.DatenQuelle) ? _dokuMan.SharedAppName : dok.DatenQuelle;
                            // Existing document: the file is replaced, then the metadata, then the
                            // filing location. LastError is checked after each step, so a failed
                            // step does not stop the later ones.
                            if (contextDMS.Dokumentes.Any(c => c.DokumentGUID == dok.DokumentGUID))
                            {
                                _dokuMan.DokumentDateiAustauschen(dok.DokumentGUID, savePath, dok.Filename, false, angezeigterBenutzerName, letztesAeandDatum);
                                if (!String.IsNullOrEmpty(_dokuMan.LastError))
                                {
                                    _logger.Log($"Fehler beim Speichern der Datei des Dokuments mit der GUID '{dok.DokumentGUID}' und dem Schlagwort '{dok.Schlagworte}'\n{_dokuMan.LastError}", Severity.Error);
                                    errorsOccured = true;
                                }
                                _dokuMan.DokumentDatenAktualisieren(dok.DokumentGUID, sichtVerz, dok.Schlagworte, dok.Bezeichnung, dok.Volltext, dok.Filename, datenQuelle, null, null);
                                if (!String.IsNullOrEmpty(_dokuMan.LastError))
                                {
                                    _logger.Log($"Fehler beim Aktualisieren der Meta-Daten des Dokuments mit der GUID '{dok.DokumentGUID}' und dem Schlagwort '{dok.Schlagworte}'\n{_dokuMan.LastError}", Severity.Error);
                                    errorsOccured = true;
                                }
                                // Filing passes the raw AuftragKey and AdresseKey with their
                                // prefixes, unlike the folder path, which uses the stripped
                                // values.
                                _dokuMan.DokumentAblegen(dok.DokumentGUID, verz.FirmenNr, verz.AdresseKey, verz.AuftragKey, codexId, extraInfo);
                                if (!String.IsNullOrEmpty(_dokuMan.LastError))
                                {
                                    _logger.Log($"Fehler bei der Verzeichnis-Ablage des Dokuments mit der GUID '{dok.DokumentGUID}' und dem Schlagwort '{dok.Schlagworte}'\n{_dokuMan.LastError}", Severity.Error);
                                    errorsOccured = true;
                                }
                            }
                            else
                            {
                                // New document: partnerNr goes only into the slot matching its
                                // address group (K, L, A, I, S or MA), and every other slot gets
                                // null, so for any other group none is filled. The creator and
                                // creation time are used here, not the last change.
                                _dokuMan.DokumentHinzufuegen(verz.FirmenNr, savePath, codexId, dok.Bezeichnung, dok.Schlagworte, dok.Volltext, verz.AuftragKey,
                                                             adressgruppe == "K" ? partnerNr : null, adressgruppe == "L" ? partnerNr : null, adressgruppe == "A" ? partnerNr : null,
                                                             adressgruppe == "I" ? partnerNr : null, adressgruppe == "S" ? partnerNr : null, adressgruppe == "MA" ? partnerNr : null,
                                                             dok.ErstelltDurch, dok.ErstelltAm?.LocalDateTime, dok.Filename, extraInfo, sichtVerz, datenQuelle, dok.DokumentGUID);
                                if (!String.IsNullOrEmpty(_dokuMan.LastError))
                                {
                                    _logger.Log($"Fehler beim Hinzufügen Dokuments mit der GUID '{dok.DokumentGUID}' und dem Schlagwort '{dok.Schlagworte}'\n{_dokuMan.LastError}", Severity.Error);
                                    errorsOccured = true;
                                }
                            }
                        }
                        return !errorsOccured;
                    }
                }
            }
            catch (Exception ex)
            {
                _logger.Log(ex, "Fehler beim Abgleichen der Dokumente zu DMS");
                return false;
            }
        }

        /// <summary>
        /// Sends the GUIDs of every document in the DMS database to the service. It returns true
        /// only when the service reports success; otherwise it logs the service message, or a
        /// no-result note when nothing came back.
        /// </summary>
        public async Task<bool> LoescheVonVelvelor(string kundeNr, string kennungServices, string passwordServices)
        {
            try
            {
                PostResult? postResult;
                using (DBContextDMS context = new DBContextDMS(_connectionStringDMS))
                {
                    // The query has no filter, so every row of the table goes into the list.
                    List<string> guids = context.Dokumentes.Select(c => c.DokumentGUID).ToList();

                    postResult = await _swaggerClient.PostAktuelleProjektitemV1Async(kundeNr, kennungServices, passwordServices, "ABGLEICH", "codex", guids);
                    if (postResult != null && postResult.Success)
                        return true;
                }
                _logger.Log("Fehler beim Löschen der Dokumente auf dem Datenserver\n" + (postResult == null ? "Der Web-API-Aufruf lieferte kein Ergebnis zurück" : postResult.Message), Severity.Error);
                return false;
            }
            catch (Exception ex)
            {
                _logger.Log(ex, "Fehler beim Löschen der Dokumente auf dem Datenserver");
                return false;
            }
        }

        /// <summary>
        /// Finds orders with no synchro entry for the given company and asks the service to delete
        /// their items. The reparatur flag switches between repair orders (prefix R) and projects
        /// (prefix P).
        /// </summary>
        public async Task<bool> LoescheDoksOhneSynchroHaken(string kundeNr, int firmenNr, bool reparatur)
        {
            string bereich;
            try
            {
                using (DBContextDMS contextDMS = new DBContextDMS(_connectionStringDMS))
                {
                    using (DBContextVelvelor contextVelvelor = new DBContextVelvelor(_connectionStringVelvelor))
                    {
                        using (DBContextVelvelorMandant contextVelvelorMandant = new DBContextVelvelorMandant(_connectionStringVelvelorMandant))
                        {
                            bereich = reparatur ? "Reparatur" : "Projekt";
                            // Synchro rows store BezugAuf as the area name, a space and the
                            // number, so "Projekt 4711" becomes "P4711". Rows without that prefix
                            // are dropped, and this filtering runs in memory after the first
                            // ToList.
                            List<string> withSynchro = contextVelvelor.XEVDAVELGlobal_Synchros.Where(c => c.FirmenNr == firmenNr && c.Bereich == bereich)
                                                                                               .ToList()
                                                                                               .Where(c => !String.IsNullOrEmpty(c.BezugAuf) && c.BezugAuf.StartsWith(bereich + " ")) // paranoid...
                                                                                               .Select(c => (reparatur ? "R" : "P") + c.BezugAuf.Substring(bereich.Length + 1))
                                                                                               .Distinct()
                                                                                               .ToList();
                            List<string> availableAuftraege;
                            // Keys are built with the same R or P prefix, so they compare directly
                            // against withSynchro.
                            if (reparatur)
                                availableAuftraege = contextVelvelorMandant.Repara_Vormaskes.Select(c => "R" + c.RepNr).ToList();
                            else
                                availableAuftraege = contextVelvelorMandant.Projek_Vormaskes.Select(c => "P" + c.PrjNr).ToList();
                            // Order keys with no matching synchro key are the ones to delete;
                            // Except also removes duplicates.
                            List<string> ausbuchen = availableAuftraege.Except(withSynchro).ToList();

                            // The return value is the number of deleted items. Zero logs nothing
                            // and still returns true.
                            int loeschung = await _swaggerClient.DeleteProjektItemsByAuftragKeysV1Async(kundeNr, ausbuchen);
                            if (loeschung > 0)
                                _logger.Log($"{loeschung} Dokumente von {(reparatur ? "Reparatur-" : "")}Projekten ohne Synchro-Haken auf dem Datenserver gelöscht", Severity.Information);
                            return true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                _logger.Log(ex, "Fehler beim Löschen der Dokumente ohne Synchro-Haken auf dem Datenserver");
                return false;
            }
        }
    }
}
