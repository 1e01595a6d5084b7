/*
 * Static facade over the document-management database. It keeps process-wide settings in static
 * properties: company number, logged-in user, app name, storage modes, folders and UI switches. It
 * also holds replaceable callbacks through which the host resolves addresses and orders, and it
 * manages categories, documents, directories, devices and check-outs. Most methods open a
 * short-lived DokumentenmanagementEntities context for lookups, then hand persistence to
 * KategorieDA, DokumentDA or VerzeichnisDA and turn the resulting entities into the nested plain
 * classes. Category codes are always resolved to main and sub category GUIDs before a document is
 * placed, moved, copied or uploaded.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;
using Calvario.AppLicenseCheck.Contract;
using Calvario.Configuration.Contract;
using Common.CS.Utils;
using Dokumentenmanagement.Config.Generator;
using Dokumentenmanagement.Config.Model;
using Dokumentenmanagement.DB;
using Dokumentenmanagement.Interfaces;
using Dokumentenmanagement.Logging;
using Dokumentenmanagement.UI.Auswerfen;
using Dokumentenmanagement.View;
using Dokumentenmanagement.VelvelorWWS;
using DokumentenmanagementExtension.DA;
using DokumentenmanagementExtension.View;
using Syncfusion.Compression.Base;
using Microsoft.VisualBasic;

namespace Dokumentenmanagement.Utils
{
    /// <summary>
    /// Every property and method of this class is static, so settings and callbacks assigned here
    /// are shared by all callers in the process. The nested classes are plain data carriers that
    /// are filled from database entities or from host input.
    /// </summary>
    public class CodexSSt
    {
        #region Externe Callbacks

        #region CallbackGetAdresseByKey

        /// <summary>
        /// Address record returned by the address callback; its identity is split into an
        /// address-group code and an ID local to that group, and Key joins them again.
        /// </summary>
        public class Adresse
        {
            /// <summary>
            /// Composes the address key as group code followed by ID: AdressgruppeCodexID "K" and
            /// CodexID "1234567" give "K1234567". This matches the prefix rule that
            /// AdressgruppenCodexID.FromAdresseKey undoes.
            /// </summary>
            public string Key
            {
                get
                {
                    if (!string.IsNullOrEmpty(CodexID))
                    {
                        // A group code alone never yields a key; without a CodexID the result is
                        // "" even if AdressgruppeCodexID is set.
                        return AdressgruppeCodexID + CodexID;
                    }
                    return "";
                }
            }
            public string CodexID { get; set; }
            public string AdressgruppeCodexID { get; set; }
            public string Name { get; set; }
            public string Strasse { get; set; }
            public string PLZ { get; set; }
            public string Ort { get; set; }
        }

        /// <summary>
        /// Contract for resolving an address from a firm number and a composite address key.
        /// Problems travel back through the out parameter error rather than through an exception,
        /// so callers have to inspect error as well as the returned object.
        /// </summary>
        public delegate Adresse GetAdresseByKeyDelegate(int firmenNr, string adresseKey, out string error);
        /// <summary>
        /// Default resolver: it splits the key with AdressgruppenCodexID.FromAdresseKey, so
        /// "MA0001" gives group "MA" and ID "0001". A key with no known prefix gives group "" and
        /// the whole key as ID, and a null or empty key gives both parts empty. The name and
        /// location fields are constant literals, and firmenNr is ignored.
        /// </summary>
        private static GetAdresseByKeyDelegate _CallbackGetAdresseByKey = (int firmenNr, string adresseKey, out string error) =>
        {
            // The out parameter must be assigned on every path; an empty string signals success to
            // callers.
            error = "";
            var adressgruppenCodexID = AdressgruppenCodexID.FromAdresseKey(adresseKey);
            // Cutting at the prefix length cannot fail, because FromAdresseKey only returns a
            // prefix of the key, or "", which leaves the key whole.
            var adresseCodexID = string.IsNullOrEmpty(adresseKey) ? "" : adresseKey.Substring(adressgruppenCodexID.Length);
            return new Adresse
            {
                CodexID = adresseCodexID,
                AdressgruppeCodexID = adressgruppenCodexID,
                Name = "Max Mustermann",
                Ort = "Musterstadt",
                PLZ = "47110",
                Strasse = "Musterstraße 7",
            };
        };
        /// <summary>
        /// Callback delegate to get the address by the Firmennummer and the Adresse key.
        /// </summary>
        public static GetAdresseByKeyDelegate CallbackGetAdresseByKey
        {
            get
            {
                return CodexSSt._CallbackGetAdresseByKey;
            }
            // Assigning swaps the resolver for the whole process; every later call through
            // CallbackGetAdresseByKey uses the new delegate.
            set
            {
                CodexSSt._CallbackGetAdresseByKey = value;
            }
        }

        #endregion CallbackGetAdresseByKey

        #region CallbackGetAuftragByKey

        /// <summary>
        /// Order record returned by the order callback; Reparatur selects the one-letter prefix of
        /// its key, and the address fields tie the order to an address group and ID.
        /// </summary>
        public class Auftrag
        {
            /// <summary>
            /// Builds "R" plus CodexID for repair orders and "P" plus CodexID otherwise: CodexID
            /// "12345678" with Reparatur true yields "R12345678", and with false it yields
            /// "P12345678".
            /// </summary>
            public string Key
            {
                get
                {
                    if (!string.IsNullOrEmpty(CodexID))
                    {
                        // Only two prefixes are produced, so a key from this property always has
                        // exactly one leading letter that the default resolver strips again.
                        return (Reparatur ? "R" : "P") + CodexID;
                    }
                    return "";
                }
            }
            public string CodexID { get; set; }
            public string AdresseCodexID { get; set; }
            public string AdressgruppeCodexID { get; set; }
            public bool Reparatur { get; set; }
            public string Suchbegriff { get; set; }
        }

        /// <summary>
        /// Resolves an order key within a firm to an Auftrag, with failures reported through error
        /// in the same way as the address callback.
        /// </summary>
        public delegate Auftrag GetAuftragByKeyDelegate(int firmenNr, string auftragKey, out string error);
        /// <summary>
        /// Default resolver, the inverse of Auftrag.Key: the first character decides Reparatur and
        /// the rest is the CodexID, so "R12345678" gives "12345678" and true. The address, group
        /// and search fields are constant literals regardless of the key.
        /// </summary>
        private static GetAuftragByKeyDelegate _CallbackGetAuftragByKey = (int firmenNr, string auftragKey, out string error) =>
        {
            error = "";
            // Substring(1) on a one-character key such as "R" yields "" rather than throwing, so
            // such a key gives an empty CodexID.
            var auftragCodexID = string.IsNullOrEmpty(auftragKey) ? "" : auftragKey.Substring(1);
            // Only an exact "R" counts as repair; "P", any other letter and an empty key all give
            // false.
            var reparatur = !string.IsNullOrEmpty(auftragKey) && auftragKey.Substring(0, 1) == "R";

            return new Auftrag
            {
                CodexID = auftragCodexID,
                Reparatur = reparatur,
                AdresseCodexID = "1234567",
                AdressgruppeCodexID = "K",
                Suchbegriff = "Musterprojekt",
            };
        };
        /// <summary>
        /// Callback delegate to get the order document by the Firmennummer and the key of the order.
        /// </summary>
        public static GetAuftragByKeyDelegate CallbackGetAuftragByKey
        {
            get
            {
                return CodexSSt._CallbackGetAuftragByKey;
            }
            // The setter replaces the order resolver process-wide for every later call.
            set
            {
                CodexSSt._CallbackGetAuftragByKey = value;
            }
        }

        #endregion CallbackGetAuftragByKey

        #region CallbackGetAdresseKeyByAuftragKey

        /// <summary>
        /// Maps an order key to the key of the address it belongs to. The default reports no error
        /// and returns an empty key, so callers receive "" until a host implementation is assigned.
        /// </summary>
        public delegate string GetAdresseKeyByAuftragKeyDelegate(int firmenNr, string auftragKey, out string error);
        private static GetAdresseKeyByAuftragKeyDelegate _CallbackGetAdresseKeyByAuftragKey = (int firmenNr, string auftragKey, out string error) =>
        {
            error = "";
            return "";
        };
        /// <summary>
        /// Callback delegate to get the Adresse Key by a Firmennummer and an Auftrag Key.
        /// </summary>
        public static GetAdresseKeyByAuftragKeyDelegate CallbackGetAdresseKeyByAuftragKey
        {
            get
            {
                return CodexSSt._CallbackGetAdresseKeyByAuftragKey;
            }
            set
            {
                CodexSSt._CallbackGetAdresseKeyByAuftragKey = value;
            }
        }

        #endregion CallbackGetAdresseKeyByAuftragKey

        #region CallbackGetAdresseKeyByUserChoice

        /// <summary>
        /// Lets the user pick an address within an address group and returns the key as entered;
        /// there is no error parameter, so the returned string is the only result.
        /// </summary>
        public delegate string GetAdresseKeyByUserChoiceDelegate(string adressgruppeCodexID);
        /// <summary>
        /// Default prompt built on the Visual Basic InputBox. The group code "MA"
        /// (AdressgruppenCodexID.Mitarbeiter) gets an employee-number prompt, and any other group,
        /// including null, gets the general address prompt.
        /// </summary>
        private static GetAdresseKeyByUserChoiceDelegate _CallbackGetAdresseKeyByUserChoice = (adressgruppeCodexID) =>
        {
            string adresseKey;

            if (adressgruppeCodexID == "MA")
            {
                // The group code is not prepended to what the user types, so the result is
                // whatever text was entered, or the prefilled default if it is confirmed
                // unchanged.
                adresseKey = Microsoft.VisualBasic.Interaction.InputBox("Mitarbeiter-Nr:", "Mitarbeiter-Suche", "0001");
            }
            else
            {
                adresseKey = Microsoft.VisualBasic.Interaction.InputBox("Adress-Nr:", "Adress-Suche", "K1234567");
            }

            // InputBox returns an empty string when the user cancels, so "" reaches the caller in
            // that case.
            return adresseKey;
        };
        /// <summary>
        /// Callback delegate to let the user choose the Addresse key.
        /// </summary>
        public static GetAdresseKeyByUserChoiceDelegate CallbackGetAdresseKeyByUserChoice
        {
            get
            {
                return CodexSSt._CallbackGetAdresseKeyByUserChoice;
            }
            set
            {
                CodexSSt._CallbackGetAdresseKeyByUserChoice = value;
            }
        }

        #endregion CallbackGetAdresseKeyByUserChoice

        #region CallbackGetAuftragKeyByUserChoice

        /// <summary>
        /// Lets the user pick an order key; the default ignores adresseKey, so the offered choice
        /// does not depend on the address.
        /// </summary>
        public delegate string GetAuftragKeyByUserChoiceDelegate(string adresseKey);
        private static GetAuftragKeyByUserChoiceDelegate _CallbackGetAuftragKeyByUserChoice = (adresseKey) =>
        {
            // The prefilled text follows the repair-order key format that the default order
            // resolver parses; cancelling returns "".
            string auftragsKey = Microsoft.VisualBasic.Interaction.InputBox("Auftrags-Nr:", "Auftrags-Suche", "R12345678");
            return auftragsKey;
        };
        /// <summary>
        /// Callback delegate to let the user choose the Order key.
        /// </summary>
        public static GetAuftragKeyByUserChoiceDelegate CallbackGetAuftragKeyByUserChoice
        {
            get
            {
                return CodexSSt._CallbackGetAuftragKeyByUserChoice;
            }
            set
            {
                CodexSSt._CallbackGetAuftragKeyByUserChoice = value;
            }
        }

        #endregion CallbackGetAuftragKeyByUserChoice

        #region CallbackCreateViewStateManager

        /// <summary>
        /// Factory for an IViewStateManager.
        /// </summary>
        public delegate IViewStateManager CreateViewStateManagerDelegate();
        private static CreateViewStateManagerDelegate _CallbackCreateViewStateManager = () =>
        {
            // The default factory yields null, so any code calling this delegate gets null until a
            // host assigns a real factory.
            return null;
        };
        /// <summary>
        /// Callback delegate to create an IViewStateManager instance.
        /// </summary>
        public static CreateViewStateManagerDelegate CallbackCreateViewStateManager
        {
            get
            {
                return CodexSSt._CallbackCreateViewStateManager;
            }
            set
            {
                CodexSSt._CallbackCreateViewStateManager = value;
            }
        }

        #endregion CallbackCreateViewStateManager

        #region CallbackWriteImportProtocolEntry

        /// <summary>
        /// Records that a document file was imported for an order; the error out parameter reports
        /// failure.
        /// </summary>
        public delegate void WriteImportProtocolEntryDelegate(int firmenNr, string auftragKey, string dokuDateiPfad, string dokuBezeichnung, out string error);
        private static WriteImportProtocolEntryDelegate _CallbackWriteImportProtocolEntry = (int firmenNr, string auftragKey, string dokuDateiPfad, string dokuBezeichnung, out string error) =>
        {
            // The default writes nothing and reports success with an empty error.
            error = "";
        };
        /// <summary>
        /// Callback delegate to write a document import protocol entry.
        /// </summary>
        public static WriteImportProtocolEntryDelegate CallbackWriteImportProtocolEntry
        {
            get
            {
                return CodexSSt._CallbackWriteImportProtocolEntry;
            }
            set
            {
                CodexSSt._CallbackWriteImportProtocolEntry = value;
            }
        }

        #endregion CallbackWriteImportProtocolEntry

        #endregion Externe Callbacks

        #region StandardAdressgruppen

        /// <summary>
        /// Upserts address groups by CodexID. Unknown codes are inserted with a fresh GUID, and for
        /// every listed group the name, plural name and both display flags are overwritten. Groups
        /// not in the list are left untouched, and an empty list only issues a SaveChanges with
        /// nothing to write.
        /// </summary>
        public static void StandardAdressgruppen(List<Adressgruppe> adressgruppen)
        {
            using (var db = new DokumentenmanagementEntities())
            {
                foreach (var adressgruppe in adressgruppen)
                {
                    // The lookup is by code, so the CodexID is the stable identity that lets this
                    // run repeatedly without creating the same group again.
                    var ag = db.Adressgruppen.FirstOrDefault(c => c.CodexID == adressgruppe.CodexID);

                    if (ag == null)
                    {

                        // A GUID is assigned only on insert; existing rows keep theirs, so records
                        // that reference AdressgruppeGUID stay valid across repeated runs.
                        ag = new Dokumentenmanagement.DB.Adressgruppen
                        {
                            AdressgruppeGUID = Guid.NewGuid().ToString(),
                            CodexID = adressgruppe.CodexID
                        };
                        db.Adressgruppen.Add(ag);
                    }
                    // These four fields are written for both new and existing rows, so the list
                    // passed in is the authority for them.
                    ag.Bezeichnung = adressgruppe.Bezeichnung;
                    ag.BezeichnungPlural = adressgruppe.BezeichnungPlural;
                    ag.AuftraegeAnzeigen = adressgruppe.AuftraegeAnzeigen;
                    ag.VorlagenAnzeigen = adressgruppe.VorlagenAnzeigen;
                }
                // A single SaveChanges commits the whole batch; an exception earlier in the loop
                // leaves nothing from this call stored.
                db.SaveChanges();
            }
        }

        /// <summary>
        /// Input item for StandardAdressgruppen: CodexID is the lookup key and the other fields are
        /// copied onto the row.
        /// </summary>
        public class Adressgruppe
        {
            public string CodexID { get; set; }
            public string Bezeichnung { get; set; }
            public string BezeichnungPlural { get; set; }
            public bool AuftraegeAnzeigen { get; set; }
            public bool VorlagenAnzeigen { get; set; }
        }

        #endregion StandardAdressgruppen

        #region StandardAdressgruppenHauptkategorien

        /// <summary>
        /// Links address groups to main categories, both given by CodexID, and sets each link's
        /// Reihenfolge. Existing links are updated in place and missing ones are inserted.
        /// </summary>
        public static void StandardAdressgruppenHauptkategorien(List<AdressgruppeHauptkategorie> adressgruppenHauptkategorien)
        {
            using (var db = new DokumentenmanagementEntities())
            {
                foreach (var adressgruppeHauptkategorie in adressgruppenHauptkategorien)
                {
                    // Both ends must already exist; StandardAdressgruppen and the category setup
                    // have to run before this method.
                    var ag = db.Adressgruppen.FirstOrDefault(c => c.CodexID == adressgruppeHauptkategorie.AdressgruppeCodexID);

                    if (ag == null)
                    {
                        // Throwing here happens before SaveChanges, so one unknown code discards
                        // every link in the batch, including those processed earlier.
                        throw new Exception("Es wurde keine Adressgruppe mit der CodexID " + adressgruppeHauptkategorie.AdressgruppeCodexID + " in der Datenbank gefunden.");
                    }

                    var hk = db.Hauptkategorien.FirstOrDefault(c => c.CodexID == adressgruppeHauptkategorie.HauptkategorieCodexID);

                    if (hk == null)
                    {
                        throw new Exception("Es wurde keine Hauptkategorie mit der CodexID " + adressgruppeHauptkategorie.HauptkategorieCodexID + " in der Datenbank gefunden.");
                    }

                    // The link is identified by the pair of GUIDs, so calling again with the same
                    // pair only changes Reihenfolge.
                    var agHk = db.AdressgruppenHauptkategorien.FirstOrDefault(c => c.AdressgruppeGUID == ag.AdressgruppeGUID && c.HauptkategorieGUID == hk.HauptkategorieGUID);

                    if (agHk == null)
                    {
                        // New links receive only the two GUIDs; Reihenfolge is then set below for
                        // both new and existing links.
                        agHk = new AdressgruppenHauptkategorien
                        {
                            AdressgruppeGUID = ag.AdressgruppeGUID,
                            HauptkategorieGUID = hk.HauptkategorieGUID
                        };
                        db.AdressgruppenHauptkategorien.Add(agHk);
                    }
                    // Reihenfolge is nullable, and a null in the input clears an existing order
                    // value rather than keeping it.
                    agHk.Reihenfolge = adressgruppeHauptkategorie.Reihenfolge;

                }
                // All links of the list are committed together.
                db.SaveChanges();
            }
        }

        /// <summary>
        /// Input item for StandardAdressgruppenHauptkategorien; both codes are resolved against the
        /// database, not against the constant classes.
        /// </summary>
        public class AdressgruppeHauptkategorie
        {
            public string AdressgruppeCodexID { get; set; }
            public string HauptkategorieCodexID { get; set; }
            public int? Reihenfolge { get; set; }
        }

        #endregion StandardAdressgruppenHauptkategorien

        #region public Eigenschaften

        /// <summary>
        /// Company number used by DokumentHinzufuegen whenever its firmenNr argument is 0.
        /// </summary>
        public static int FirmenNr { get; set; }

        public static string CodexKundenNr { get; set; }

        /// <summary>
        /// Name of the logged-in user. Check-out, check-in and reset throw
        /// InvalidOperationException while it is null, and DokumentHinzufuegen,
        /// DokumentDatenAktualisieren and DokumentDateiAustauschen record it when no user is
        /// passed.
        /// </summary>
        public static string AngemeldeterUser { get; set; }

        /// <summary>
        /// Static value held for the host; the methods of this class do not read it.
        /// </summary>
        public static int VelvelorBenutzerNr { get; set; }

        /// <summary>
        /// Required by DokumentHinzufuegen, which throws while it is empty and writes it as
        /// DatenQuelle when the caller passes none.
        /// </summary>
        public static string AppName { get; set; }

        /// <summary>
        /// Static configuration object held for the host; the methods of this class do not read it.
        /// </summary>
        public static ISettings CodexConfigSettings { get; set; }

        /// <summary>
        /// Used by CodexAppProLizenzPruefungAsync whenever a license result is not cached or is
        /// unsuccessful, so it must be assigned before the first such check.
        /// </summary>
        public static IAppLicenseChecker AppLicenseChecker { get; set; }

        #endregion public Eigenschaften

        #region public statische, konfigurierbare Eigenschaften

        /// <summary>
        /// Document storage mode, initialised to Filesystem until a host assigns another value.
        /// </summary>
        private static Dokumentspeicherung _Dokumentspeicherung = Dokumentspeicherung.Filesystem;
        public static Dokumentspeicherung Dokumentspeicherung
        {
            get
            {
                return _Dokumentspeicherung;
            }
            set
            {
                _Dokumentspeicherung = value;
            }
        }

        /// <summary>
        /// Image storage mode, a separate setting of the same enum type that also starts as
        /// Filesystem.
        /// </summary>
        private static Dokumentspeicherung _Bildspeicherung = Dokumentspeicherung.Filesystem;
        public static Dokumentspeicherung Bildspeicherung
        {
            get
            {
                return _Bildspeicherung;
            }
            set
            {
                _Bildspeicherung = value;
            }
        }

        /// <summary>
        /// Action after adding a document; starts as NachfragenObLoeschen.
        /// </summary>
        private static DokumentHinzufuegeAktion _DokumentHinzufuegeAktion = DokumentHinzufuegeAktion.NachfragenObLoeschen;
        public static DokumentHinzufuegeAktion DokumentHinzufuegeAktion
        {
            get
            {
                return _DokumentHinzufuegeAktion;
            }
            set
            {
                _DokumentHinzufuegeAktion = value;
            }
        }

        /// <summary>
        /// Action when the Merkliste is closed; starts as NachfragenObLeeren.
        /// </summary>
        private static MerklistenSchliessAktion _MerklistenSchliessAktion = MerklistenSchliessAktion.NachfragenObLeeren;
        public static MerklistenSchliessAktion MerklistenSchliessAktion
        {
            get
            {
                return _MerklistenSchliessAktion;
            }
            set
            {
                _MerklistenSchliessAktion = value;
            }
        }

        /// <summary>
        /// Plain settable path held for the host; nothing in this class reads it.
        /// </summary>
        public static string VelvelorServerPfad { get; set; }

        /// <summary>
        /// Target folder setting held for the host; the methods of this class do not read it.
        /// </summary>
        public static string ZielverzeichnisDokumente { get; set; }

        /// <summary>
        /// Cache behind TempVerzeichnis; the property has no setter, so the value is always derived
        /// from the system temp path.
        /// </summary>
        private static string _TempVerzeichnis = null;
        public static string TempVerzeichnis
        {
            get
            {
                // Built lazily: the system temp path with its trailing backslash trimmed, plus
                // \Dokumentenmanagement. The folder is not created here; GetKategorieIconDatei
                // creates it before writing.
                if (string.IsNullOrEmpty(CodexSSt._TempVerzeichnis))
                {
                    CodexSSt._TempVerzeichnis = Path.GetTempPath().TrimEnd('\\') + @"\Dokumentenmanagement";
                }
                return _TempVerzeichnis;
            }
        }

        /// <summary>
        /// Cache behind AuscheckVerzeichnis, filled on the first read and never reset.
        /// </summary>
        private static string _AuscheckVerzeichnis = null;
        public static string AuscheckVerzeichnis
        {
            get
            {
                if (string.IsNullOrEmpty(CodexSSt._AuscheckVerzeichnis))
                {
                    // Fixed folder below the machine-wide CommonApplicationData path; it is
                    // computed once and then reused for the life of the process.
                    CodexSSt._AuscheckVerzeichnis = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) + @"\Codex\Client\WinArchivDMS\Auscheckordner";
                }
                return _AuscheckVerzeichnis;
            }
        }

        /// <summary>
        /// Template folder setting with no default; it stays null until assigned.
        /// </summary>
        public static string VorlagenVerzeichnis { get; set; }

        /// <summary>
        /// Passed to DokumentDA.SaveDokument when documents are added, their file is replaced or
        /// they are checked in; DokumentDatenAktualisieren passes false instead.
        /// </summary>
        public static bool OCRTextErkennung { get; set; }

        /// <summary>
        /// Settable path held for the host; no method of this class reads it.
        /// </summary>
        public static string CodexPdfEditorDateipfad { get; set; }

        /// <summary>
        /// Display switches such as this and CodexBildAnzeige start false and are only held here
        /// for other code.
        /// </summary>
        public static bool CodexPdfAnzeige { get; set; }

        public static bool CodexBildAnzeige { get; set; }

        /// <summary>
        /// Feature switches prefixed Beta start false and are not read by the methods of this
        /// class.
        /// </summary>
        public static bool BetaUnterschriftenServer { get; set; }

        public static bool BetaThumbUpload { get; set; }

        public static bool BetaBildEditor { get; set; }

        #endregion public statische, konfigurierbare Eigenschaften

        #region ConnectionString

        /// <summary>
        /// Private auto-property backing ConnectionString; an empty value counts as unset.
        /// </summary>
        private static string _ConnectionString { get; set; }
        public static string ConnectionString
        {
            get
            {
                // Reading before a host has assigned a non-empty value throws, so the connection
                // string must be set at start-up before anything reads it.
                if (string.IsNullOrEmpty(_ConnectionString))
                {
                    throw new Exception("Bitte füllen Sie am Anfang die Property ConnectionString");
                }

                return _ConnectionString;

            }
            set
            {
                _ConnectionString = value;
            }
        }

        private static string DefaultConnectionString
        {
            get
            {
                return @"metadata=res://*/DB.Model.csdl|res://*/DB.Model.ssdl|res://*/DB.Model.msl;" +
                    @"provider=System.Data.SqlClient;provider connection string=""data source = dbserver.example\SQLEXPRESS; " +
                    @"initial catalog = Dokumentenmanagement; integrated security = True; MultipleActiveResultSets = True; " +
                    @"App = EntityFramework""";
            }
        }

        #endregion

        #region Kategorien

        #region Kategorie-IDs

        /// <summary>
        /// Constant category CodexIDs, also available at run time as a string array through
        /// AllCodexIDs.
        /// </summary>
        public class KategorienCodexID
        {
            #region Hauptkategorien

            /// <summary>
            /// The codes run I00 to I19 and I50 to I65; the gap is part of the constant set itself,
            /// not something AllCodexIDs fills in.
            /// </summary>
            public const string ProjektÜbersicht = "I00";
            public const string Angebot = "I01";
            public const string Auftragsbestätigung = "I02";
            public const string Arbeitsauftrag = "I03";
            public const string Lieferschein = "I04";
            public const string Rechnung = "I05";
            public const string Gutschrift = "I06";
            public const string Bestellung = "I07";
            public const string Zeitvorgabeliste = "I08";
            public const string Materialauszug = "I09";
            public const string Einzelmaterialauflistung = "I10";
            public const string Aufmaßzählliste = "I11";
            public const string Aufmaßergebnis = "I12";
            public const string Subunternehmer = "I13";
            public const string Kalkulation = "I14";
            public const string EFBPreisblatt = "I15";
            public const string Deckungsbeitrag = "I16";
            public const string Beteiligtenliste = "I17";
            public const string Angebotserfassungsbogen = "I18";
            public const string Besuchsbericht = "I19";
            public const string Notiz = "I50";
            public const string Telefonnotiz = "I51";
            public const string Sprachnotiz = "I52";
            public const string OPMahnung = "I53";
            public const string Bild = "I54";
            public const string Mail = "I55";
            public const string Brief = "I56";
            public const string Bautagebuch = "I57";
            public const string Besuch = "I58";
            public const string CAD = "I59";
            public const string DokuApp = "I60";
            public const string Schriftverkehr = "I61";
            public const string Gehaltszettel = "I62";
            public const string Schulungen = "I63";
            public const string Lieferscheine = "I64";
            public const string Eingangsrechnungen = "I65";

            #endregion

            public static string[] AllCodexIDs
            {
                get
                {
                    // Reflection picks the public static literal fields, which are exactly the
                    // const strings above; AllCodexIDs itself is a property and is not included. A
                    // new array is built on every access.
                    return typeof(KategorienCodexID)
                        .GetFields(System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.FlattenHierarchy)
                        .Where(fi => fi.IsLiteral && !fi.IsInitOnly)
                        .Select(c => (string)c.GetValue(null)).ToArray();
                }
            }
        }

        /// <summary>
        /// Address-group codes, which also serve as prefixes of address keys, as in Adresse.Key and
        /// the keys DokumentHinzufuegen builds.
        /// </summary>
        public class AdressgruppenCodexID
        {
            public const string Kunde = "K";
            public const string Lieferant = "L";
            public const string Architekt = "A";
            public const string Interessent = "I";
            public const string Adresse = "S";
            public const string Mitarbeiter = "MA";

            public static string[] AllCodexIDs
            {
                get
                {
                    // Same reflection filter as in KategorienCodexID, returning the six group
                    // codes declared above.
                    return typeof(AdressgruppenCodexID)
                        .GetFields(System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.FlattenHierarchy)
                        .Where(fi => fi.IsLiteral && !fi.IsInitOnly)
                        .Select(c => (string)c.GetValue(null)).ToArray();
                }
            }

            /// <summary>
            /// Returns the first group code that the key starts with, or "" when none matches, and
            /// treats a null key as "".
            /// </summary>
            public static string FromAdresseKey(string adresseKey)
            {
                // No code here is a prefix of another, so "MA0001" matches only "MA" and
                // "K1234567" only "K", whatever order reflection returns the fields in.
                return AllCodexIDs.FirstOrDefault(c => (adresseKey ?? "").StartsWith(c)) ?? "";
        }
    }
   
        #endregion

        /// <summary>
        /// Unified view of a main or a sub category. For sub categories the text, print and config
        /// flags and the address groups are copied from the parent, and ElternKategorieCodexID
        /// holds the parent's code.
        /// </summary>
        public class Kategorie
        {
            public string KategorieGUID { get; set; }
            public string CodexID { get; set; }
            public string ElternKategorieCodexID { get; set; }
            public string Bezeichnung { get; set; }
            public bool NurTextErlaubt { get; set; }
            public bool DruckenErlaubt { get; set; }
            public bool KonfigErlaubt { get; set; }
            public byte[] Icon { get; set; }
            public List<string> AdressgruppenCodexIDs { get; set; }
            /// <summary>
            /// True only when a parent code is set; CreateKategorie for a main category stores "",
            /// so main categories report false.
            /// </summary>
            public bool IstUnterkategorie
            {
                get
                {
                    return !string.IsNullOrEmpty(ElternKategorieCodexID);
                }
            }
            public bool IstVorlage { get; set; }
            public bool IstIntern { get; set; }
        }

        /// <summary>
        /// Filter for GetHauptkategorien and GetUnterkategorien. Unset fields stay null, and each
        /// method uses only the fields of its own level: group and text flag for main categories,
        /// sub category code for sub categories.
        /// </summary>
        public class KategorieSuchFilter
        {
            public bool? IstVorlage { get; set; }
            public string AdressgruppeCodexID { get; set; }
            public bool? IstIntern { get; set; }
            public bool? NurTextErlaubt { get; set; }
            public string Bezeichnung { get; set; }
            public string HauptkategorieCodexID { get; set; }
            public string UnterkategorieCodexID { get; set; }
        }

        /// <summary>
        /// Maps a main-category entity to a Kategorie. The address-group codes are read through its
        /// Adressgruppen navigation, so that collection has to be available when this runs.
        /// </summary>
        public static Kategorie CreateKategorie(Dokumentenmanagement.DB.Hauptkategorien hauptkategorie)
        {
            return new Kategorie
            {
                KategorieGUID = hauptkategorie.HauptkategorieGUID,
                ElternKategorieCodexID = "",
                CodexID = hauptkategorie.CodexID,
                Bezeichnung = hauptkategorie.Bezeichnung,
                NurTextErlaubt = hauptkategorie.NurTextErlaubt,
                DruckenErlaubt = hauptkategorie.DruckenErlaubt,
                KonfigErlaubt = hauptkategorie.KonfigErlaubt,
                Icon = hauptkategorie.Icon,
                AdressgruppenCodexIDs = hauptkategorie.Adressgruppen.Select(ag => ag.CodexID).ToList(),
                IstVorlage = hauptkategorie.IstVorlage,
                IstIntern = hauptkategorie.IstIntern
            };
        }

        /// <summary>
        /// Maps a sub category, taking the flags and address-group codes from its Hauptkategorie
        /// navigation rather than from the sub category row.
        /// </summary>
        public static Kategorie CreateKategorie(Dokumentenmanagement.DB.Unterkategorien unterkategorie)
        {
            // Without an attached parent, a new empty Hauptkategorien entity is used.
            // ElternKategorieCodexID then takes that entity's CodexID instead of a real parent
            // code, and the flags keep the entity's default values.
            var hk = unterkategorie.Hauptkategorie ?? new Hauptkategorien();
            return new Kategorie
            {
                KategorieGUID = unterkategorie.UnterkategorieGUID,
                ElternKategorieCodexID = hk.CodexID,
                CodexID = unterkategorie.CodexID,
                Bezeichnung = unterkategorie.Bezeichnung,
                NurTextErlaubt = hk.NurTextErlaubt,
                DruckenErlaubt = hk.DruckenErlaubt,
                KonfigErlaubt = hk.KonfigErlaubt,
                Icon = unterkategorie.Icon,
                AdressgruppenCodexIDs = hk.Adressgruppen.Select(ag => ag.CodexID).ToList(),
                IstVorlage = unterkategorie.IstVorlage,
                IstIntern = unterkategorie.IstIntern
            };
        }

        #region GetHauptUndUnterkategorieByCodexID

        /// <summary>
        /// Ermittelt zur Codex-ID die Hauptkategorie und ggf. die Unterkategorie.
        /// </summary>
        /// <param name="kategorieID">Die Codex-ID einer Haupt- oder Unterkategorie.</param>
        /// <returns>Die Hauptkategorie und die Unterkategorie (<see langword="null"/>, falls die Codex-ID eine Hauptkategorie ist).</returns>
        private static (Dokumentenmanagement.DB.Hauptkategorien hk, Dokumentenmanagement.DB.Unterkategorien uk) GetHauptUndUnterkategorieByCodexID(string kategorieID)
        {
            Dokumentenmanagement.DB.Hauptkategorien hk;
            Dokumentenmanagement.DB.Unterkategorien uk;

            using (var db = new DokumentenmanagementEntities())
            {
                // Sub categories are searched first; only when the code is not a sub category is
                // it tried as a main category, so a code stored at both levels resolves to the sub
                // category.
                uk = db.Unterkategorien.FirstOrDefault(c => c.CodexID == kategorieID);

                if (uk == null)
                {
                    // The code is known not to be a sub category here, so uk stays null for the
                    // caller.
                    hk = db.Hauptkategorien.FirstOrDefault(c => c.CodexID == kategorieID);
                }
                else
                {
                    // The parent is read inside the using block, while the context that loaded uk
                    // still exists.
                    hk = uk.Hauptkategorie;
                }
            }

            // Two distinct errors: no match at either level, or a sub category whose parent is
            // missing.
            if (hk == null)
            {
                if (uk == null)
                {
                    throw new ArgumentException(string.Format("Es wurde keine Haupt- oder Unterkategorie mit der CodexID {0} in der Datenbank gefunden.", kategorieID), "kategorieID");
                }
                throw new ArgumentException(string.Format("Zur Unterkategorie mit der CodexID {0} wurde keine Hauptkategorie in der Datenbank gefunden.", kategorieID), "kategorieID");
            }

            // A found main category always comes back with uk null, which callers turn into a null
            // sub category GUID.
            return (hk, uk);
        }

        #endregion GetHauptUndUnterkategorieByCodexID

        #region HauptkategorieSpeichern

        /// <summary>
        /// Speichert eine Hauptkategorie.
        /// </summary>
        /// <param name="hauptkategorie"></param>
        /// <returns>Gibt die gespeicherte Hauptkategorie mit ihrem <see cref="Hauptkategorien.HauptkategorieGUID">GUID</see> zurück.</returns>
        public static string HauptkategorieSpeichern(Kategorie hauptkategorie)
        {
            if (hauptkategorie == null)
            {
                // Null is rejected up front; an empty CodexID is not checked and would be looked
                // up and saved as given.
                throw new ArgumentNullException("hauptkategorie");
            }
            // A null address-group list is treated as empty, so no group GUIDs are passed on for
            // it.
            var adressgruppenCodexIDs = hauptkategorie.AdressgruppenCodexIDs ?? new List<string>();

            Dokumentenmanagement.DB.Hauptkategorien hk;
            List<string> adressgruppenGUIDs;

            using (var db = new DokumentenmanagementEntities())
            {
                // The entity is loaded or created in a short-lived context and handed to
                // KategorieDA.SaveHauptkategorie after that context is disposed. A new entity is
                // never added to this context, so all persistence happens inside
                // SaveHauptkategorie.
                hk = db.Hauptkategorien.FirstOrDefault(c => c.CodexID == hauptkategorie.CodexID);

                // This method assigns no GUID to a new category; the value returned at the end is
                // whatever SaveHauptkategorie leaves on hk.
                if (hk == null)
                {
                    hk = new Dokumentenmanagement.DB.Hauptkategorien
                    {
                        CodexID = hauptkategorie.CodexID,
                    };
                }
                // Every field is overwritten from the argument, so a partially filled Kategorie
                // resets the others to its defaults, such as false or a null icon.
                hk.Bezeichnung = hauptkategorie.Bezeichnung;
                hk.NurTextErlaubt = hauptkategorie.NurTextErlaubt;
                hk.DruckenErlaubt = hauptkategorie.DruckenErlaubt;
                hk.KonfigErlaubt = hauptkategorie.KonfigErlaubt;
                hk.Icon = hauptkategorie.Icon;
                hk.IstVorlage = hauptkategorie.IstVorlage;
                hk.IstIntern = hauptkategorie.IstIntern;

                // Codes without a matching address group are dropped; only GUIDs of existing
                // groups reach SaveHauptkategorie.
                adressgruppenGUIDs = db.Adressgruppen
                    .Where(c => adressgruppenCodexIDs.Contains(c.CodexID))
                    .Select(c => c.AdressgruppeGUID).ToList();
            }

            // Runs outside the using block with the entity and the resolved GUIDs; the
            // address-group assignment is applied inside KategorieDA.
            KategorieDA.SaveHauptkategorie(hk, adressgruppenGUIDs);

            // For an existing category this is the GUID loaded above.
            return hk.HauptkategorieGUID;
        }

        #endregion HauptkategorieSpeichern 

        #region UnterkategorieSpeichern

        /// <summary>
        /// Speichert eine Unterkategorie.
        /// </summary>
        /// <param name="unterkategorie"></param>
        /// <returns>Gibt die gespeicherte Unterkategorie mit ihrem <see cref="Unterkategorien.UnterkategorieGUID">GUID</see> zurück.</returns>
        public static string UnterkategorieSpeichern(Kategorie unterkategorie)
        {
            if (unterkategorie == null)
            {
                throw new ArgumentNullException("unterkategorie");
            }
            Dokumentenmanagement.DB.Unterkategorien uk;

            using (var db = new DokumentenmanagementEntities())
            {
                // First throws InvalidOperationException when the parent code is unknown, before
                // anything is saved.
                var hk = db.Hauptkategorien.First(c => c.CodexID == unterkategorie.ElternKategorieCodexID);

                // Sub categories are matched by their own CodexID only, regardless of the parent
                // they currently have.
                uk = db.Unterkategorien.FirstOrDefault(c => c.CodexID == unterkategorie.CodexID);

                if (uk == null)
                {
                    uk = new Dokumentenmanagement.DB.Unterkategorien
                    {
                        CodexID = unterkategorie.CodexID
                    };
                }
                uk.Bezeichnung = unterkategorie.Bezeichnung;
                // The parent link is rewritten on every save, so an existing sub category can be
                // moved to another main category this way.
                uk.HauptkategorieGUID = hk.HauptkategorieGUID;
                uk.Icon = unterkategorie.Icon;
                uk.IstVorlage = unterkategorie.IstVorlage;
                uk.IstIntern = unterkategorie.IstIntern;
            }

            // Saved by KategorieDA after the context is disposed; the returned GUID is read from
            // uk afterwards, as in HauptkategorieSpeichern.
            KategorieDA.SaveUnterkategorie(uk);

            return uk.UnterkategorieGUID;
        }

        #endregion UnterkategorieSpeichern 

        #region GetAlleKategorien

        /// <summary>
        /// Gibt alle Hauptkategorien und ihre Unterkategorien zurück.
        /// </summary>
        /// <param name="vorlagenKategorienLaden"><see langword="True"/> um nur Vorlagenkategorien, <see langword="false"/> um nur echte Kategorien, <see langword="null"/> um Vorlagenkategorien und echte Kategorien zu laden.</param>
        /// <returns></returns>
        public static List<Kategorie> GetAlleKategorien(bool? vorlagenKategorienLaden)
        {
            // Main and sub categories end up in one flat list.
            var result = new List<Kategorie>();

            // Main and sub categories are loaded with the same template filter, so a sub category
            // is joined to its parent only if the parent passes that filter too.
            var hauptkategorien = KategorieDA.LoadHauptkategorien(vorlagenKategorienLaden);

            foreach (var hauptkategorie in hauptkategorien)
            {
                // Each main category is converted directly; its address groups come from its own
                // navigation.
                var hk = CreateKategorie(hauptkategorie);

                result.Add(hk);
            }

            // Loaded separately from the main categories, so parents are not attached by this
            // call.
            var unterkategorien = KategorieDA.LoadUnterkategorien(vorlagenKategorienLaden);

            foreach (var unterkategorie in unterkategorien)
            {
                // Parents are attached from the list already in memory rather than queried one by
                // one. A miss leaves Hauptkategorie null, and CreateKategorie then falls back to
                // an empty parent.
                unterkategorie.Hauptkategorie = hauptkategorien.FirstOrDefault(c => c.HauptkategorieGUID == unterkategorie.HauptkategorieGUID);
                var uk = CreateKategorie(unterkategorie);
                result.Add(uk);
            }

            // The list is ordered by Bezeichnung only, so sub categories are interleaved with main
            // categories rather than grouped under their parents.
            return result.OrderBy(k => k.Bezeichnung).ToList();
        }
        #endregion GetAlleKategorien

        #region GetHauptkategorien

        /// <summary>
        /// Gibt die gefilterten Hauptkategorien zurück.
        /// </summary>
        /// <param name="filter">der Filter</param>
        /// <returns></returns>
        public static List<Kategorie> GetHauptkategorien(KategorieSuchFilter filter)
        {
            // The address group is given by code but KategorieDA filters by GUID, so the code is
            // resolved first.
            string agGUID = null;

            if (filter.AdressgruppeCodexID != null)
            {
                using (var db = new DokumentenmanagementEntities())
                {
                    var ag = db.Adressgruppen.FirstOrDefault(c => c.CodexID == filter.AdressgruppeCodexID);
                    // An unknown group code gives null, the same value that is passed when no code
                    // is set.
                    agGUID = ag?.AdressgruppeGUID;
                }
            }

            var hauptkategorien = KategorieDA.LoadHauptkategorien(filter.IstVorlage, agGUID, filter.IstIntern, filter.NurTextErlaubt, filter.Bezeichnung, null, filter.HauptkategorieCodexID);

            var result = new List<Kategorie>();
            foreach (var hauptkategorie in hauptkategorien)
            {
                // Conversion keeps the order in which KategorieDA returned the rows; nothing is
                // sorted here.
                result.Add(CreateKategorie(hauptkategorie));
            }
            return result;
        }

        #endregion GetHauptkategorien

        #region GetUnterkategorien

        /// <summary>
        /// Gibt die gefilterten Unterkategorien zurück.
        /// </summary>
        /// <param name="filter">der Filter</param>
        /// <returns></returns>
        public static List<Kategorie> GetUnterkategorien(KategorieSuchFilter filter)
        {
            // All main categories are loaded unfiltered, both to resolve the parent code to a GUID
            // and to attach a parent to every returned sub category.
            var hauptkategorien = KategorieDA.LoadHauptkategorien();
            string hkGUID = null;

            if (filter.HauptkategorieCodexID != null)
            {
                // An unknown parent code gives a null GUID, which is also what is passed when no
                // parent code is set.
                hkGUID = hauptkategorien.FirstOrDefault(c => c.CodexID == filter.HauptkategorieCodexID)?.HauptkategorieGUID;
            }

            // The sub category code filter comes from UnterkategorieCodexID, while the
            // address-group and text-only fields of the filter are not used at this level.
            var unterkategorien = KategorieDA.LoadUnterkategorien(filter.IstVorlage, hkGUID, filter.IstIntern, filter.Bezeichnung, null, filter.UnterkategorieCodexID);

            var result = new List<Kategorie>();
            foreach (var unterkategorie in unterkategorien)
            {
                // Attaching the parent is what lets CreateKategorie copy the flags and address
                // groups; a miss falls back to an empty parent.
                unterkategorie.Hauptkategorie = hauptkategorien.FirstOrDefault(c => c.HauptkategorieGUID == unterkategorie.HauptkategorieGUID);
                result.Add(CreateKategorie(unterkategorie));
            }

            return result;
        }

        #endregion GetUnterkategorien

        #region GetKategorie

        /// <summary>
        /// Gibt die Kategorie (Hauptkategorie oder Unterkategorie) mit der Codex-ID zurück.
        /// </summary>
        /// <param name="kategorieID"></param>
        /// <returns></returns>
        public static Kategorie GetKategorie(string kategorieID)
        {
            // Main categories are tried before sub categories, the reverse order of
            // GetHauptUndUnterkategorieByCodexID, so a code present at both levels resolves to
            // different levels in the two places.
            var hk = KategorieDA.LoadHauptkategorien(codexID: kategorieID).FirstOrDefault();
            if (hk != null)
            {
                // A main category is returned without checking the sub category level.
                return CreateKategorie(hk);
            }

            // Loaded without other filters, so the parent is not attached and CreateKategorie uses
            // the empty-parent path with default flags.
            var uk = KategorieDA.LoadUnterkategorien(codexID: kategorieID).FirstOrDefault();

            if (uk != null)
            {
                return CreateKategorie(uk);
            }

            // null means the code exists at neither level; nothing throws.
            return null;
        }

        #endregion GetKategorie

        #region GetKategorieIconDatei

        /// <summary>
        /// Writes the category icon to a new file in TempVerzeichnis and returns its path. For code
        /// I05 the path looks like &lt;TempVerzeichnis&gt;\&lt;new GUID&gt;_KategorieIcon_I05.ico.
        /// Each call creates another file, and nothing here deletes them.
        /// </summary>
        public static string GetKategorieIconDatei(string kategorieID)
        {
            byte[] icon = null;

            // Same precedence as GetKategorie: a main category with this code wins over a sub
            // category.
            var hk = KategorieDA.LoadHauptkategorien(codexID: kategorieID).FirstOrDefault();

            if (hk != null)
            {
                icon = hk.Icon;
            }
            else
            {
                // The sub category's own icon is used; there is no fallback to its parent's icon.
                var uk = KategorieDA.LoadUnterkategorien(codexID: kategorieID).FirstOrDefault();

                if (uk != null)
                {
                    icon = uk.Icon;
                }
            }

            // An unknown code, a null icon and an empty byte array all give "", so callers can
            // test for an empty string before using the path.
            if (icon == null || icon.Length == 0)
            {
                return "";
            }

            // The temp folder is created on demand because TempVerzeichnis only computes the path.
            if (!Directory.Exists(TempVerzeichnis))
            {
                Directory.CreateDirectory(TempVerzeichnis);
            }
            // The new GUID in the name keeps concurrent or repeated calls from writing to the same
            // file.
            var dateipfad = TempVerzeichnis + @"\" + Guid.NewGuid().ToString() + "_KategorieIcon_" + kategorieID.ToString() + ".ico";
            using (FileStream objfilestream = new FileStream(dateipfad, FileMode.Create, FileAccess.ReadWrite))
            {
                objfilestream.Write(icon, 0, icon.Length);
                objfilestream.Close();
            }

            return dateipfad;
        }

        #endregion GetKategorieIconDatei

        #region Standardkategorien

        /// <summary>
        /// Upserts main categories by CodexID, writing the name, the three permission flags and the
        /// icon. IstVorlage, IstIntern and the address groups are not touched here.
        /// </summary>
        public static void StandardHauptkategorien(List<Kategorie> hauptkategorien)
        {
            using (var db = new DokumentenmanagementEntities())
            {
                foreach (var kategorie in hauptkategorien)
                {
                    // The lookup is by code, so repeated runs update existing rows instead of
                    // inserting them again.
                    var hk = db.Hauptkategorien.Where(c => c.CodexID == kategorie.CodexID).FirstOrDefault();

                    if (hk == null)
                    {
                        hk = new Dokumentenmanagement.DB.Hauptkategorien
                        {
                            CodexID = kategorie.CodexID,
                        };
                        db.Hauptkategorien.Add(hk);
                    }
                    // An ID of 0 marks an entity that has not been stored yet, i.e. one created in
                    // this loop, so only new rows get a GUID and existing GUIDs stay stable.
                    if (hk.ID == 0) // neue Kategorie
                    {
                        // Unlike HauptkategorieSpeichern, which leaves the GUID to KategorieDA,
                        // this path assigns it directly.
                        hk.HauptkategorieGUID = Guid.NewGuid().ToString();
                    }
                    hk.Bezeichnung = kategorie.Bezeichnung;
                    hk.NurTextErlaubt = kategorie.NurTextErlaubt;
                    hk.DruckenErlaubt = kategorie.DruckenErlaubt;
                    hk.KonfigErlaubt = kategorie.KonfigErlaubt;
                    hk.Icon = kategorie.Icon;
                }
                // One SaveChanges for the whole list; an exception during the loop stores nothing.
                db.SaveChanges();
            }
        }

        /// <summary>
        /// Upserts sub categories by CodexID, writing the name, the icon and, when it resolves, the
        /// parent link; one SaveChanges commits the list.
        /// </summary>
        public static void StandardUnterkategorien(List<Kategorie> unterkategorien)
        {
            using (var db = new DokumentenmanagementEntities())
            {
                foreach (var kategorie in unterkategorien)
                {
                    // Sub categories are matched by code alone, whatever their current parent.
                    var uk = db.Unterkategorien.Where(c => c.CodexID == kategorie.CodexID).FirstOrDefault();

                    if (uk == null)
                    {
                        uk = new Dokumentenmanagement.DB.Unterkategorien
                        {
                            CodexID = kategorie.CodexID
                        };
                        db.Unterkategorien.Add(uk);
                    }
                    // Same rule as for main categories: only rows not stored yet receive a new
                    // GUID.
                    if (uk.ID == 0) // neue Unterkategorie
                    {
                        uk.UnterkategorieGUID = Guid.NewGuid().ToString();
                    }
                    uk.Bezeichnung = kategorie.Bezeichnung;
                    uk.Icon = kategorie.Icon;

                    // The parent link is set only when the parent code is found. Otherwise an
                    // existing sub category keeps its old parent, and a new one gets no
                    // HauptkategorieGUID from here.
                    var hk = db.Hauptkategorien.Where(c => c.CodexID == kategorie.ElternKategorieCodexID).FirstOrDefault();
                    if (hk != null)
                    {
                        uk.HauptkategorieGUID = hk.HauptkategorieGUID;
                    }
                }
                db.SaveChanges();
            }
        }

        #endregion Standardkategorien

        #region Erlaubte Hauptkategorien

        #region HauptkategorienGUIDs

        /// <summary>
        /// Gibt alle GUIDs aller in der Datenbank existierender Hauptkategorien zurück.
        /// </summary>
        public static List<string> HauptkategorienGUIDs
        {
            // Queries the database on every access; nothing is cached, unlike
            // ErlaubteHauptkategorienGUIDs.
            get
            {
                using (var db = new DokumentenmanagementEntities())
                {
                    // Only the GUID column is projected, so the category rows themselves are not
                    // loaded.
                    return db.Hauptkategorien.Select(c => c.HauptkategorieGUID).ToList();
                }
            }
        }

        #endregion HauptkategorienGUIDs

        #region ErlaubteHauptkategorienGUIDs

        /// <summary>
        /// Cache behind ErlaubteHauptkategorienGUIDs; null means no selection has been made yet.
        /// </summary>
        private static List<string> _ErlaubteHauptkategorienGUIDs
        {
            get;
            set;
        }
        /// <summary>
        /// Gibt die GUIDs der Hauptkategorien, die von dieser Anwendung verwendet werden können.
        /// Falls keine von der verwendenden Anwendung festgelegt wurden, gibt sie alle in der Datenbank existierende Hauptkategorien zurück.
        /// </summary>
        public static List<string> ErlaubteHauptkategorienGUIDs
        {
            get
            {
                // On the first read without a prior assignment, the list is filled with every
                // main-category GUID in the database and kept. Main categories added later are not
                // included until the property is assigned again.
                if (_ErlaubteHauptkategorienGUIDs == null)
                    _ErlaubteHauptkategorienGUIDs = DefaultErlaubteHauptkategorienGUIDs;

                return _ErlaubteHauptkategorienGUIDs;
            }
            set
            {
                _ErlaubteHauptkategorienGUIDs = value;
            }
        }

        /// <summary>
        /// Write-only: converts codes to GUIDs and replaces the cached allowed list.
        /// </summary>
        public static List<string> ErlaubteHauptkategorienCodexIDs
        {
            set
            {
                // The old list is discarded first, so the result reflects only the codes in this
                // assignment.
                _ErlaubteHauptkategorienGUIDs = new List<string>();
                using (var db = new DokumentenmanagementEntities())
                {
                    foreach (var kategorieID in value)
                    {
                        // Unknown codes are skipped, so passing only unknown codes yields an empty
                        // list. Unlike null, an empty list is kept and is not replaced by the full
                        // default on the next read.
                        var hk = db.Hauptkategorien.Where(c => c.CodexID == kategorieID).FirstOrDefault();

                        if (hk != null)
                        {
                            _ErlaubteHauptkategorienGUIDs.Add(hk.HauptkategorieGUID);
                        }
                    }
                }
            }
        }

        private static List<string> DefaultErlaubteHauptkategorienGUIDs
        {
            get
            {
                using (var db = new DokumentenmanagementEntities())
                {
                    // ToList loads the full entities before projecting to GUIDs; the resulting
                    // values equal those of HauptkategorienGUIDs.
                    return db.Hauptkategorien.ToList().Select(c => c.HauptkategorieGUID).ToList();
                }
            }
        }

        #endregion ErlaubteHauptkategorienGUIDs

        #endregion Erlaubte Hauptkategorien
        #endregion

        #region Dokument

        /// <summary>
        /// Flattened view of one document at one location. File data come from the document row,
        /// while firm, keys, folder date and path come from the directory it is placed in, and
        /// KategorieCodexID comes from that directory's category.
        /// </summary>
        public class Dokument
        {
            public string DokumentGUID { get; set; }
            public string VerzeichnisGUID { get; set; }
            public int FirmenNr { get; set; }
            public string Filename { get; set; }
            public string Schlagworte { get; set; }

            public string AdresseKey { get; set; }
            public string AuftragKey { get; set; }

            public string KategorieCodexID { get; set; }

            public string Bezeichnung { get; set; }
            public string ErstelltDurch { get; set; }
            public string Volltext { get; set; }

            public DateTime? ErstelltAm { get; set; }
            public DateTime? OrdnerDatum { get; set; }
            public string OrdnerPfad { get; set; }

            public string BearbStatus { get; set; }
            public string DatenQuelle { get; set; }
        }

        /// <summary>
        /// Search criteria for GetDokumente. KategorieCodexID is converted to category GUIDs there,
        /// and all other fields are passed by name to DokumentDA.LoadDokumente.
        /// </summary>
        public class DokumentSuchFilter
        {
            public string VerzeichnisGUID { get; set; }
            public string DokumentGUID { get; set; }
            public int? FirmenNr { get; set; }
            public string AdresseKey { get; set; }
            public string AuftragKey { get; set; }
            public string Bezeichnung { get; set; }
            public string Schlagworte { get; set; }
            public string Volltext { get; set; }
            public DateTime? ErstelltAmVon { get; set; }
            public DateTime? ErstelltAmBis { get; set; }
            public string ErstelltDurch { get; set; }
            public string Filename { get; set; }
            public string FilenameMitPfad { get; set; }
            public bool? InDBGespeichert { get; set; }
            public string KategorieCodexID { get; set; }
            public string AdressgruppeCodexID { get; set; }
            public string FileExtensions { get; set; }
            public string Suchbegriff { get; set; }
            public bool SuchbegriffInVolltextSuchen { get; set; }
            public DateTime? OrdnerDatumVon { get; set; }
            public DateTime? OrdnerDatumBis { get; set; }
            public string BearbStatus { get; set; }
            public string DatenQuelle { get; set; }
        }

        /// <summary>
        /// Builds a Dokument from a directory–document relation; the Verzeichnis and Dokument
        /// navigations are read directly, so both must be populated.
        /// </summary>
        public static Dokument CreateDokument(VerzeichnisseDokumente verzdok)
        {
            // Only the relation itself is checked for null.
            if (verzdok == null)
            {
                throw new ArgumentNullException("verzdok");
            }

            // KategorieCodexID prefers the sub category's code, then the main category's, then "".
            // A directory whose sub category has an empty code and whose main category is I05
            // therefore yields "I05".
            return new Dokument
            {
                AdresseKey = verzdok.Verzeichnis.AdresseKey,
                AuftragKey = verzdok.Verzeichnis.AuftragKey,
                ErstelltAm = verzdok.Dokument.ErstelltAm,
                BearbStatus = verzdok.Dokument.BearbStatus,
                Bezeichnung = verzdok.Dokument.Bezeichnung,
                DatenQuelle = verzdok.Dokument.DatenQuelle,
                DokumentGUID = verzdok.DokumentGUID,
                ErstelltDurch = verzdok.Dokument.ErstelltDurch,
                Filename = verzdok.Dokument.Filename,
                FirmenNr = verzdok.Verzeichnis.FirmenNr,
                OrdnerDatum = verzdok.Verzeichnis.OrdnerDatum,
                OrdnerPfad = verzdok.Verzeichnis.OrdnerPfad,
                Schlagworte = verzdok.Dokument.Schlagworte,
                VerzeichnisGUID = verzdok.VerzeichnisGUID,
                Volltext = verzdok.Dokument.Volltext, 
                KategorieCodexID = (verzdok.Verzeichnis != null && verzdok.Verzeichnis.Unterkategorie != null && !string.IsNullOrEmpty(verzdok.Verzeichnis.Unterkategorie.CodexID)) ? verzdok.Verzeichnis.Unterkategorie.CodexID 
                                    : (verzdok.Verzeichnis != null && verzdok.Verzeichnis.Hauptkategorie != null && !string.IsNullOrEmpty(verzdok.Verzeichnis.Hauptkategorie.CodexID)) ? verzdok.Verzeichnis.Hauptkategorie.CodexID 
                                    : ""
            };
        }

        /// <summary>
        /// Converts a batch of relations. All categories are loaded once, then each relation's
        /// navigations are overwritten in place before conversion, so the caller's entities are
        /// changed by this call.
        /// </summary>
        public static List<Dokument> CreateDokumente(IEnumerable<VerzeichnisseDokumente> verzdoks, bool ordnerPfadErmitteln)
        {
            List<Dokumentenmanagement.DB.Hauptkategorien> hauptkategorien;
            List<Dokumentenmanagement.DB.Unterkategorien> unterkategorien;

            // Both category tables are read completely into memory, which avoids one query per
            // relation.
            using (var db = new DokumentenmanagementEntities())
            {
                hauptkategorien = db.Hauptkategorien.ToList();
                unterkategorien = db.Unterkategorien.ToList();
            }

            foreach (var verzdok in verzdoks)
            {
                // A missing or unknown category GUID gets an empty entity, which CreateDokument
                // turns into an empty KategorieCodexID.
                var hk = string.IsNullOrEmpty(verzdok.Verzeichnis.HauptkategorieGUID) ? null : hauptkategorien.FirstOrDefault(c => c.HauptkategorieGUID == verzdok.Verzeichnis.HauptkategorieGUID);
                verzdok.Verzeichnis.Hauptkategorie = hk ?? new Dokumentenmanagement.DB.Hauptkategorien();
                var uk = string.IsNullOrEmpty(verzdok.Verzeichnis.UnterkategorieGUID) ? null : unterkategorien.FirstOrDefault(c => c.UnterkategorieGUID == verzdok.Verzeichnis.UnterkategorieGUID);
                verzdok.Verzeichnis.Unterkategorie = uk ?? new Dokumentenmanagement.DB.Unterkategorien();
                // Content, child directories and directory documents are replaced by empty objects
                // on the passed entities, so afterwards they no longer show what the database
                // holds.
                verzdok.Dokument.DokumentContent = new DokumentContent();
                verzdok.Verzeichnis.UnterVerzeichnisse = new List<Dokumentenmanagement.DB.Verzeichnisse>();
                verzdok.Verzeichnis.Dokumente = new List<Dokumentenmanagement.DB.Dokumente>();
                // The parent directory is replaced by an empty one only when ordnerPfadErmitteln
                // is false; with true, whatever parent the entity already carries is left in
                // place.
                if (!ordnerPfadErmitteln)
                {
                    verzdok.Verzeichnis.ElternVerzeichnis = new Dokumentenmanagement.DB.Verzeichnisse();
                }
            }

            // The converted list keeps the order of the input relations.
            var result = new List<Dokument>();
            foreach (var vz in verzdoks)
            {
                result.Add(CreateDokument(vz));
            }

            return result;
        }

        #endregion Dokument

        #region Dokument öffentlich

        #region DokumentHinzufuegen

        /// <summary>
        /// Fügt dem Dokument in der Datenbank ein Verzeichnis hinzu.
        /// </summary>
        /// <param name="dateipfad">Absoluter Pfad der Datei.</param>
        /// <param name="kategorieID">Die Codex-ID der Kategorie des Dokuments.</param>
        /// <param name="bezeichnung">Bezeichnung des Dokuments.</param>
        /// <param name="schlagworte">Schlagworte des Dokuments.</param>
        /// <param name="beschreibung">Beschreibung des Dokuments.</param>
        /// <param name="auftragKey">Auftrag-Key des Dokuments. Hiermit wird dem Dokument ein Auftrag zugewiesen.</param>
        /// <param name="kundeID">Setze diese Property, um dem Dokument unter der Adresse des Kunden abzulegen.
        /// <para>Zusammen mit der Property <see cref="FirmenNr"></see> und dem gesetzten Parameter <paramref name="dokumentGUID"></paramref> wird in der Datenbank die <see cref="Dokumentenmanagement.DB.VerzeichnisseDokumente">Verzeichnis-Dokument-Relation</see> gebildet.</para>
        /// </param>
        /// <param name="lieferantID">Setze diese Property, um dem Dokument unter der Adresse des Lieferanten abzulegen.
        /// <para>Zusammen mit der Property <see cref="FirmenNr"></see> und dem gesetzten Parameter <paramref name="dokumentGUID"></paramref> wird in der Datenbank die <see cref="Dokumentenmanagement.DB.VerzeichnisseDokumente">Verzeichnis-Dokument-Relation</see> gebildet.</para>
        /// </param>
        /// <param name="architektID">Setze diese Property, um dem Dokument unter der Adresse des Architekten abzulegen.
        /// <para>Zusammen mit der Property <see cref="FirmenNr"></see> und dem gesetzten Parameter <paramref name="dokumentGUID"></paramref> wird in der Datenbank die <see cref="Dokumentenmanagement.DB.VerzeichnisseDokumente">Verzeichnis-Dokument-Relation</see> gebildet.</para>
        /// </param>
        /// <param name="interessentID">Setze diese Property, um dem Dokument unter der Adresse des Interessenten abzulegen.
        /// <para>Zusammen mit der Property <see cref="FirmenNr"></see> und dem gesetzten Parameter <paramref name="dokumentGUID"></paramref> wird in der Datenbank die <see cref="Dokumentenmanagement.DB.VerzeichnisseDokumente">Verzeichnis-Dokument-Relation</see> gebildet.</para>
        /// </param>
        /// <param name="adresseID">Setze diese Property, um dem Dokument unter der Adresse abzulegen, wenn diese weder Kunde, Lieferant, Architekt oder Interessent ist.
        /// <para>Zusammen mit der Property <see cref="FirmenNr"></see> und dem gesetzten Parameter <paramref name="dokumentGUID"></paramref> wird in der Datenbank die <see cref="Dokumentenmanagement.DB.VerzeichnisseDokumente">Verzeichnis-Dokument-Relation</see> gebildet.</para>
        /// </param>
        /// <param name="mitarbeiterID">Setze diese Property, wenn das Dokument vom Mitarbeiter stammt (z.B. eine Personalakte).
        /// <para>Zusammen mit der Property <see cref="FirmenNr"></see> und dem gesetzten Parameter <paramref name="dokumentGUID"></paramref> wird in der Datenbank die <see cref="Dokumentenmanagement.DB.VerzeichnisseDokumente">Verzeichnis-Dokument-Relation</see> gebildet.</para>
        /// </param>
        /// <param name="erstelltDurch">Der Benutzer, der die Datei erstellt hat. Wenn der Wert <see langword="null"/> ist, wird der Inhalt von <see cref="AngemeldeterUser"/> gesetzt.</param>
        /// <param name="erstelltAm">Das Datum, an dem die Datei erstellt wurde. Wenn der Wert <see langword="null"/> ist, wird das aktuelle Datum genommen.</param>
        /// <param name="dateiname">Der gewünschte Dateiname des Dokuments ohne Pfad in der Datenbank-Dokumentenablage. Wenn <see langword="null"/> wird der Dateiname des Dokuments (ohne Pfad) verwendet.</param>
        /// <param name="firmenNr">Die Firmennummer, unter der das Dokument in der Datenbank abgelegt wird.
        /// Falls der Wert 0 ist, wird <see cref="FirmenNr"/> verwendet.</param>
        /// <param name="ordnerPfad">Falls vorhanden, eine Zuordnung eines Dokuments zu einer Ordnerstruktur.</param>
        /// <param name="bearbStatus">Falls vorhanden, ein Bearbeitungsstatus zum Dokument.</param>
        /// <param name="datenQuelle">Falls vorhanden, wo das Dokument gespeichert ist. Wenn der Wert <see langword="null"/> ist, wird der Inhalt von <see cref="AppName"/> gesetzt.</param>
        /// <param name="dokumentGUID">Wenn der Wert nicht <see langword="null"/> ist, wird versucht ein bestehendes Dokument mit dieser GUID zu aktualisieren. Falls es nicht existiert, wird ein neues erstellt.</param>
        /// <returns>Gibt die GUID des neuen Dokuments zurück.</returns>
        /// <exception cref="System.ArgumentException">Wirft sie in der Diskussion bzgl. der unterschiedlichen Extensionen im Parameter <paramref name="dateiname"></paramref> und <paramref name="dateipfad"/>.</exception>
        /// <exception cref="System.InvalidOperationException">Wirft sie wenn die Property <see cref="AppName"/> nicht definiert ist.</exception>
        public static string DokumentHinzufuegen(string dateipfad, string kategorieID, string bezeichnung, string schlagworte, string beschreibung,
            string auftragKey = null, string kundeID = null, string lieferantID = null, string architektID = null, string interessentID = null, string adresseID = null,
            string mitarbeiterID = null, string erstelltDurch = null, DateTime? erstelltAm = null, string dateiname = null, int firmenNr = 0, string ordnerPfad = null, string bearbStatus = null, string datenQuelle = null, string dokumentGUID = null)
        {
            // All checks and the category lookup run before anything is written, so invalid input
            // leaves the database unchanged.
            if (string.IsNullOrEmpty(kategorieID))
            {
                throw new ArgumentException("kategorieID leer.", "kategorieID");
            }

            // Extensions are compared case-insensitively, and only when both names are given and
            // dateipfad has one. "scan.pdf" with dateiname "Rechnung.PDF" passes, "Rechnung.docx"
            // throws, and a dateipfad without an extension accepts any dateiname.
            if (!string.IsNullOrEmpty(dateiname) && !string.IsNullOrEmpty(Path.GetExtension(dateipfad)) && !string.Equals(Path.GetExtension(dateiname), Path.GetExtension(dateipfad), StringComparison.OrdinalIgnoreCase))
            {
                throw new ArgumentException("dateiname muss die gleiche Dateinamenerweiterung wie dateipfad haben (" + Path.GetExtension(dateipfad) + ").", "dateiname");
            }

            // The application name is required even though datenQuelle may override it, because it
            // is the fallback data source.
            if (string.IsNullOrEmpty(AppName))
            {
                throw new InvalidOperationException("Der Name der Applikation wurde nicht festgelegt.");
            }

            // 0 selects the static FirmenNr; any other value, including a negative one, is used as
            // given.
            firmenNr = (firmenNr == 0 ? FirmenNr : firmenNr);
            // An empty string is treated like null, so the logged-in user is recorded in both
            // cases.
            erstelltDurch = string.IsNullOrEmpty(erstelltDurch) ? AngemeldeterUser : erstelltDurch;
            // The local time of the call is taken when no creation date is passed.
            erstelltAm = erstelltAm ?? DateTime.Now;
            // The file name is the part after the last backslash; with no backslash LastIndexOf
            // gives -1 and the whole string is kept. "C:\Scan\a.pdf" gives "a.pdf", and "a.pdf"
            // stays "a.pdf". Only backslashes count as separators here.
            if (string.IsNullOrEmpty(dateiname) && !string.IsNullOrEmpty(dateipfad))
            {
                dateiname = dateipfad.Substring(dateipfad.LastIndexOf(@"\") + 1);
            }
            // An empty datenQuelle falls back to AppName in the same way as null.
            datenQuelle = string.IsNullOrEmpty(datenQuelle) ? AppName : datenQuelle;

            Dokumentenmanagement.DB.Hauptkategorien hk;

            string hkGUID;
            string ukGUID;

            {
                // Throws ArgumentException for an unknown code; a main-category code leaves ukGUID
                // null, so the document is filed directly under the main category.
                var hkUndUk = GetHauptUndUnterkategorieByCodexID(kategorieID);
                hk = hkUndUk.hk;
                var uk = hkUndUk.uk;

                hkGUID = hk.HauptkategorieGUID;
                ukGUID = uk?.UnterkategorieGUID;
            }

            // DokumentGUID is null unless the caller passed one; the GUID read back at the end is
            // the one DokumentDA.SaveDokument leaves on dok.
            var dok = new Dokumentenmanagement.DB.Dokumente
            {
                DokumentGUID = dokumentGUID,
                Filename = dateiname,
                Schlagworte = schlagworte,
                Bezeichnung = bezeichnung,
                Volltext = beschreibung,
                ErstelltAm = erstelltAm,
                ErstelltDurch = erstelltDurch,
                BearbStatus = bearbStatus,
                DatenQuelle = datenQuelle
            };

            using (var db = new DokumentenmanagementEntities())
            {
                // SaveDokument receives the main category's NurTextErlaubt flag and the static OCR
                // setting. It must run first, because the placements below use dok.DokumentGUID.
                DokumentDA.SaveDokument(db, dok, erstelltDurch, hk.NurTextErlaubt, OCRTextErkennung, dateipfad: dateipfad);

                // Each supplied ID becomes one address key by prepending its group code, matching
                // AdressgruppenCodexID: kundeID "1234567" gives "K1234567", and mitarbeiterID
                // "0001" gives "MA0001".
                var kundenNummern = new List<string>();

                if (!string.IsNullOrEmpty(kundeID))
                {
                    // Several IDs can be given at once, and each one places the same document
                    // under a further address; kundeID and lieferantID together produce two
                    // relations.
                    kundenNummern.Add("K" + kundeID);
                }
                if (!string.IsNullOrEmpty(lieferantID))
                {
                    kundenNummern.Add("L" + lieferantID);
                }
                if (!string.IsNullOrEmpty(architektID))
                {
                    kundenNummern.Add("A" + architektID);
                }
                if (!string.IsNullOrEmpty(interessentID))
                {
                    kundenNummern.Add("I" + interessentID);
                }
                if (!string.IsNullOrEmpty(adresseID))
                {
                    kundenNummern.Add("S" + adresseID); // wenn die Adresse oder der Mitarbeiter weder Kunde, Lieferant, Architekt noch Interessent ist, wird die AdressgruppenCodexID auf "S"/"MA" gesetzt
                }
                if (!string.IsNullOrEmpty(mitarbeiterID))
                {
                    kundenNummern.Add("MA" + mitarbeiterID); // wenn die Adresse oder der Mitarbeiter weder Kunde, Lieferant, Architekt noch Interessent ist, wird die AdressgruppenCodexID auf "S"/"MA" gesetzt
                }
                // With no address at all, one relation with an empty address key is still made, so
                // the document is always placed at least once.
                if (kundenNummern.Count == 0)
                {
                    kundenNummern.Add("");
                }

                // One relation per address key, all sharing the order key, the categories and the
                // folder path.
                foreach (var kundeNr in kundenNummern)
                {
                    DokumentDA.PlaceDokument(db, dok.DokumentGUID, firmenNr, kundeNr, auftragKey, hkGUID, ukGUID, ordnerPfad);
                }

                // Commits the relations queued on this shared context together.
                db.SaveChanges();
            }
            // This is the GUID of the document row, shared by all relations created above.
            return dok.DokumentGUID;
        }

        #endregion DokumentHinzufuegen

        #region DokumentUeberallLoeschen

        /// <summary>
        /// Löscht das Dokument in der Datenbank, in der Datenbankablage und in allen Verzeichnissen, in denen es liegt.
        /// </summary>
        /// <param name="dokumentGUID">Die GUID des Dokuments.</param>
        /// <returns>Die Anzahl der <see cref="Dokumentenmanagement.DB.VerzeichnisseDokumente">Verzeichnis-Dokument-Relationen</see>, die gelöscht wurden.</returns>
        public static int DokumentUeberallLoeschen(string dokumentGUID)
        {
            // Delegates entirely to DokumentDA; no argument checks happen here, so an empty GUID
            // goes straight through.
            return DokumentDA.DeleteDokumentEverywhere(dokumentGUID);
        }

        #endregion DokumentUeberallLoeschen

        #region DokumentInVerzeichnisLoeschen

        /// <summary>
        /// Löscht die <see cref="Dokumentenmanagement.DB.VerzeichnisseDokumente">Verzeichnis-Dokument-Relation</see> zwischen dem Verzeichnis und dem Dokument.
        /// Falls das Dokument nur in der Datenbank-Dokumentenablage stand, wird es auch gelöscht.
        /// </summary>
        /// <param name="dokumentGUID">Die GUID des Dokuments.</param>
        /// <param name="verzeichnisGUID">Die GUID des Verzeichnisses.</param>
        /// <returns><see langword="True"/> falls die <see cref="Dokumentenmanagement.DB.VerzeichnisseDokumente">Verzeichnis-Dokument-Relation</see> gelöscht wurde, <see langword="false"/> falls diese nicht existiert.</returns>
        public static bool DokumentInVerzeichnisLoeschen(string dokumentGUID, string verzeichnisGUID)
        {
            // Thin wrapper; the decision whether the document row is removed as well is made in
            // DokumentDA.DeleteDokumentAt.
            return DokumentDA.DeleteDokumentAt(dokumentGUID, verzeichnisGUID);
        }

        #endregion DokumentInVerzeichnisLoeschen

        #region DokumentDatenAktualisieren

        /// <summary>
        /// Aktualisiert die Felder eines Dokuments. Mit dem Parameter <see cref="Dokument.Filename"/> kann der Dateiname des Dokuments geändert werden.
        /// </summary>
        /// <param name="dokumentGUID">Die GUID des Dokuments.</param>
        /// <param name="bearbStatus">Falls vorhanden, ein Bearbeitungsstatus zum Dokument.</param>
        /// <param name="schlagworte"><see cref="Dokument.Schlagworte"/></param>
        /// <param name="bezeichnung"><see cref="Dokument.Bezeichnung"/></param>
        /// <param name="beschreibung"><see cref="Dokument.Volltext"/></param>
        /// <param name="dateiname"><see cref="Dokument.Filename"/></param>
        /// <param name="datenQuelle">Wo das Dokument gespeichert ist.</param>
        /// <param name="erstelltDurch"><see cref="Dokument.ErstelltDurch"/></param>
        /// <param name="erstelltAm"><see cref="Dokument.ErstelltAm"/></param>
        /// <returns><see langword="True"/> falls das Dokument vorhanden ist, <see langword="false"/> falls nicht.</returns>
        public static bool DokumentDatenAktualisieren(string dokumentGUID, string bearbStatus = null,
            string schlagworte = null, string bezeichnung = null, string beschreibung = null, string dateiname = null, string datenQuelle = null, string erstelltDurch = null, DateTime? erstelltAm = null)
        {
            // Only the GUID is mandatory; every other argument is optional.
            if (string.IsNullOrEmpty(dokumentGUID))
            {
                throw new ArgumentException("dokumentGUID darf nicht leer sein.", "dokumentGUID");
            }

            using (var db = new DokumentenmanagementEntities())
            {
                // An unknown GUID returns false without saving anything.
                var dok = db.Dokumente.FirstOrDefault(d => d.DokumentGUID == dokumentGUID);

                if (dok == null)
                {
                    return false;
                }

                // For every optional argument, null means keep the stored value. An empty
                // dateiname is not null and is written as an empty name.
                if (dateiname != null)
                {
                    // A new name without the stored file's extension gets it appended instead of
                    // being rejected. With stored "x.pdf", "Angebot" becomes "Angebot.pdf" and
                    // "Angebot.docx" becomes "Angebot.docx.pdf", while "angebot.PDF" is kept as
                    // is.
                    if (!string.IsNullOrEmpty(dateiname) && !string.IsNullOrEmpty(Path.GetExtension(dok.FilenameMitPfad)) && !string.Equals(Path.GetExtension(dateiname), Path.GetExtension(dok.FilenameMitPfad), StringComparison.OrdinalIgnoreCase))
                    {
                        dateiname = dateiname + Path.GetExtension(dok.FilenameMitPfad);
                    }
                    dok.Filename = dateiname;
                }
                if (schlagworte != null)
                {
                    dok.Schlagworte = schlagworte;
                }
                if (bezeichnung != null)
                {
                    dok.Bezeichnung = bezeichnung;
                }
                if (erstelltDurch != null)
                {
                    dok.ErstelltDurch = erstelltDurch;
                }
                // A nullable date uses HasValue instead of a null check, with the same effect: no
                // value keeps the stored date.
                if (erstelltAm.HasValue)
                {
                    dok.ErstelltAm = erstelltAm.Value;
                }
                if (beschreibung != null)
                {
                    dok.Volltext = beschreibung;
                }
                if (bearbStatus != null)
                {
                    dok.BearbStatus = bearbStatus;
                }
                if (datenQuelle != null)
                {
                    dok.DatenQuelle = datenQuelle;
                }

                // The fourth argument is true exactly when a new beschreibung was passed, and the
                // fifth is always false, where DokumentHinzufuegen passes OCRTextErkennung.
                // AngemeldeterUser is passed here, not erstelltDurch.
                DokumentDA.SaveDokument(db, dok, AngemeldeterUser, beschreibung != null, false);

                db.SaveChanges();
            }

            // A call that passes no optional argument still saves and returns true.
            return true;
        }

        #endregion DokumentDatenAktualisieren

        #region DokumentVerschieben


        /// <summary>
        /// Verschiebt das Dokument zum Verzeichnis.
        /// </summary>
        /// <param name="sourceDokumentGUID">Die GUID des Dokuments</param>
        /// <param name="sourceVerzeichnisGUID">Die GUID des aktuellen Quell-Verzeichnisses, in der das Dokument liegt</param>
        /// <param name="destFirmenNr">die Firmennr für das Zielverzeichnis</param>
        /// <param name="destAdresseKey">der Adresse-Key für das Zielverzeichnis</param>
        /// <param name="destAuftragKey">der Auftrag-Key für das Zielverzeichnis</param>
        /// <param name="destKategorieID">der CodexID der Kategorie für das Zielverzeichnis</param>
        /// <param name="destOrdnerPfad">Ein möglicher Ordner-Pfad. Wenn der Wert <see langword="null"/> bleibt, wird der bisherige Ordner-Pfad behalten.</param>
        /// <returns>Die neue GUID des Dokuments im Zielverzeichnis.</returns>
        public static Dokument DokumentVerschieben(string sourceDokumentGUID, string sourceVerzeichnisGUID, int destFirmenNr, string destAdresseKey, string destAuftragKey, string destKategorieID, string destOrdnerPfad)
        {
            // Checks run in order and the first failure throws; destAdresseKey, destAuftragKey and
            // destOrdnerPfad are not checked and may be null or empty.
            if (string.IsNullOrEmpty(sourceDokumentGUID))
            {
                throw new ArgumentException("sourceDokumentGUID leer.", "sourceDokumentGUID");
            }

            if (string.IsNullOrEmpty(sourceVerzeichnisGUID))
            {
                throw new ArgumentException("sourceVerzeichnisGUID leer.", "sourceVerzeichnisGUID");
            }

            // 0 is rejected outright here; unlike DokumentHinzufuegen there is no fallback to the
            // static FirmenNr.
            if (destFirmenNr == 0)
            {
                throw new ArgumentException("destFirmenNr ist 0.", "destFirmenNr");
            }

            if (string.IsNullOrEmpty(destKategorieID))
            {
                throw new ArgumentException("destKategorieID leer.", "destKategorieID");
            }

            // The destination category is resolved before DokumentDA.MoveDokument runs, so an
            // unknown code throws without moving anything.
            var hkUndUk = GetHauptUndUnterkategorieByCodexID(destKategorieID);
            var destHkGUID = hkUndUk.hk.HauptkategorieGUID;
            var destUkGUID = hkUndUk.uk?.UnterkategorieGUID;

            var vzdok = DokumentDA.MoveDokument(sourceDokumentGUID, sourceVerzeichnisGUID, destFirmenNr, destAdresseKey, destAuftragKey, destHkGUID, destUkGUID, destOrdnerPfad);

            // A null relation from MoveDokument yields null instead of an exception; otherwise the
            // Dokument describes the new location.
            if (vzdok == null)
            {
                return null;
            }
            return CreateDokument(vzdok);
        }

        #endregion DokumentVerschieben

        #region DokumentKopieren

        /// <summary>
        /// Kopiert ein Dokument zu einem Verzeichnis.
        /// </summary>
        /// <param name="sourceDokumentGUID">Die GUID des Dokuments.</param>
        /// <param name="destFirmenNr">Die Firmennr für das Quell-Verzeichnis.</param>
        /// <param name="destAdresseKey">Der Adresse-Key für das Quell-Verzeichnis. Wenn der Wert <see langword="null"/> wird der Wert aus dem Original-Verzeichnis genommen.</param>
        /// <param name="destAuftragKey">Der Auftrag-Key für das Quell-Verzeichnis. Wenn der Wert <see langword="null"/> wird der Wert aus dem Original-Verzeichnis genommen.</param>
        /// <param name="destKategorieID">Der CodexID der Kategorie für das Quell-Verzeichnis.</param>
        /// <param name="destOrdnerPfad">Ein möglicher Ordner-Pfad.</param>
        /// <returns></returns>
        public static Dokument DokumentKopieren(string sourceDokumentGUID, int destFirmenNr, string destAdresseKey, string destAuftragKey, string destKategorieID, string destOrdnerPfad)
        {
            if (string.IsNullOrEmpty(sourceDokumentGUID))
            {
                throw new ArgumentException("sourceDokumentGUID leer.", "sourceDokumentGUID");
            }

            // No fallback to the static FirmenNr; the destination firm must be given explicitly.
            if (destFirmenNr == 0)
            {
                throw new ArgumentException("destFirmenNr ist 0.", "destFirmenNr");
            }

            if (string.IsNullOrEmpty(destKategorieID))
            {
                throw new ArgumentException("destKategorieID leer.", "destKategorieID");
            }

            // As in DokumentVerschieben, the category is resolved first; the copy itself,
            // including how null address or order keys are handled, is up to
            // DokumentDA.CopyDokument.
            var hkUndUk = GetHauptUndUnterkategorieByCodexID(destKategorieID);
            var destHkGUID = hkUndUk.hk.HauptkategorieGUID;
            var destUkGUID = hkUndUk.uk?.UnterkategorieGUID;

            var vzdok = DokumentDA.CopyDokument(sourceDokumentGUID, destFirmenNr, destAdresseKey, destAuftragKey, destHkGUID, destUkGUID, destOrdnerPfad);

            // null from CopyDokument is passed on to the caller unchanged.
            if (vzdok == null)
            {
                return null;
            }
            return CreateDokument(vzdok);
        }

        #endregion DokumentKopieren

        #region DokumentAblegen

        /// <summary>
        /// Legt das Dokument in einem Verzeichnis ab.
        /// </summary>
        /// <param name="dokumentGUID">Die GUID des Dokuments.</param>
        /// <param name="firmenNr">Die Firmennr für das neue Verzeichnis.</param>
        /// <param name="adresseKey">Adresse-Key für das neue Verzeichnis.</param>
        /// <param name="auftragKey">Auftrag-Key für das neue Verzeichnis.</param>
        /// <param name="kategorieID">Kategorie-CodexID für das neue Verzeichnis.</param>
        /// <param name="ordnerPfad">Ein möglicher Ordner-Pfad.</param>
        /// <returns>Die Verzeichnis-Dokument-Relation</returns>
        public static Dokument DokumentAblegen(string dokumentGUID, int firmenNr, string adresseKey, string auftragKey, string kategorieID, string ordnerPfad)
        {
            if (string.IsNullOrEmpty(dokumentGUID))
            {
                throw new ArgumentException("dokumentGUID leer.", "dokumentGUID");
            }

            // The firm must be non-zero here as well; address, order and folder path are optional.
            if (firmenNr == 0)
            {
                throw new ArgumentException("firmenNr ist 0.", "firmenNr");
            }

            if (string.IsNullOrEmpty(kategorieID))
            {
                throw new ArgumentException("kategorieID leer.", "kategorieID");
            }

            // Adds a further location for an existing document without copying its content.
            var hkUndUk = GetHauptUndUnterkategorieByCodexID(kategorieID);
            var hkGUID = hkUndUk.hk.HauptkategorieGUID;
            var ukGUID = hkUndUk.uk?.UnterkategorieGUID;

            // This overload takes no context and saves on its own, unlike the overload used inside
            // DokumentHinzufuegen.
            var vzdok = DokumentDA.PlaceDokument(dokumentGUID, firmenNr, adresseKey, auftragKey, hkGUID, ukGUID, ordnerPfad);

            // The returned Dokument describes the new relation, or is null when PlaceDokument
            // returns null.
            if (vzdok == null)
            {
                return null;
            }
            return CreateDokument(vzdok);
        }

        #endregion DokumentAblegen

        #region GetDokumentDokument

        /// <summary>
        /// Gibt den absoluten Pfad der Datei des Dokuments aus der Datenbankablage zurück.
        /// Falls es nicht vorhanden ist, wird die Datei angelegt.
        /// </summary>
        /// <param name="dokumentGUID">Die GUID des Dokuments.</param>
        /// <param name="edit">Wenn der Wert <see langword="true"/> ist, wird das Dokument geflaggt, falls es bereits existiert, als bearbeitet.</param>
        /// <param name="create">Erstellt die Datei im Temp-Verzeichnis, wenn sie vorher noch nicht zur Verfügung stand.</param>
        /// <returns>Der Dateipfad bzw der Pfad, wo die Datei abgelegt wird.</returns>
        private static string GetDokumentDateiIntern(string dokumentGUID, bool edit, bool create)
        {
            using (var db = new DokumentenmanagementEntities())
            {
                // An unknown GUID gives "" rather than an exception, so callers test for an empty
                // path.
                var dok = db.Dokumente.FirstOrDefault(d => d.DokumentGUID == dokumentGUID);

                if (dok == null)
                {
                    return "";
                }

                // The edit and create flags decide which file DokumentDA.Filename resolves; the
                // last argument is always true from this helper.
                return DokumentDA.Filename(dok, edit, create, true);
            }
        }

        public static string GetDokumentDatei(string dokumentGUID)
        {
            // Regular read path: edit false, create true.
            return GetDokumentDateiIntern(dokumentGUID, false, true);
        }

        public static string GetAusgecheckteDokumentDatei(string dokumentGUID)
        {
            // Check-out path: edit true, create false, so the location of the checked-out copy is
            // returned; DokumentEinchecken and DokumentZuruecksetzen then test that file
            // themselves.
            return GetDokumentDateiIntern(dokumentGUID, true, false);
        }

        #endregion

        #region GetDokumente
        /// <summary>
        /// Gibt die Dokumente mit den entsprechenden Filtern in der Datenbankdokumentenablage zurück.
        /// </summary>
        /// <param name="filter"></param>
        /// <param name="volltextEinlesen"></param>
        /// <returns></returns>
        public static List<Dokument> GetDokumente(DokumentSuchFilter filter, bool volltextEinlesen, bool ordnerPfadErmitteln)
        {
            #region Kategorie-GUIDs
            string ukGUID = null, hkGUID = null;

            // A category code is tried as a main category first, then as a sub category; at most
            // one of the two GUIDs is set.
            if (!string.IsNullOrEmpty(filter.KategorieCodexID))
            {
                using (var db = new DokumentenmanagementEntities())
                {
                    // A hit at the main level skips the sub category query entirely.
                    hkGUID = db.Hauptkategorien.FirstOrDefault(c => c.CodexID == filter.KategorieCodexID)?.HauptkategorieGUID;

                    if (string.IsNullOrEmpty(hkGUID))
                    {
                        ukGUID = db.Unterkategorien.FirstOrDefault(c => c.CodexID == filter.KategorieCodexID)?.UnterkategorieGUID;
                    }
                }
                // When the code matches neither level, both GUIDs become "" rather than null, so
                // the query receives empty GUIDs instead of the nulls used when no code is given.
                if (string.IsNullOrEmpty(hkGUID) && string.IsNullOrEmpty(ukGUID))
                {
                    hkGUID = "";
                    ukGUID = "";
                }
            }
            #endregion

            // All other filter fields are forwarded by name; volltextEinlesen controls whether the
            // full text is read with the rows.
            var dbdoks = DokumentDA.LoadDokumente(volltextEinlesen: volltextEinlesen,
                verzeichnisGUID: filter.VerzeichnisGUID,
                dokumentGUID: filter.DokumentGUID,
                firmenNr: filter.FirmenNr,
                adresseKey: filter.AdresseKey,
                auftragKey: filter.AuftragKey,
                hauptkategorieGUID: hkGUID,
                unterkategorieGUID: ukGUID,
                adressgruppeCodexID: filter.AdressgruppeCodexID,
                suchbegriff: filter.Suchbegriff,
                suchbegriffInVolltextSuchen: filter.SuchbegriffInVolltextSuchen,
                erstelltAmVon: filter.ErstelltAmVon,
                erstelltAmBis: filter.ErstelltAmBis,
                erstelltDurch: filter.ErstelltDurch,
                filename: filter.Filename,
                fileExtensions: filter.FileExtensions,
                filenameMitPfad: filter.FilenameMitPfad,
                bezeichnung: filter.Bezeichnung,
                schlagworte: filter.Schlagworte,
                volltext: filter.Volltext,
                inDBGespeichert: filter.InDBGespeichert,
                ordnerDatumVon: filter.OrdnerDatumVon,
                ordnerDatumBis: filter.OrdnerDatumBis,
                bearbStatus: filter.BearbStatus,
                datenQuelle: filter.DatenQuelle);

            // ordnerPfadErmitteln only affects the in-memory preparation in CreateDokumente, not
            // the query.
            return CreateDokumente(dbdoks, ordnerPfadErmitteln);
        }

        /// <summary>
        /// Gibt Dokumente mit der Bedingung zurück.
        /// </summary>
        /// <param name="sqlCond"></param>
        /// <param name="volltextEinlesen">Falls die AdressgruppeCodexID gefüllt wird, darf hier nicht True gesetzt werden.</param>
        /// <returns></returns>
        public static List<Dokument> GetDokumenteBySQL(string sqlCond, bool volltextEinlesen, bool ordnerPfadErmitteln, params object[] parameters)
        {
            // The SQL condition and its positional parameters go straight to
            // DokumentDA.LoadDokumenteBySQL, and the rows are then converted like GetDokumente
            // results.
            return CreateDokumente(DokumentDA.LoadDokumenteBySQL(sqlCond, volltextEinlesen, parameters), ordnerPfadErmitteln);
        }

        #endregion
        #region AdresseKeyVonAdresseAustauschen

        /// <summary>
        /// Tauscht die Adresse-Key von allen Verzeichnisse aus, die den Wert <paramref name="fromAdresseKey"/> besitzen.
        /// </summary>
        /// <param name="firmenNr"></param>
        /// <param name="fromAdresseKey"></param>
        /// <param name="toAdresseKey"></param>
        public static void AdresseKeyVonAdresseAustauschen(int firmenNr, string fromAdresseKey, string toAdresseKey)
        {
            // All three arguments are mandatory, which prevents a mass rewrite of directories with
            // an empty key.
            if (firmenNr == 0)
            {
                throw new ArgumentException("firmenNr darf nicht 0 sein.", "firmenNr");
            }

            if (string.IsNullOrEmpty(fromAdresseKey))
            {
                throw new ArgumentException("fromAdresseKey darf nicht leer sein.", "fromAdresseKey");
            }

            if (string.IsNullOrEmpty(toAdresseKey))
            {
                throw new ArgumentException("toAdresseKey darf nicht leer sein.", "toAdresseKey");
            }

            using (var db = new DokumentenmanagementEntities())
            {
                // Only directories with exactly this firm and address key change, including those
                // that also carry an order key.
                var verzs = db.Verzeichnisse.Where(c => c.FirmenNr == firmenNr && c.AdresseKey == fromAdresseKey);
                foreach (var verz in verzs)
                {
                    verz.AdresseKey = toAdresseKey;
                }
                // The tracked rows are edited in memory and written by one SaveChanges, so either
                // all matching directories change or none.
                db.SaveChanges();
            }
        }

        #endregion AdresseKeyVonAdresseAustauschen

        #region AdresseKeyVonAuftragAustauschen

        /// <summary>
        /// Tauscht die Adresse-Key von allen Verzeichnisse aus, die den Wert <paramref name="fromAdresseKey"/> und <paramref name="auftragKey"/> besitzen.
        /// </summary>
        /// <param name="firmenNr"></param>
        /// <param name="auftragKey"></param>
        /// <param name="fromAdresseKey"></param>
        /// <param name="toAdresseKey"></param>
        public static void AdresseKeyVonAuftragAustauschen(int firmenNr, string auftragKey, string fromAdresseKey, string toAdresseKey)
        {
            if (firmenNr == 0)
            {
                throw new ArgumentException("firmenNr darf nicht 0 sein.", "firmenNr");
            }

            if (string.IsNullOrEmpty(auftragKey))
            {
                throw new ArgumentException("auftragKey darf nicht leer sein.", "auftragKey");
            }

            if (string.IsNullOrEmpty(fromAdresseKey))
            {
                throw new ArgumentException("fromAdresseKey darf nicht leer sein.", "fromAdresseKey");
            }

            if (string.IsNullOrEmpty(toAdresseKey))
            {
                throw new ArgumentException("toAdresseKey darf nicht leer sein.", "toAdresseKey");
            }

            using (var db = new DokumentenmanagementEntities())
            {
                // Narrower than AdresseKeyVonAdresseAustauschen: the order key must match too, so
                // other directories of the same address keep their key.
                var verzs = db.Verzeichnisse.Where(c => c.FirmenNr == firmenNr && c.AuftragKey == auftragKey && c.AdresseKey == fromAdresseKey);
                foreach (var verz in verzs)
                {
                    verz.AdresseKey = toAdresseKey;
                }
                db.SaveChanges();
            }
        }

        #endregion AdresseKeyVonAuftragAustauschen

        #region DokumentDateiAustauschen

        /// <summary>
        /// Tauscht die Datei einer Dokumentendatei aus.
        /// </summary>
        /// <param name="dokumentGUID">Die GUID des Dokuments.</param>
        /// <param name="dateipfad">Der Pfad der neuen Datei.</param>
        /// <param name="dateiname">Ggf ein neuer Dateiname.</param>
        /// <param name="checkoutStatusPruefen">Wenn der Wert <see langword="true"/> ist, wird der Checkout-Status des Dokuments geprüft.</param>
        /// <param name="geaendertDurch">Name des Benutzer, der das Dokument geändert hat. Wird dieser Wert nicht gesetzt, wird die Property <see cref="AngemeldeterUser"/> als Benutzername verwendet.</param>
        /// <param name="geaendertAm">(optional) Datum der letzten Änderung.</param>
        public static void DokumentDateiAustauschen(string dokumentGUID, string dateipfad, string dateiname = "", bool checkoutStatusPruefen = true, string geaendertDurch = "", DateTime? geaendertAm = null)
        {
            // All argument and file checks come before any database access.
            if (string.IsNullOrEmpty(dokumentGUID))
            {
                throw new ArgumentException("dokumentGUID darf nicht leer sein.", "dokumentGUID");
            }

            if (string.IsNullOrEmpty(dateipfad))
            {
                throw new ArgumentException("dateipfad darf nicht leer sein.", "dateipfad");
            }

            // The source file must exist before the database is touched.
            if (!File.Exists(dateipfad))
            {
                throw new FileNotFoundException("Datei nicht gefunden.", dateipfad);
            }

            // Same extension rule as DokumentHinzufuegen: a case-insensitive comparison that is
            // skipped when dateiname is empty or dateipfad has no extension.
            if (!string.IsNullOrEmpty(dateiname) && !string.IsNullOrEmpty(Path.GetExtension(dateipfad)) && !string.Equals(Path.GetExtension(dateiname), Path.GetExtension(dateipfad), StringComparison.OrdinalIgnoreCase))
            {
                throw new ArgumentException("dateiname muss die gleiche Dateinamenerweiterung wie dateipfad haben (" + Path.GetExtension(dateipfad) + ").", "dateiname");
            }

            if (string.IsNullOrEmpty(dateiname))
            {
                // With no new name, the file name of the replacement file becomes the document's
                // name, replacing the stored one.
                dateiname = Path.GetFileName(dateipfad);
            }

            Dokumentenmanagement.DB.Dokumente dok = null;

            using (var db = new DokumentenmanagementEntities())
            {
                // An unknown GUID throws here, unlike DokumentDatenAktualisieren, which returns
                // false.
                dok = db.Dokumente.FirstOrDefault(c => c.DokumentGUID == dokumentGUID);

                if (dok == null)
                {
                    throw new Exception("Das Dokument mit der GUID " + dokumentGUID + " wurde nicht in der Datenbank gefunden.");
                }

                // With checkoutStatusPruefen, a check-out by anyone, including the current user,
                // blocks the replacement.
                if (checkoutStatusPruefen == true)
                {
                    var chk = db.DokumentCheckout.FirstOrDefault(c => c.DokumentGUID == dokumentGUID);

                    if (chk != null)
                    {
                        // The message reads AusgechecktAm.Value, so the check-out record needs a
                        // time for this message to be built.
                        throw new Exception("Das Dokument wurde durch den Benutzer " + chk.AusgechecktDurch + " am Rechner " + chk.Computer + " am " + chk.AusgechecktAm.Value.ToString("dd.MM.yyyy") + " um " + chk.AusgechecktAm.Value.ToString("HH:mm") + " Uhr im Programm " + chk.Programm + " zum Bearbeiten ausgecheckt.");
                    }
                }
            }

            // An empty geaendertDurch falls back to the logged-in user, just as null does.
            if (string.IsNullOrEmpty(geaendertDurch))
            {
                geaendertDurch = AngemeldeterUser;
            }

            // The entity was loaded by a context that is already disposed; the SaveDokument
            // overload used here takes no context.
            dok.Filename = dateiname;

            // The text-only flag comes from the document itself, whereas DokumentHinzufuegen uses
            // the category's NurTextErlaubt; a null geaendertAm is passed through.
            DokumentDA.SaveDokument(dok, geaendertDurch, dok.IstNurTextDokument, OCRTextErkennung, dateipfad, geaendertAm);
        }
            #endregion DokumentDateiAustauschen

            #region DokumenteVonAdresseKopieren

            /// <summary>
            /// Kopiert die Dokumente von einer Adresse zu einer anderen Adresse.
            /// </summary>
            /// <param name="firmenNr"></param>
            /// <param name="fromAdresseKey"></param>
            /// <param name="toAdresseKey"></param>
        public static void DokumenteVonAdresseKopieren(int firmenNr, string fromAdresseKey, string toAdresseKey)
        {
            // All three arguments are mandatory; copying onto the same key as the source is not
            // checked.
            if (firmenNr == 0)
            {
                throw new ArgumentException("firmenNr darf nicht 0 sein.", "firmenNr");
            }

            if (string.IsNullOrEmpty(fromAdresseKey))
            {
                throw new ArgumentException("fromAdresseKey darf nicht leer sein.", "fromAdresseKey");
            }

            if (string.IsNullOrEmpty(toAdresseKey))
            {
                throw new ArgumentException("toAdresseKey darf nicht leer sein.", "toAdresseKey");
            }

            using (var db = new DokumentenmanagementEntities())
            {
                // auftragKey is passed as "" here, while DokumenteVonAdresseLoeschen passes no
                // order key at all.
                var alleVerzDoks = DokumentDA.LoadDokumente(volltextEinlesen: true, firmenNr: firmenNr, adresseKey: fromAdresseKey, auftragKey: "");

                // DokumentDA.VerzeichnisStrukturEinlesen receives the loaded relations and
                // fromAdresseKey before grouping; the Verzeichnis fields read below come from
                // these relations.
                DokumentDA.VerzeichnisStrukturEinlesen(alleVerzDoks, fromAdresseKey);

                // Relations are grouped per document, so each document is copied only once. A
                // document in three directories becomes one new document with three relations
                // under toAdresseKey.
                foreach (var docGrp in alleVerzDoks.GroupBy(c => c.DokumentGUID))
                {
                    var veryDoc = docGrp.First();

                    // The first location produces the copy; it is placed without an order key, and
                    // category and folder path are taken from the source directory.
                    var newVerzDoc = DokumentDA.CopyDokument(db, veryDoc.DokumentGUID, firmenNr, toAdresseKey, null,
                        veryDoc.Verzeichnis.HauptkategorieGUID, veryDoc.Verzeichnis.UnterkategorieGUID, veryDoc.Verzeichnis.OrdnerPfad);

                    // Further locations of the same source document become extra placements of the
                    // new copy rather than further copies.
                    foreach (var otherLocationVerzDoc in docGrp.Skip(1)) // die Verzeichnis-Dokument-relationen
                    {
                        DokumentDA.PlaceDokument(db, newVerzDoc.DokumentGUID, firmenNr, toAdresseKey, null,
                        otherLocationVerzDoc.Verzeichnis.HauptkategorieGUID, otherLocationVerzDoc.Verzeichnis.UnterkategorieGUID, otherLocationVerzDoc.Verzeichnis.OrdnerPfad);
                    }
                }
                // The copies and placements made through the shared context are committed
                // together.
                db.SaveChanges();
            }
        }

        #endregion DokumenteVonAdresseKopieren

        #region DokumenteVonAdresseLoeschen

        /// <summary>
        /// Löscht die Dokumente von einer Adresse.
        /// </summary>
        /// <param name="firmenNr"></param>
        /// <param name="adresseKey"></param>
        public static void DokumenteVonAdresseLoeschen(int firmenNr, string adresseKey)
        {
            if (firmenNr == 0)
            {
                throw new ArgumentException("firmenNr darf nicht 0 sein.", "firmenNr");
            }

            if (string.IsNullOrEmpty(adresseKey))
            {
                throw new ArgumentException("adresseKey darf nicht leer sein.", "adresseKey");
            }

            using (var db = new DokumentenmanagementEntities())
            {
                // Every relation under this firm and address is removed, whatever its order key.
                foreach (var veryDoc in DokumentDA.LoadDokumente(volltextEinlesen: false, firmenNr: firmenNr, adresseKey: adresseKey))
                {
                    // DeleteDokumentAt works on the shared context, so the deletions are committed
                    // together below.
                    DokumentDA.DeleteDokumentAt(db, veryDoc.DokumentGUID, veryDoc.VerzeichnisGUID);
                }
                db.SaveChanges();
            }
        }

        #endregion DokumenteVonAdresseLoeschen

        #region DokumenteVonAuftragKopieren

        /// <summary>
        /// Kopiert die Dokumente von einem Auftrag zu einem anderen.
        /// </summary>
        /// <param name="firmenNr"></param>
        /// <param name="fromAuftragKey"></param>
        /// <param name="toAuftragKey"></param>
        public static void DokumenteVonAuftragKopieren(int firmenNr, string fromAuftragKey, string toAuftragKey)
        {
            if (firmenNr == 0)
            {
                throw new ArgumentException("firmenNr darf nicht 0 sein.", "firmenNr");
            }

            if (string.IsNullOrEmpty(fromAuftragKey))
            {
                throw new ArgumentException("fromAuftragKey darf nicht leer sein.", "fromAuftragKey");
            }

            if (string.IsNullOrEmpty(toAuftragKey))
            {
                throw new ArgumentException("toAuftragKey darf nicht leer sein.", "toAuftragKey");
            }

            using (var db = new DokumentenmanagementEntities())
            {
                var alleVerzDoks = DokumentDA.LoadDokumente(volltextEinlesen: true, firmenNr: firmenNr, auftragKey: fromAuftragKey);

                // Same grouping as in DokumenteVonAdresseKopieren: one copy per document, with
                // further locations placed as relations of that copy.
                foreach (var docGrp in alleVerzDoks.GroupBy(c => c.DokumentGUID))
                {
                    var veryDoc = docGrp.First();

                    // Each copy keeps the address key of its source directory and receives
                    // toAuftragKey.
                    var newVerzDoc = DokumentDA.CopyDokument(db, veryDoc.DokumentGUID, firmenNr, veryDoc.Verzeichnis.AdresseKey, toAuftragKey,
                        veryDoc.Verzeichnis.HauptkategorieGUID, veryDoc.Verzeichnis.UnterkategorieGUID, veryDoc.Verzeichnis.OrdnerPfad);

                    foreach (var otherLocationVerzDoc in docGrp.Skip(1)) // die Verzeichnis-Dokument-relationen
                    {
                        // Extra locations keep their own address keys, so a document filed under
                        // several addresses of the order is placed under the same addresses of the
                        // new order.
                        DokumentDA.PlaceDokument(db, newVerzDoc.DokumentGUID, firmenNr, otherLocationVerzDoc.Verzeichnis.AdresseKey, toAuftragKey,
                        otherLocationVerzDoc.Verzeichnis.HauptkategorieGUID, otherLocationVerzDoc.Verzeichnis.UnterkategorieGUID, otherLocationVerzDoc.Verzeichnis.OrdnerPfad);
                    }
                }
                db.SaveChanges();
            }
        }

        #endregion DokumenteVonAuftragKopieren

        #region DokumenteVonAuftragLoeschen

        /// <summary>
        /// Löscht die Dokumente von einem Auftrag.
        /// </summary>
        /// <param name="firmenNr"></param>
        /// <param name="auftragKey"></param>
        /// <param name="adresseKey">Die Standard-Adresse, die nach dem Löschen des Auftrags als Dokument-Verzeichnis hinterlegt bleibt.</param>
        public static void DokumenteVonAuftragLoeschen(int firmenNr, string auftragKey, string adresseKey)
        {
            if (firmenNr == 0)
            {
                throw new ArgumentException("firmenNr darf nicht 0 sein.", "firmenNr");
            }

            if (string.IsNullOrEmpty(auftragKey))
            {
                throw new ArgumentException("auftragKey darf nicht leer sein.", "auftragKey");
            }

            if (string.IsNullOrEmpty(adresseKey))
            {
                throw new ArgumentException("adresseKey darf nicht leer sein.", "adresseKey");
            }

            using (var db = new DokumentenmanagementEntities())
            {
                // Each relation of the order is processed; the order relation itself is always
                // deleted at the end of the iteration.
                foreach (var veryDoc in DokumentDA.LoadDokumente(volltextEinlesen: false, firmenNr: firmenNr, auftragKey: auftragKey))
                {
                    // A document at an address other than adresseKey is re-placed at that same
                    // address without an order, so it stays reachable there. With adresseKey
                    // "K1234567", a relation at "L42" gets a new order-free relation at "L42", and
                    // a relation at "K1234567" is only deleted.
                    if (veryDoc.Verzeichnis.AdresseKey != adresseKey)
                    {
                        // The new relation copies category and folder path from the relation being
                        // removed.
                        DokumentDA.PlaceDokument(db, veryDoc.DokumentGUID, firmenNr, veryDoc.Verzeichnis.AdresseKey, null,
                            veryDoc.Verzeichnis.HauptkategorieGUID, veryDoc.Verzeichnis.UnterkategorieGUID, veryDoc.Verzeichnis.OrdnerPfad);
                    }

                    // Deletion runs after the re-placement within the same context, and
                    // SaveChanges then commits both together.
                    DokumentDA.DeleteDokumentAt(db, veryDoc.DokumentGUID, veryDoc.VerzeichnisGUID);
                }
                db.SaveChanges();
            }
        }

        #endregion DokumenteVonAuftragLoeschen

        #region Mitarbeiter

        /// <summary>
        /// Gibt die GUIDs alle Personal-Verzeichnisse unter denen das Dokument geführt wird (sollte eigentlich immer nur eins sein).
        /// </summary>
        /// <param name="dokumentGUID"></param>
        /// <returns></returns>
        public static List<string> GetMitarbeiterGUIDsByDokumentGUID(string dokumentGUID)
        {
            return DokumentDA.GetMitarbeiterGUIDsByDokumentGUID(dokumentGUID);
        }

        /// <summary>
        /// Gibt die GUIDs aller Dokumente die bei einem Mitarbeiter liegen.
        /// </summary>
        /// <param name="mitarbeiterGUID"></param>
        /// <returns></returns>
        public static List<string> GetDokumentGUIDsByMitarbeiterGUID(string mitarbeiterGUID)
        {
            return DokumentDA.GetDokumentGUIDsByMitarbeiterGUID(mitarbeiterGUID);
        }

        #endregion Mitarbeiter

        #endregion Dokument öffentlich

        #region Verzeichnis öffentlich

        #region Verzeichnis

        /// <summary>
        /// Directory view; KategorieCodexID is derived as in CreateDokument, sub category first,
        /// then main category, then "".
        /// </summary>
        public class Verzeichnis
        {
            public string VerzeichnisGUID { get; set; }
            public int FirmenNr { get; set; }
            public string AdresseKey { get; set; }
            public string AuftragKey { get; set; }
            public string KategorieCodexID { get; set; }
            public string ElternVerzeichnisGUID { get; set; }
            public string OrdnerBezeichnung { get; set; }
            public string OrdnerPfad { get; set; }
        }

        /// <summary>
        /// Unlike CreateDokument, this checks the category navigations for null itself, so an
        /// entity without categories yields KategorieCodexID "".
        /// </summary>
        public static Verzeichnis CreateVerzeichnis(Dokumentenmanagement.DB.Verzeichnisse verz)
        {
            if (verz == null)
            {
                throw new ArgumentNullException("verz");
            }

            return new Verzeichnis
            {
                VerzeichnisGUID = verz.VerzeichnisGUID,
                FirmenNr = verz.FirmenNr,
                AdresseKey = verz.AdresseKey,
                AuftragKey = verz.AuftragKey,
                ElternVerzeichnisGUID = verz.ElternVerzeichnisGUID,
                OrdnerBezeichnung = verz.OrdnerBezeichnung,
                OrdnerPfad = verz.OrdnerPfad,
                KategorieCodexID = (verz.Unterkategorie != null && !string.IsNullOrEmpty(verz.Unterkategorie.CodexID)) ? verz.Unterkategorie.CodexID 
                                    : (verz.Hauptkategorie != null && !string.IsNullOrEmpty(verz.Hauptkategorie.CodexID)) ? verz.Hauptkategorie.CodexID 
                                    : ""
            };
        }

        /// <summary>
        /// Same preparation as CreateDokumente, but only the category navigations of the passed
        /// entities are overwritten.
        /// </summary>
        public static List<Verzeichnis> CreateVerzeichnisse(IEnumerable<Dokumentenmanagement.DB.Verzeichnisse> verzs)
        {
            List<Dokumentenmanagement.DB.Hauptkategorien> hauptkategorien;
            List<Dokumentenmanagement.DB.Unterkategorien> unterkategorien;

            using (var db = new DokumentenmanagementEntities())
            {
                hauptkategorien = db.Hauptkategorien.ToList();
                unterkategorien = db.Unterkategorien.ToList();
            }

            foreach (var verz  in verzs)
            {
                // An empty GUID skips the lookup, and an unknown GUID falls back to an empty
                // entity just the same.
                var hk = string.IsNullOrEmpty(verz.HauptkategorieGUID) ? null : hauptkategorien.FirstOrDefault(c => c.HauptkategorieGUID == verz.HauptkategorieGUID);
                verz.Hauptkategorie = hk ?? new Dokumentenmanagement.DB.Hauptkategorien();
                var uk = string.IsNullOrEmpty(verz.UnterkategorieGUID) ? null : unterkategorien.FirstOrDefault(c => c.UnterkategorieGUID == verz.UnterkategorieGUID);
                verz.Unterkategorie = uk ?? new Dokumentenmanagement.DB.Unterkategorien();
            }

            var result = new List<Verzeichnis>();
            foreach (var verz in verzs)
            {
                // The result keeps the order of the input directories.
                result.Add(CreateVerzeichnis(verz));
            }

            return result;
        }
        #endregion

        /// <summary>
        /// Filter for GetVerzeichnisse; KategorieCodexID is resolved there and the rest is passed
        /// by name to VerzeichnisDA.
        /// </summary>
        public class VerzeichnisSuchFilter
        {
            public string VerzeichnisGUID { get; set; }
            public int? FirmenNr { get; set; }
            public string AdresseKey { get; set; }
            public string AuftragKey { get; set; }
            public string KategorieCodexID { get; set; }
            public string ElternVerzeichnisGUID { get; set; }
            public string OrdnerBezeichnung { get; set; }
            public bool? IstOrdner { get; set; }
            public bool? ElternVerzeichnisIstOrdner { get; set; }
        }

        #region GetVerzeichnisse

        /// <summary>
        /// Gibt die Verzeichnisse mit dem entsprechenden Filtern aus der Datenbank zurück.
        /// </summary>
        /// <param name="filter"></param>
        /// <returns></returns>
        public static List<Verzeichnis> GetVerzeichnisse(VerzeichnisSuchFilter filter)
        {
            #region Kategorie-GUIDs
            string ukGUID = null, hkGUID = null;

            // Category code resolution matches GetDokumente: main level first, then sub level.
            if (!string.IsNullOrEmpty(filter.KategorieCodexID))
            {
                using (var db = new DokumentenmanagementEntities())
                {
                    hkGUID = db.Hauptkategorien.FirstOrDefault(c => c.CodexID == filter.KategorieCodexID)?.HauptkategorieGUID;

                    if (string.IsNullOrEmpty(hkGUID))
                    {
                        ukGUID = db.Unterkategorien.FirstOrDefault(c => c.CodexID == filter.KategorieCodexID)?.UnterkategorieGUID;
                    }
                }
                // An unknown code gives "" for both GUIDs instead of null.
                if (string.IsNullOrEmpty(hkGUID) && string.IsNullOrEmpty(ukGUID))
                {
                    hkGUID = "";
                    ukGUID = "";
                }
            }
            #endregion

            // The query result goes through CreateVerzeichnisse, which attaches the categories in
            // memory.
            var dbverz = VerzeichnisDA.LoadVerzeichnisse(
                firmenNr: filter.FirmenNr,
                verzeichnisGUID: filter.VerzeichnisGUID,
                adresseKey: filter.AdresseKey,
                auftragKey: filter.AuftragKey,
                hauptkategorieGUID: hkGUID,
                unterkategorieGUID: ukGUID,
                elternVerzeichnisGUID: filter.ElternVerzeichnisGUID,
                ordnerBezeichnung: filter.OrdnerBezeichnung,
                istOrdner: filter.IstOrdner,
                elternVerzeichnisIstOrdner: filter.ElternVerzeichnisIstOrdner);

            return CreateVerzeichnisse(dbverz);
        }
        #endregion GetVerzeichnisse

        #endregion Verzeichnis öffentlich

        #region Geraete

        /// <summary>
        /// Device view with the two fields copied from the database row by Mapper.Map.
        /// </summary>
        public class Geraet
        {
            public string Bezeichnung { get; set; }
            public string CodexID { get; set; }
        }

        #region GeraetHinzufuegenOderAktualisieren

        /// <summary>
        /// Fügt dem Gerät ein Gerät hinzu oder aktualisiert es falls die Codex-ID bereits vorhanden ist.
        /// </summary>
        /// <param name="geraetCodexID">Die Codex-ID des Geräts.</param>
        /// <param name="bezeichnung">Die Bezeichnung des Geräts.</param>
        /// <returns><see langword="True"/> falls das Gerät angelegt wurde und <see langword="false"/> falls es nur aktualisiert wurde.</returns>
        public static bool GeraetHinzufuegenOderAktualisieren(string geraetCodexID, string bezeichnung)
        {
            // Upsert keyed by CodexID; the return value tells insert (true) from update (false).
            bool neu = false;
            using (var db = new DokumentenmanagementEntities())
            {
                // A null or unknown code takes the insert path, and the code is stored as given.
                var geraet = db.Geraete.FirstOrDefault(c => c.CodexID == geraetCodexID);

                if (geraet == null)
                {
                    geraet = new Geraete
                    {
                        GeraetGUID = Guid.NewGuid().ToString(),
                        CodexID = geraetCodexID,
                        Bezeichnung = bezeichnung
                    };
                    db.Geraete.Add(geraet);
                    neu = true;
                }
                else
                {
                    // Only Bezeichnung changes on an existing device; its GUID and its document
                    // links stay.
                    geraet.Bezeichnung = bezeichnung;
                }
                db.SaveChanges();
            }
            return neu;
        }
        #endregion GeraetHinzufuegenOderAktualisieren

        #region GeraetEntfernen

        /// <summary>
        /// Entfernt ein Gerät.
        /// </summary>
        /// <param name="geraetCodexID">Die Codex-ID des Geräts.</param>
        /// <returns><see langword="True"/> falls das Gerät entfernt wurde, <see langword="false"/> falls es nicht in der Datenbank existierte.</returns>
        public static bool GeraetEntfernen(string geraetCodexID)
        {
            using (var db = new DokumentenmanagementEntities())
            {
                var geraet = db.Geraete.FirstOrDefault(c => c.CodexID == geraetCodexID);

                if (geraet != null)
                {
                    // Document links are removed before the device, and both removals are
                    // committed by the same SaveChanges.
                    var geraetDoks = db.GeraeteDokumente.Where(c => c.GeraetGUID == geraet.GeraetGUID).ToList();

                    db.GeraeteDokumente.RemoveRange(geraetDoks);

                    // false is returned without saving when no device has the code.
                    db.Geraete.Remove(geraet);
                    db.SaveChanges();
                    return true;
                }
                return false;
            }
        }

        #endregion GeraetEntfernen

        #region GetAlleGeraete

        public static List<Geraet> GetAlleGeraete()
        {

            using (var db = new DokumentenmanagementEntities())
            {
                var result = new List<Geraet>();
                // Each row is mapped while the context is still open; sorting by Bezeichnung
                // happens afterwards in memory.
                foreach (var g in db.Geraete)
                {
                    var geraet = new Geraet();
                    // Mapper.Map copies public instance properties with DeclaredOnly set into the
                    // plain Geraet.
                    Mapper.Map(g, geraet, System.Reflection.BindingFlags.DeclaredOnly | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public);
                    result.Add(geraet);
                }

                return result.OrderBy(c => c.Bezeichnung).ToList();
            }
        }

        #endregion GetAlleGeraete

        #endregion Geraete

        #region Benutzeroberfläche

        #region Ansicht

        /// <summary>
        /// Static display switches; each starts false until a host sets it, and none is read by the
        /// methods of this class.
        /// </summary>
        public static bool HideKopfzeile { get; set; }

        public static bool HideDokumente { get; set; }

        public static bool HideVorlagen { get; set; }

        public static bool HideGeraete { get; set; }

        public static bool HideKategorieBearbeitung { get; set; }

        public static bool HideDokumenteLoeschen { get; set; }

        public static bool HideOrdnerBearbeitung { get; set; }

        public static bool HideAdresse { get; set; }

        public static bool HideAuftraege { get; set; }

        public static bool HideAdressSuche { get; set; }

        public static bool HideAuftragsSuche { get; set; }

        public static bool HideAlleAuftraegeElement { get; set; }

        /// <summary>
        /// The Disable switches below also default to false and are only held here.
        /// </summary>
        public static bool DisableAuftragSelektierung { get; set; }

        public static bool DisableDateiformatFilterBearbeitung { get; set; }


        public static bool DisableDokumentBearbeitung { get; set; }

        /// <summary>
        /// Url der DokuAppWebService (https://xyz:1002/DokuAppWebService/)
        /// </summary>
        public static string DokuAppWebServiceBaseUrl { get; set; }

        /// <summary>
        /// Url des Online-Unterschriftenservers (https://xyz:1002/OnlineUnterschriftWebService/)
        /// </summary>
        public static string OnlineUnterschriftWebServiceBaseUrl { get; set; }


        #endregion Ansicht

        #endregion Benutzeroberfläche

        #region Codex

        #region DokumentAuschecken

        /// <summary>
        /// holt das Dokument aus der Datenbankablage und schreibt es unter dem Auscheckordner raus und blockiert es für andere Benutzer.
        /// </summary>
        /// <param name="dokumentGUID"></param>
        /// <param name="programm">Der Name des Programmes, um das Dokument auszuchecken.</param>
        public static bool DokumentAuschecken(string dokumentGUID, string programm, out string error)
        {
            error = "";

            // A null user throws instead of returning false, because every comparison and record
            // below depends on the user name.
            if (AngemeldeterUser == null)
            {
                throw new InvalidOperationException("CodexSSt.AngemeldeterUser == null");
            }

            using (var db = new DokumentenmanagementEntities())
            {
                // An existing record decides the outcome. A check-out by another user refuses, and
                // the same user on this machine refuses as already done. The same user on another
                // machine is asked, and on OK takes the record over.
                var chk = db.DokumentCheckout.FirstOrDefault(c => c.DokumentGUID == dokumentGUID);

                if (chk != null)
                {
                    // The user comparison is an exact string match.
                    if (chk.AusgechecktDurch != AngemeldeterUser)
                    {
                        error = "Das Dokument wurde bereits durch den Benutzer " + chk.AusgechecktDurch +
                                " am Rechner " + chk.Computer +
                                " am " + chk.AusgechecktAm.Value.ToString("dd.MM.yyyy") +
                                " um " + chk.AusgechecktAm.Value.ToString("HH:mm") + " Uhr im Programm " +
                                chk.Programm + " ausgecheckt.";
                        return false;
                    }
                    else if (chk.Computer == Environment.MachineName)
                    {
                        // A repeated check-out on the same machine is an error rather than a
                        // no-op, so callers have to check the returned flag.
                        error = "Sie haben das Dokument bereits am " +
                                chk.AusgechecktAm.Value.ToString("dd.MM.yyyy") +
                                " um " + chk.AusgechecktAm.Value.ToString("HH:mm") + " Uhr im Programm " +
                                chk.Programm + " ausgecheckt.";
                        return false;
                    }
                    else
                    {
                        // The dialog text warns that taking over discards the changes made on the
                        // other machine.
                        var msg = "Sie haben das Dokument bereits am Rechner " + chk.Computer +
                            " am " + chk.AusgechecktAm.Value.ToString("dd.MM.yyyy") +
                            " um " + chk.AusgechecktAm.Value.ToString("HH:mm") + " Uhr im Programm " +
                            chk.Programm + " ausgecheckt." + Environment.NewLine + Environment.NewLine +
                            "Möchten Sie dennoch das Dokument jetzt auschecken?" +
                            Environment.NewLine + Environment.NewLine +
                            "ACHTUNG: Die am Rechner " + chk.Computer + " vorgenommenen Änderungen am Dokument gehen hierdurch verloren!";

                        // Anything but OK, including the Cancel default, aborts and leaves the
                        // existing record unchanged.
                        if (Message.Instance.ShowMsg(msg, "Dokument auf anderem Rechner ausgecheckt", MsgButton.OKCancel, MsgImage.Question, MsgResult.Cancel) != MsgResult.OK)
                        {
                            return false;
                        }
                    }
                }
                else
                {
                    // A new record is only added to the context here; if a later check fails,
                    // SaveChanges is never called and nothing is stored.
                    chk = new Dokumentenmanagement.DB.DokumentCheckout();
                    db.DokumentCheckout.Add(chk);
                }

                // The document is checked after the check-out record, so a missing document also
                // ends without saving that record.
                var dok = db.Dokumente.FirstOrDefault(c => c.DokumentGUID == dokumentGUID);

                if (dok == null)
                {
                    error = "Das Dokument mit der GUID " + dokumentGUID + " wurde nicht in der Datenbank gefunden.";
                    return false;
                }

                // DokumentDA.Filename with edit and create set yields the check-out copy; if that
                // file does not exist afterwards, the check-out fails.
                if (!File.Exists(DokumentDA.Filename(dok, true, true, true)))
                {
                    error = "Die Dokument-Datei mit der GUID " + dokumentGUID + " wurde nicht gefunden.";
                    return false;
                }

                // The record is written with the current time, user, machine and program; on a
                // takeover this overwrites the other machine's entry.
                chk.AusgechecktAm = DateTime.Now;
                chk.AusgechecktDurch = AngemeldeterUser;
                chk.Computer = Environment.MachineName;
                chk.DokumentGUID = dokumentGUID;
                chk.Programm = programm;
                // One SaveChanges stores either the new record or the takeover.
                db.SaveChanges();
            }
            return true;
        }

        #endregion DokumentAuschecken 

        #region DokumentEinchecken

        /// <summary>
        /// checkt das Dokument wieder ein und macht die Datei im Auscheckordner wieder für die Datenbanldokumentenablage verfügbar.
        /// </summary>
        /// <param name="dokumentGUID"></param>
        public static bool DokumentEinchecken(string dokumentGUID, out string error)
        {
            // Every failure path below returns false with a message in error; only a null user
            // throws.
            error = "";
            if (AngemeldeterUser == null)
            {
                throw new InvalidOperationException("CodexSSt.AngemeldeterUser == null");
            }

            Dokumentenmanagement.DB.Dokumente dok;
            Dokumentenmanagement.DB.DokumentCheckout chk;
            string filename;
            string hash;

            {
                using (var db = new DokumentenmanagementEntities())
                {
                    // Checks run in order: document exists, check-out record exists and belongs to
                    // this user on this machine, local copy exists and is not locked, and its
                    // content has changed.
                    dok = db.Dokumente.FirstOrDefault(c => c.DokumentGUID == dokumentGUID);

                    if (dok == null)
                    {
                        error = "Das Dokument mit der GUID " + dokumentGUID + " wurde nicht in der Datenbank gefunden.";
                        return false;
                    }

                    // Only the same user on the same machine may check in; a missing record is
                    // also an error.
                    chk = db.DokumentCheckout.FirstOrDefault(c => c.DokumentGUID == dokumentGUID);

                    if (chk != null)
                    {
                        if (chk.AusgechecktDurch != AngemeldeterUser)
                        {
                            error = "Das Dokument wurde durch den Benutzer " + chk.AusgechecktDurch +
                                    " am Rechner " + chk.Computer +
                                    " am " + chk.AusgechecktAm.Value.ToString("dd.MM.yyyy") +
                                    " um " + chk.AusgechecktAm.Value.ToString("HH:mm") + " Uhr im Programm " +
                                    chk.Programm + " ausgecheckt.";
                            return false;
                        }
                        else if (chk.Computer != Environment.MachineName)
                        {
                            error = "Sie haben das Dokument am Rechner " + chk.Computer +
                                    " am " + chk.AusgechecktAm.Value.ToString("dd.MM.yyyy") +
                                    " um " + chk.AusgechecktAm.Value.ToString("HH:mm") + " Uhr im Programm " +
                                    chk.Programm + " ausgecheckt.";
                            return false;
                        }
                    }
                    else
                    {
                        // Checking in without a record is refused, so this method cannot be used
                        // to import an arbitrary file.
                        error = "Sie haben das Dokument nicht ausgecheckt.";

                        return false;
                    }

                    // GetAusgecheckteDokumentDatei opens its own context and only supplies the
                    // path of the checked-out copy.
                    filename = GetAusgecheckteDokumentDatei(dokumentGUID);

                    // If the local copy was deleted, the check-out stays in place and the caller
                    // gets the expected path in the message.
                    if (!File.Exists(filename))
                    {
                        error = "Datei im Auscheckordner nicht gefunden:" + Environment.NewLine + filename;
                        return false;
                    }

                    // A locked copy is rejected before hashing and saving.
                    if (FileHelper.IsFileLocked(filename))
                    {
                        error = "Das Dokument ist momentan zur Bearbeitung geöffnet." + Environment.NewLine + "Bitte schließen Sie das Dokument, bevor Sie es einchecken.";
                        return false;
                    }

                    // The stored version is fetched via GetDokumentDatei so both versions can be
                    // hashed; if that path does not exist, hashOrig is "" and the file counts as
                    // changed.
                    var origFilename = GetDokumentDatei(dokumentGUID);

                    string hashOrig = File.Exists(origFilename) ? Common.CS.Utils.FileHashCalculator.CalculateFileHash(origFilename) : "";
                    // Whole-file hashes are compared as strings; any byte difference counts as a
                    // change.
                    hash = Common.CS.Utils.FileHashCalculator.CalculateFileHash(filename);
                    if (!string.Equals(hashOrig, hash))
                    {
                        // The checked-out copy becomes the new stored file under the current user,
                        // with the document's own text-only flag and the static OCR setting.
                        DokumentDA.SaveDokument(dok, AngemeldeterUser, dok.IstNurTextDokument, OCRTextErkennung, filename);
                    }
                    else
                    {
                        // Unchanged content is refused and the document stays checked out;
                        // DokumentZuruecksetzen releases it without saving.
                        error = "Es wurden keine Änderungen am Dokument vorgenommen." + Environment.NewLine + Environment.NewLine + "Bitte setzen Sie das Dokument zurück, falls Sie es unverändert zur Bearbeitung durch andere Personen wieder freigeben möchten.";
                        return false;
                    }

                    // The check-out record is removed only after SaveDokument has returned; if
                    // saving throws, the document stays checked out.
                    db.DokumentCheckout.Remove(chk);
                    db.SaveChanges();
                    // A failure to delete the local copy is logged as a warning and does not undo
                    // the check-in.
                    try
                    {
                        File.Delete(filename);
                    }
                    catch (Exception ex)
                    {
                        // The exception text is included in the log entry, and the method still
                        // reports success.
                        DmsLogger.Instance.WriteEntry(string.Format("Das Dokument konnte im Auscheckordner nicht gelöscht werden.\n{0}", ex), TraceEventType.Warning);
                    }
                }
            }
            return true;
        }

        #endregion DokumentEinchecken 

        #region DokumentZuruecksetzen

        /// <summary>
        /// setzt die Kontrolldaten für das Dokument in der Datenbank zurück
        /// und löscht das Dokument im Auscheckordner  
        /// </summary>
        /// <param name="dokumentGUID"></param>
        public static bool DokumentZuruecksetzen(string dokumentGUID, out string error)
        {
            error = "";

            if (AngemeldeterUser == null)
            {
                throw new InvalidOperationException("CodexSSt.AngemeldeterUser == null");
            }

            using (var db = new DokumentenmanagementEntities())
            {
                // The query itself requires this user and this machine, so a check-out by anyone
                // else, or by the same user on another machine, is reported as not checked out
                // here.
                var chk = db.DokumentCheckout.FirstOrDefault(c => c.DokumentGUID == dokumentGUID && c.AusgechecktDurch == AngemeldeterUser && c.Computer == Environment.MachineName);

                // prüfen, ob der Benutzer das Dokument ausgecheckt hat
                if (chk == null)
                {
                    // Nothing is changed on this path; the record and any local copy stay as they
                    // are.
                    error = "Sie haben das Dokument auf diesem Rechner nicht ausgecheckt.";
                    return false;
                }

                string _dokDateiImAuscheckVerzeichnis = GetAusgecheckteDokumentDatei(dokumentGUID);
                // The lock test comes before the record is removed, so an open file leaves both
                // the record and the copy untouched.
                if (FileHelper.IsFileLocked(_dokDateiImAuscheckVerzeichnis))
                {
                    error = "Das Dokument ist momentan zur Bearbeitung geöffnet." + Environment.NewLine + "Bitte schließen Sie das Dokument, bevor Sie es zurücksetzen.";
                    return false;
                }

                // Auscheck-Status löschen
                db.DokumentCheckout.Remove(chk);
                // The record is committed before the file is deleted; a failed delete only logs,
                // leaving a local copy but no check-out.
                db.SaveChanges();

                // Dokument-Datei löschen
                try
                {
                    // A missing local copy is not an error; the reset still succeeds.
                    if (File.Exists(_dokDateiImAuscheckVerzeichnis))
                    {
                        File.Delete(_dokDateiImAuscheckVerzeichnis);
                    }
                }
                catch (Exception ex)
                {
                    // Logged as a warning, and the method still returns true.
                    DmsLogger.Instance.WriteEntry(string.Format("Das Dokument konnte im Auscheckordner nicht gelöscht werden.\n{0}", ex), TraceEventType.Warning);
                }

                return true;
            }
        }

        #endregion DokumentZuruecksetzen 

        #region DeleteDokumentCheckout

        /// <summary>
        /// löscht das Dokumentcheckout in der Datenbank für das Dokument
        /// </summary>
        /// <param name="dokumentGUID"></param>
        public static bool DeleteDokumentCheckout(string dokumentGUID)
        {
            using (var db = new DokumentenmanagementEntities())
            {
                // The record is removed without any user or machine check, and any checked-out
                // file is left alone; false means there was no record.
                var chk = db.DokumentCheckout.FirstOrDefault(c => c.DokumentGUID == dokumentGUID);
                if (chk == null)
                {
                    return false;
                }

                // Committed at once; nothing else is changed.
                db.DokumentCheckout.Remove(chk);
                db.SaveChanges();
            }
            return true;
        }

        #endregion DeleteDokumentCheckout

        #region DokumentCheckout

        /// <summary>
        /// Plain copy of a check-out record, filled by Mapper.Map from the database entity.
        /// </summary>
        public class DokumentCheckout
        {
            public string DokumentGUID { get; set; }
            public string AusgechecktDurch { get; set; }
            public DateTime? AusgechecktAm { get; set; }
            public string Computer { get; set; }
            public string Programm { get; set; }

        }

        #region GetDokumentCheckout

        /// <summary>
        /// Gibt den <see cref="DokumentCheckout"/>-Datensatz des Dokuments zurück.
        /// </summary>
        /// <param name="dokumentGUID"></param>
        /// <returns></returns>
        public static DokumentCheckout GetDokumentCheckout(string dokumentGUID)
        {
            // The entity is read in a short context, and the mapping happens after it is disposed.
            Dokumentenmanagement.DB.DokumentCheckout chk = null;
            using (var db = new DokumentenmanagementEntities())
            {
                chk = db.DokumentCheckout.FirstOrDefault(c => c.DokumentGUID == dokumentGUID);
            }

            // null means the document is not checked out.
            if (chk == null)
            {
                return null;
            }

            var result = new DokumentCheckout();
            // Public instance properties declared on the entity type are copied onto the plain
            // object.
            Mapper.Map(chk, result, System.Reflection.BindingFlags.DeclaredOnly | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public);
            return result;
        }
        #endregion GetDokumentCheckout

        #region GetAlleDokumentCheckouts

        /// <summary>
        /// Gibt alle ausgecheckten Dokumente zurück.
        /// </summary>
        /// <returns>Liste der <see cref="DokumentCheckout"/>.</returns>
        public static List<DokumentCheckout> GetAlleDokumentCheckouts()
        {
            var result = new List<DokumentCheckout>();

            using (var db = new DokumentenmanagementEntities())
            {
                foreach (var c in db.DokumentCheckout)
                {
                    // Each record is mapped while the context still enumerates the table.
                    var docChk = new DokumentCheckout();
                    Mapper.Map(c, docChk, System.Reflection.BindingFlags.DeclaredOnly | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public);
                    result.Add(docChk);
                }
            }
            // Sorted by user, then by check-out time; null times sort before set ones.
            return result.OrderBy(c => c.AusgechecktDurch).ThenBy(c => c.AusgechecktAm).ToList();
        }
        #endregion GetAlleDokumentCheckouts

        #endregion DokumentCheckout

        #region DokumentenDownloaden

        /// <summary>
        /// Liest und sichert die Dokumente vom Mobilgerät.
        /// </summary>
        public static async System.Threading.Tasks.Task<int> DokumenteDownloaden()
        {
            // Returns the count delivered by GetDokumenteFromDevice.LeseDokumente without further
            // processing.
            return await GetDokumenteFromDevice.LeseDokumente();
        }
        #endregion DokumenteDownloaden

        #region DokumentUploaden

        /// <summary>
        /// Kopiert das Dokument auf das Mobilgerät.
        /// </summary>
        /// <param name="firmenNr"></param>
        /// <param name="dokumentGUID"></param>
        /// <param name="geraeteID"></param>
        /// <param name="adresseKey"></param>
        /// <param name="auftragKey"></param>
        /// <param name="kategorieID"></param>
        /// <param name="ordnerPfad"></param>
        public static async System.Threading.Tasks.Task DokumentUploaden(int firmenNr, string dokumentGUID,
            string geraeteID, string adresseKey, string auftragKey, string kategorieID, string ordnerPfad)
        {
            // The category code is resolved through GetKategorie, main level first; an unknown
            // code throws ArgumentException.
            var kat = GetKategorie(kategorieID);

            if (kat == null)
            {
                throw new ArgumentException("Die Kategorie mit der ID " + kategorieID + " wurde nicht in der Datenbank gefunden.", "kategorieID");
            }

            Kategorie hk;
            Kategorie uk = null;

            // For a sub category, the parent is looked up by its ElternKategorieCodexID, so both
            // GUIDs can be sent to the device.
            if (kat.IstUnterkategorie)
            {
                hk = GetKategorie(kat.ElternKategorieCodexID);

                // A sub category without a resolvable parent throws instead of uploading without a
                // main category.
                if (hk == null)
                {
                    throw new ArgumentException("Zur Unterkategorie mit der ID " + kategorieID + " wurde keine Hauptkategorie in der Datenbank gefunden.", "kategorieID");
                }

                uk = kat;
            }
            else
            {
                hk = kat;
            }
            // For a main category ukGUID stays null.
            string hkGUID = hk.KategorieGUID;
            string ukGUID = (uk == null) ? null : uk.KategorieGUID;

            Dokumentenmanagement.DB.Dokumente dok;

            // The document entity is loaded and the context disposed before the asynchronous
            // hand-off, so no context is held across the await.
            using (var db = new DokumentenmanagementEntities())
            {
                dok = db.Dokumente.FirstOrDefault(c => c.DokumentGUID == dokumentGUID);

                if (dok == null)
                {
                    // An unknown document throws ArgumentException after the category checks have
                    // passed.
                    throw new ArgumentException("Das Dokument mit der GUID " + dokumentGUID + " wurde nicht in der Datenbank gefunden.", "dokumentGUID");
                }
            }

            // The first argument is always false from this method; adresseKey, auftragKey and
            // ordnerPfad are passed on unchecked.
            await PutDokumentToDevice.DokumentBereitstellen(false, firmenNr, dok, geraeteID, adresseKey, auftragKey, hkGUID, ukGUID, ordnerPfad);
        }

        #endregion DokumentUploaden

        #region UnterschriftenDokumentUploaden

        /// <summary>
        /// Prüft Bedingungen für den Upload-Versuch.
        /// </summary>
        /// <param name="dokumentGUID"></param>
        /// <param name="error">Fehlermeldung</param>
        /// <returns><see langword="true"/> wenn die Prüfung erfolgt, sonst <see langword="false"/> mit Fehlermeldung</returns>
        public static bool DokUploadBedPruefen(string dokumentGUID, out string error)
        {
            // Pre-checks for a signature upload, reported through error in this order: document
            // exists, stored name ends in .pdf, file exists, file is under the size limit.
            Dokumentenmanagement.DB.Dokumente dok;
            using (var db = new DokumentenmanagementEntities())
            {
                dok = db.Dokumente.FirstOrDefault(c => c.DokumentGUID == dokumentGUID);

                if (dok == null)
                {
                    // On this path the method returns before any file is resolved.
                    error = "Dokument nicht in Datenbank gefunden";
                    return false;
                }
            }
            // The file path is resolved with create set before the PDF test, so the file is
            // produced even when the check then fails on the extension.
            string dateimitPfad = DokumentDA.Filename(dok, false, true,true);

            // The extension is taken from the stored file name and compared case-insensitively, so
            // "Vertrag.PDF" passes.
            if (!string.Equals(Path.GetExtension(dok.Filename), ".pdf", StringComparison.OrdinalIgnoreCase))
            {
                error = "kein PDF-Dokument";
                return false;
            }
            // Existence is checked after resolving, so a path that could not be produced is
            // reported here.
            if (!File.Exists(dateimitPfad))
            {
                error = "Dokument-Datei nicht gefunden";
                return false;
            }
            // Integer division by 1048576 gives whole megabytes, so 10,485,759 bytes gives 9 and
            // passes while 10,485,760 bytes gives 10 and fails.
            if (new FileInfo(dateimitPfad).Length / 1048576 >= 10)//In MB
            {
                error = string.Format("Dokument-Datei größer als {0} MB", 10);
                return false;
            }

            // error is set to "" only on success; every failure path sets its own message.
            error = "";
            return true;
        }

        /// <summary>
        /// Kopiert das Dokument auf den Unterschriftenserver.
        /// </summary>
        /// <param name="dokumentGUID"></param>
        /// <param name="kannUnterschriebenWerdenBis"></param>
        /// <param name="firmenNr"></param>
        /// <param name="adresseKey"></param>
        /// <param name="auftragKey"></param>
        /// <param name="kategorieID"></param>
        /// <param name="ordnerPfad"></param>
        /// <returns></returns>
        public static async System.Threading.Tasks.Task<string> UnterschriftenDokumentUploaden(string dokumentGUID, DateTime kannUnterschriebenWerdenBis,
            int firmenNr, string adresseKey, string auftragKey, string kategorieID, string ordnerPfad)
        {
            // Category and document are resolved exactly as in DokumentUploaden; an unknown
            // category, a missing parent or an unknown document throws ArgumentException.
            var kat = GetKategorie(kategorieID);

            if (kat == null)
            {
                throw new ArgumentException("Die Kategorie mit der ID " + kategorieID + " wurde nicht in der Datenbank gefunden.", "kategorieID");
            }

            Kategorie hk;
            Kategorie uk = null;

            // A sub category sends its own GUID plus its parent's; a main category sends a null
            // sub category GUID.
            if (kat.IstUnterkategorie)
            {
                hk = GetKategorie(kat.ElternKategorieCodexID);

                if (hk == null)
                {
                    throw new ArgumentException("Zur Unterkategorie mit der ID " + kategorieID + " wurde keine Hauptkategorie in der Datenbank gefunden.", "kategorieID");
                }

                uk = kat;
            }
            else
            {
                hk = kat;
            }
            string hkGUID = hk.KategorieGUID;
            string ukGUID = (uk == null) ? null : uk.KategorieGUID;

            Dokumentenmanagement.DB.Dokumente dok;

            using (var db = new DokumentenmanagementEntities())
            {
                // The document is loaded in a short context that is disposed before the await.
                dok = db.Dokumente.FirstOrDefault(c => c.DokumentGUID == dokumentGUID);

                if (dok == null)
                {
                    throw new ArgumentException("Das Dokument mit der GUID " + dokumentGUID + " wurde nicht in der Datenbank gefunden.", "dokumentGUID");
                }
            }

            // The signature service is located from the static
            // OnlineUnterschriftWebServiceBaseUrl, so that property has to be set before
            // uploading.
            var onlineUnterschriftWebService = OnlineUnterschriftWebServiceLocator.GetWebService(CodexSSt.OnlineUnterschriftWebServiceBaseUrl);

            // The string returned by the service is passed through unchanged.
            return await onlineUnterschriftWebService.UploadForSignatureAsync(dok, kannUnterschriebenWerdenBis, firmenNr, adresseKey, auftragKey, hkGUID, ukGUID, ordnerPfad);
        }

        #endregion

        #region CodexAppPro

        /// <summary>
        /// lädt das Dokument pro Mitarbeiter zu CodexAppPro hoch.
        /// </summary>
        /// <param name="dokumentGUID">Die GUID des Dokuments.</param>
        /// <param name="mitarbeiterGUIDs">Die GUIDs der Mitarbeiter - ein Mitarbeiter kann mehrfach angegeben werden, um für mehrere Benutzer (Geräte) das Dokument bereitzustellen.</param>
        /// <param name="error"></param>
        public static bool DokumentUploadenZuCodexAppPro(string dokumentGUID, IEnumerable<string> mitarbeiterGUIDs, out string error)
        {
            // Each CodexAppPro method delegates to DokumentDA and returns its success flag, with
            // error filled there.
            return DokumentDA.UploadDokToCodexAppPro(dokumentGUID, mitarbeiterGUIDs, out error);
        }

        /// <summary>
        /// Lädt das Dokument zu CodexAppPro hoch, jedoch per "für alle Mitarbeiter bereitgestellt"-Flag.
        /// </summary>
        /// <param name="dokumentGUID"></param>
        /// <param name="error"></param>
        /// <returns></returns>
        public static bool DokumentUploadenZuCodexAppProFuerAlle(string dokumentGUID, out string error)
        {
            // Same delegation for the variant that provides the document to all employees.
            return DokumentDA.UploadDokToCodexAppProForAll(dokumentGUID, out error);
        }

        /// <summary>
        /// entfernt das Dokument pro Mitarbeiter in CodexAppPro.
        /// </summary>
        /// <param name="dokumentGUID"></param>
        /// <param name="mitarbeiterGUIDs">Die GUIDs der Mitarbeiter - ein Mitarbeiter kann mehrfach angegeben werden, um für mehrere Benutzer (Geräte) das Dokument bereitzustellen.</param>
        /// <param name="error"></param>
        public static bool DokumentEntfernenVonCodexAppPro(string dokumentGUID, IEnumerable<string> mitarbeiterGUIDs, out string error)
        {
            return DokumentDA.RemoveDokFromCodexAppPro(dokumentGUID, mitarbeiterGUIDs, out error);
        }

        /// <summary>
        /// Entfernt das Dokument für alle Mitarbeiter in CodexAppPro.
        /// </summary>
        /// <param name="dokumentGUID"></param>
        /// <param name="error"></param>
        public static bool DokumentEntfernenVonCodexAppProFuerAlle(string dokumentGUID, out string error)
        {
            return DokumentDA.RemoveDokFromCodexAppProForAll(dokumentGUID, out error);
        }

        /// <summary>
        /// Per-process cache of license results, keyed by the sorted, comma-joined app codes.
        /// </summary>
        private static Dictionary<string, AppLicenseCheckResult> _AppLicCheckResults = new Dictionary<string, AppLicenseCheckResult>();
        public static async System.Threading.Tasks.Task<AppLicenseCheckResult> CodexAppProLizenzPruefungAsync(IEnumerable<string> appCodes)
        {
            // Sorting makes the key independent of order: codes {"B","A"} and {"A","B"} both give
            // "A,B".
            var key = string.Join(",", appCodes.OrderBy(x => x));

            AppLicenseCheckResult result;
            _AppLicCheckResults.TryGetValue(key, out result);
            // Only successful results are reused; a missing or failed result triggers a new check.
            if (result == null || !result.Success)
            {
                // The new result replaces the cache entry whether it succeeded or not, so a
                // failure is checked again on the next call.
                result = await AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.ClientUpgradePossible, appCodes);
                _AppLicCheckResults[key] = result;
            }
            // The value is read back from the cache after storing, so the caller receives the
            // entry just stored or the cached success.
            result = _AppLicCheckResults[key];
            return result;
        }
        #endregion CodexAppPro

        #endregion Codex
    }
}
