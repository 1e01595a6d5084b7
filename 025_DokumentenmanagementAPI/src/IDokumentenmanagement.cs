/*
 * Sets the contract of the document management API. Configuration is held in Shared properties and
 * passed through Init. Documents are added, filed, copied, moved, checked out and in, reset and
 * deleted, and addressed by GUID string, firm number and address or order keys. Categories and
 * directories are queried through the filter classes. Documents can be pushed to or removed from
 * CodexAppPro for chosen or all employees. Errors show up as bool results, ref error strings or
 * the LastError text, depending on the member.
 */
using System;
using System.Collections.Generic;

namespace Dokumentenmanagement.API
{
    // API-Schnittstelle
    public interface IDokumentenmanagement
    {
        /// <summary>
        /// CodexEditorClosedEventHandler is declared inside this interface. It passes the document
        /// GUID and an int exit code to subscribers.
        /// </summary>
        event CodexEditorClosedEventHandler CodexEditorClosed;
        string LastError { get; }
        string SharedAngemeldeterUser { get; set; }
        string SharedAppName { get; set; }
        string SharedDokuAppWebServiceBaseUrl { get; set; }
        bool SharedBilderInDBSpeichern { get; set; }
        string SharedCodexKundenNr { get; set; }
        bool SharedCodexBildAnzeige { get; set; }
        bool SharedCodexPdfAnzeige { get; set; }
        /// <summary>
        /// Through this interface the DB server, user and password can only be read. Init is the
        /// only member that takes these values as arguments.
        /// </summary>
        string SharedDBPassword { get; }
        string SharedDBServerName { get; }
        string SharedDBUserName { get; }
        bool SharedDokuInDBSpeichern { get; set; }
        bool SharedOCRTextErkennung { get; set; }
        string SharedOnlineUnterschriftWebServiceBaseUrl { get; set; }
        int SharedVelvelorBenutzerNr { get; set; }
        void AdresseKeyVonAdresseAustauschen(int firmenNr, string fromAdresseKey, string toAdresseKey);
        void AdresseKeyVonAuftragAustauschen(int firmenNr, string auftragKey, string fromAdresseKey, string toAdresseKey);
        void AngErfBoegenUploaden(int firmenNr, IEnumerable<Angebotserfassungsbogen> angErfBoegen);
        void AngErfBogenPositionenUploaden(int firmenNr, IEnumerable<AngebotserfassungsbogenPosition> angErfBogenPositionen);
        bool DeleteDokumentCheckout(string dokumentGUID);
        Dokument DokumentAblegen(string dokumentGUID, int firmenNr, string adresseKey, string auftragKey, string kategorieID, string ordnerPfad);
        /// <summary>
        /// This method returns success as a bool. Error text comes back through the ref string, so
        /// the caller must pass an initialised variable. DokumentEinchecken and
        /// DokumentZuruecksetzen use the same pattern.
        /// </summary>
        bool DokumentAuschecken(string dokumentGUID, string programm, ref string refError);
		/// <summary>
		/// geaendertAm is a nullable DateTime because an optional DateTime cannot have a
		/// non-constant default. An omitted date arrives as null, while the omitted strings arrive
		/// as "".
		/// </summary>
		void DokumentDateiAustauschen(string dokumentGUID, string dateipfad, string dateiname = "", bool checkoutStatusPruefen = true, string geaendertDurch = "", DateTime? geaendertAm = null);
		/// <summary>
		/// Every optional argument here defaults to null, not to the "" that DokumentHinzufuegen
		/// uses. An omitted value therefore arrives as null, and an explicitly passed "" can be
		/// told apart from it.
		/// </summary>
		bool DokumentDatenAktualisieren(string dokumentGUID, string bearbStatus = null, string schlagworte = null, string bezeichnung = null, string beschreibung = null, string dateiname = null, string datenQuelle = null, string erstelltDurch = null, DateTime? erstelltAm = null);
        bool DokumentEditorOeffnen(string dokumentGUID);
        int DokumenteDownloaden();
        bool DokumentEinchecken(string dokumentGUID, ref string refError);
        void DokumenteVonAdresseKopieren(int firmenNr, string fromAdresseKey, string toAdresseKey);
        void DokumenteVonAdresseLoeschen(int firmenNr, string adresseKey);
        void DokumenteVonAuftragKopieren(int firmenNr, string fromAuftragKey, string toAuftragKey);
        void DokumenteVonAuftragLoeschen(int firmenNr, string auftragKey, string adresseKey);
        /// <summary>
        /// Six leading arguments are required: firm number, file path, category, designation,
        /// keywords and description. All the ID, key and metadata arguments after them are optional
        /// and default to "", except erstelltAm, which defaults to null. The result is a string.
        /// </summary>
        string DokumentHinzufuegen(int firmenNr, string dateipfad, string kategorieID, string bezeichnung, string schlagworte, string beschreibung,
			string auftragKey = "", string kundeID = "", string lieferantID = "", string architektID = "", string interessentID = "", string adresseID = "", string mitarbeiterID = "",
			string erstelltDurch = "", DateTime? erstelltAm = null, string dateiname = "", string ordnerPfad = "", string bearbStatus = "", string datenQuelle = "", string dokumentGUID = "");
        bool DokumentInVerzeichnisLoeschen(string dokumentGUID, string verzeichnisGUID);
        Dokument DokumentKopieren(string sourceDokumentGUID, int destFirmenNr, string destAdresseKey, string destAuftragKey, string destKategorieID, string destOrdnerPfad);
		int DokumentUeberallLoeschen(string dokumentGUID);
		void DokumentUploaden(int firmenNr, string dokumentGUID, string geraeteID, string adresseKey, string auftragKey, string kategorieID, string ordnerPfad);
		/// <summary>
		/// Unlike DokumentKopieren, this method also takes the source directory GUID. The source is
		/// named by both document and directory GUID, and the destination is given the same way as
		/// for copying.
		/// </summary>
		Dokument DokumentVerschieben(string sourceDokumentGUID, string sourceVerzeichnisGUID, int destFirmenNr, string destAdresseKey, string destAuftragKey, string destKategorieID, string destOrdnerPfad);
		bool DokumentZuruecksetzen(string dokumentGUID, ref string refError);
        List<DokumentCheckout> GetAlleDokumentCheckouts();
        List<Kategorie> GetAlleKategorien();
        List<Kategorie> GetAlleVorlagenKategorien();
        string GetAusgecheckteDokumentDatei(string dokumentGUID);
        DokumentCheckout GetDokumentCheckout(string dokumentGUID);
        string GetDokumentDatei(string dokumentGUID);
        List<Dokument> GetDokumente(DokumentSuchFilter filter, bool volltextEinlesen, bool ordnerPfadErmitteln);
        /// <summary>
        /// The trailing params array lets callers pass zero or more values after the two bool
        /// flags. The SQL condition itself is a plain string.
        /// </summary>
        List<Dokument> GetDokumenteBySQL(string sqlCond, bool volltextEinlesen, bool ordnerPfadErmitteln, params object[] parameters);
        List<Kategorie> GetHauptkategorien(KategorieSuchFilter filter);
        Kategorie GetKategorie(string kategorieID);
        string GetKategorieIconDatei(string kategorieID);
        List<Kategorie> GetUnterkategorien(KategorieSuchFilter filter);
        List<Verzeichnis> GetVerzeichnisse(VerzeichnisSuchFilter filter);
        string HauptkategorieSpeichern(string hauptkategorieID, string bezeichnung, bool nurTextErlaubt, string iconFilePath, bool istIntern, bool istVorlage, string adressgruppenCodexIDs = "");
        /// <summary>
        /// Init takes the DB credentials together with the user, the Velvelor user number and the
        /// app name. These correspond to the Shared properties of the same meaning.
        /// </summary>
        void Init(string dbServerName, string dbUserName, string dbPassword, string angemeldeterUser, int velvelorBenutzerNr, string appName);
        string UnterkategorieSpeichern(string hauptkategorieID, string unterkategorieID, string bezeichnung, string iconFilePath, bool istIntern, bool istVorlage);
        string UnterschriftenDokumentUploaden(string dokumentGUID, DateTime kannUnterschriebenWerdenBis, int firmenNr, string adresseKey, string auftragKey, string kategorieID, string ordnerPfad);
        void DokumentUploadenZuCodexAppPro(string dokumentGUID, string mitarbeiterGUIDs);
        void DokumentUploadenZuCodexAppProFuerAlle(string dokumentGUID);
        void DokumentEntfernenVonCodexAppPro(string dokumentGUID, string mitarbeiterGUIDs);
        void DokumentEntfernenVonCodexAppProFuerAlle(string dokumentGUID);
		// Abfragen
		List<string> GetMitarbeiterGUIDsByDokumentGUID(string dokumentGUID);
		/// <summary>
		/// This is the reverse of GetMitarbeiterGUIDsByDokumentGUID. It maps one employee GUID to a
		/// list of document GUID strings.
		/// </summary>
		List<string> GetDokumentGUIDsByMitarbeiterGUID(string mitarbeiterGUID);

		/// <summary>
		/// Dient dazu, beim schließen des Editors über den Webservice dem die API nutzenden Programm dies mitzuteilen.
		/// </summary>
		public delegate void CodexEditorClosedEventHandler(string dokumentGUID, int exitCode);
    }
}
