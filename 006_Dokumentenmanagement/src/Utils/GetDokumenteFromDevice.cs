/*
 * Imports documents uploaded from a device. LeseDokumente fetches the uploads for the current
 * customer number from the web service and hands them to DokumenteVerarbeitenAsync. That method
 * writes each upload with content to a temp file and passes it to Save. Save resolves the
 * categories and the order address, stores and places the document through DokumentDA, and writes
 * an import protocol entry. Any failure in LeseDokumente is rethrown wrapped with the step that
 * was running.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using CodexConstants;
using Dokumentenmanagement.Logging;
using Dokumentenmanagement.UserSettings;
using DokManServicesNET.ServiceClient.DTOs;
using static Dokumentenmanagement.DataBaseAccess.DBDataAccess;
using Dokumentenmanagement.DB;
using static SkiaSharp.SKImageFilter;

namespace Dokumentenmanagement.Utils
{
    public class GetDokumenteFromDevice
    {

        public static async Task<int> LeseDokumente()
        {
            // Checks
            if (string.IsNullOrEmpty(CodexSSt.CodexKundenNr))
            {
                // Precondition: without a customer number no uploads can be requested.
                throw new InvalidOperationException("CodexSSt.CodexKundenNr leer");
            }

            // Holds the current step so the wrapping exception at the end can name it.
            string Aktion = "";
            try
            {
                Aktion = "Downloaden der Dokumente";
                var getDocUploadsResult = await DokManWebServiceLocator.GetWebService(CodexSSt.DokuAppWebServiceBaseUrl).GetListDokumentUploads(CodexSSt.CodexKundenNr);

                // Get imported Docs
                Aktion = "Speichern der Dokumente";
                int docImported = 0;
                if (getDocUploadsResult.Data != null)
                {
                    var dokUploadList = getDocUploadsResult.Data;
                    // Counts every returned upload, including those later skipped because their
                    // Content is null.
                    docImported = dokUploadList.Count;
                    // Runs synchronously, so all documents are saved before the error check below.
                    DokumenteVerarbeitenAsync(dokUploadList);
                }

                Aktion = "Downloaden der Dokumente";
                // A result can carry both data and an error; the data is already saved when the
                // error is thrown.
                if (getDocUploadsResult.Error != null)
                {
                    throw getDocUploadsResult.Error;
                }

                return docImported;
            }
            catch (Exception ex)
            {
                throw new Exception("Fehler beim " + Aktion, ex);
            }
        }

        private static void DokumenteVerarbeitenAsync(IEnumerable<DokumentUpload> dokUploads)
        {
            // Persist docs from device into cloud
            foreach (var dokUpload in dokUploads.Where(c => c.Content != null))
            {

                // Save Document to temp folder
                if (!Directory.Exists(CodexSSt.TempVerzeichnis)) Directory.CreateDirectory(CodexSSt.TempVerzeichnis);
                // A new GUID as file name avoids collisions in the temp folder, and the original
                // extension is kept.
                string filePath = CodexSSt.TempVerzeichnis + "\\" + Guid.NewGuid().ToString() + Path.GetExtension(dokUpload.Filename);

                using (var fs = new FileStream(filePath, FileMode.Create))
                {
                    fs.Write(dokUpload.Content, 0, dokUpload.Content.Count());
                    // The stream is closed before Save, so the file is complete and no longer held
                    // when Save stores it.
                    fs.Close();

                    Save(dokUpload, filePath);
                }
            }
        }

        private static void Save(DokumentUpload dokUpload, string filePath)
        {
            // Unterkat., HauptKat. ermitteln
            Hauptkategorien hkat = null;
            Unterkategorien ukat = null;
            using (var db = new DB.DokumentenmanagementEntities())
            {
                // The subcategory wins: if its GUID matches, the main category is taken from it
                // and the upload's main category GUID is ignored.
                ukat = db.Unterkategorien.FirstOrDefault(c => c.UnterkategorieGUID == dokUpload.UnterkategorieGUID);
                if (ukat == null)
                {
                    hkat = db.Hauptkategorien.FirstOrDefault(c => c.HauptkategorieGUID == dokUpload.HauptkategorieGUID);
                }
                else
                {
                    hkat = ukat.Hauptkategorie;
                }

                // Wenn Zuordnung unklar, dann nehmen wir "Nicht GGZ"
                if (hkat == null)
                {
                    // First throws if no main category with CodexID "I60" exists; ukat is cleared
                    // so the document is placed without a subcategory.
                    hkat = db.Hauptkategorien.First(c => c.CodexID == "I60");
                    ukat = null;
                }
            }

            // Only documents in subcategory "I03" get status "unberechnet"; all others, including
            // the fallback case, get null.
            var bearbStatus = (ukat?.CodexID == "I03" ? "unberechnet" : (string)null);

            // Neues Dokument anlegen
            Dokumente dok = new Dokumente()
            {
                Filename = dokUpload.Filename,
                Schlagworte = dokUpload.Schlagworte,
                Bezeichnung = dokUpload.Bezeichnung,
                ErstelltAm = dokUpload.ErstelltAm,
                ErstelltDurch = CodexSSt.AngemeldeterUser,
                DatenQuelle = "DokuApp Pro",
                BearbStatus = bearbStatus,
            };

            // Auftrags-Adresse heraussuchen
            var AuftragSchl = string.IsNullOrEmpty(dokUpload.Auftrag) ? "" : (dokUpload.AuftragIstReparatur ? "R" : "P") + dokUpload.Auftrag;
            string AdresseKey = "";     // AdressGruppe, z.B. FL09999999
            string errorMessage = "";
            if (!string.IsNullOrEmpty(AuftragSchl))
            {
                // The order key is the order number prefixed with "R" for repairs or "P"
                // otherwise, so repair order "1234" is looked up as "R1234". An error is only
                // logged and the lookup falls back below.
                AdresseKey = CodexSSt.CallbackGetAdresseKeyByAuftragKey(dokUpload.FirmenNr, AuftragSchl, out errorMessage);
                if (!string.IsNullOrEmpty(errorMessage))
                {
                    DmsLogger.Instance.WriteEntry("Dokument speichern: Fehler beim Einlesen der Auftrags-Adresse\n" + errorMessage, System.Diagnostics.TraceEventType.Error);
                }
            }
            if (string.IsNullOrEmpty(AdresseKey))
            {
                // Used when there is no order or the order lookup returned nothing.
                AdresseKey = dokUpload.Adressgruppe + dokUpload.AdressNr;
            }


            using (var db = new DB.DokumentenmanagementEntities())
            {
                // SaveDokument needs the main category's text-only flag, so hkat must be resolved
                // first; it also fills dok.DokumentGUID used by PlaceDokument.
                DokumentDA.SaveDokument(
                    db,
                    dok,
                    CodexSSt.AngemeldeterUser,
                    hkat.NurTextErlaubt,
                    CodexSSt.OCRTextErkennung,
                    filePath,
                    dokUpload.GeaendertAm);

                DokumentDA.PlaceDokument(
                    db,
                    dok.DokumentGUID,
                    dokUpload.FirmenNr,
                    AdresseKey,                     // Briefpartner
                    AuftragSchl,
                    hkat.HauptkategorieGUID,
                    ukat?.UnterkategorieGUID,
                    dokUpload.OrdnerPfad);

                // One SaveChanges commits both the stored document and its placement together.
                db.SaveChanges();
            }

            // Protocoll Eintrag
            CodexSSt.CallbackWriteImportProtocolEntry(dokUpload.FirmenNr, AuftragSchl, dok.FilenameMitPfadKorrigiert, dok.Bezeichnung, out errorMessage);
            // A failed protocol entry is only logged; the document stays saved.
            if (!string.IsNullOrEmpty(errorMessage))
            {
                DmsLogger.Instance.WriteEntry("Dokument speichern: Fehler beim Schreiben ins Import-Protokoll\n" + errorMessage, System.Diagnostics.TraceEventType.Error);
            }
        }
    }
}
