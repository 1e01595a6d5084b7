/*
 * Document-list view model that holds almost no data of its own. Selected devices, categories,
 * address, order, folders, search text and the unfiltered document and template lists all come
 * from callbacks the host assigns. Unset list callbacks yield a fresh empty list, other
 * object-valued ones null and the template flag false. Its commands open the edit dialog for
 * checked or new documents, copy checked documents into a cart kept by a DokumenteKorbWndVM it
 * creates, download signed documents from a web service, and upload or remove checked documents
 * through a split button. After the edit dialog saves, new records are appended to the host's
 * unfiltered lists, saved IDs and GUIDs are copied onto matching cart entries, and the host is
 * asked to refresh. The DokumenteViewerVM passed in supplies the displayed documents, whose
 * IstSelektiert flag decides what editing, cart and upload act on.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Input;
using Dokumentenmanagement.DB;
using Dokumentenmanagement.Interfaces;
using Dokumentenmanagement.Utils;
using static Dokumentenmanagement.Utils.CodexSSt;
using Dokumentenmanagement.Views;
using Utils;
using Dokumentenmanagement.Views.DokumentListeFilter;
using Calvario.SplitButton;
using System.Threading.Tasks;
using DokumentenManagement.UnterschriftenLib;
using MvvmDialogs;


namespace Dokumentenmanagement.Viewmodels
{
    #region DokumentListe
    /// <summary>
    /// Bridges the document list view and its host: the host fills the Callback properties, and
    /// this class combines them with the viewer's checked documents to drive dialogs, the cart and
    /// the upload service.
    /// </summary>
    public class DokumentListeVM : INotifyPropertyChanged
    {
        #region {ctor}

        /// <summary>
        /// The viewer VM must be non-null, because EditDoc, AddToCart and SendToCodexAppPro read
        /// its Documents without a null check on the viewer itself.
        /// </summary>
        public DokumentListeVM(DokumenteViewerVM dokumenteViewerVM)
        {
            DokumenteViewerVM = dokumenteViewerVM;
            // The cart view model gets a back-reference to this instance, and it is created once
            // here so every cart window shares the same DocsInCart.
            DokumenteKorbWndVM = new DokumenteKorbWndVM { DokumentListeVM = this };
            // Both split-button entries run SendToCodexAppPro on the checked documents; the flag
            // is false for uploading and true for removing.
            var list = new List<SplitButtonItem> { new SplitButtonItem
                                                {   Caption = "zu CodexApp Pro hochladen",
                                                    Action = async () => { await SendToCodexAppPro(false); }
                                                },
                                                new SplitButtonItem
                                                {   Caption ="von CodexApp Pro entfernen" ,
                                                    Action = async () => { await SendToCodexAppPro(true); }
                                                }
            };

            DokUploadSplitButtonVM = new SplitButtonViewModel(list);

        }

        #endregion {ctor}

        #region CallbackReloadDokument
        public delegate void ReloadDokumentDelegate(string dokumentGUID);
        /// <summary>
        /// Asks the host to reload one document by its GUID; ReloadDokument does nothing while this
        /// is unset.
        /// </summary>
        public ReloadDokumentDelegate CallbackReloadDokument { get; set; }

        public void ReloadDokument(string dokumentGUID)
        {
            if (CallbackReloadDokument != null)
            {
                CallbackReloadDokument(dokumentGUID);
            }
        }
        #endregion CallbackReloadDokument
        #region CallbackReloadDokumente
        public delegate void ReloadDokumenteDelegate();
        /// <summary>
        /// Host hook for a full reload; GetSigned and Refresh call it through ReloadDokumente.
        /// </summary>
        public ReloadDokumenteDelegate CallbackReloadDokumente { get; set; }

        public void ReloadDokumente()
        {
            if (CallbackReloadDokumente != null)
            {
                CallbackReloadDokumente();
            }
        }
        #endregion CallbackReloadDokumente
        #region CallbackHighlightGeraeteInBrowser
        public delegate void HighlightDoksAmGeraetDelegate();
        /// <summary>
        /// Host hook for highlighting documents per device; HighlightDoksAmGeraet is a no-op while
        /// it is unset.
        /// </summary>
        public HighlightDoksAmGeraetDelegate CallbackHighlightDoksAmGeraet { get; set; }

        public void HighlightDoksAmGeraet()
        {
            if (CallbackHighlightDoksAmGeraet != null)
            {
                CallbackHighlightDoksAmGeraet();
            }
        }
        #endregion CallbackHighlightGeraeteInBrowser
        #region CallbackRefreshDokumente
        public delegate void RefreshDokumenteDelegate();
        /// <summary>
        /// Host hook used after the edit dialog has saved, so the list shows the updated records.
        /// </summary>
        public RefreshDokumenteDelegate CallbackRefreshDokumente { get; set; }

        public void RefreshDokumente()
        {
            if (CallbackRefreshDokumente != null)
            {
                CallbackRefreshDokumente();
            }
        }
        #endregion CallbackRefreshDokumente


        #region SelektierteGeraete
        public delegate List<Geraete> SelektierteGeraeteDelegate();
        public SelektierteGeraeteDelegate CallbackSelektierteGeraete { get; set; }

        /// <summary>
        /// When the callback is unset, each read returns a new empty list, so anything a caller
        /// adds to it is lost.
        /// </summary>
        public List<Geraete> SelektierteGeraete
        {
            get
            {
                if (CallbackSelektierteGeraete != null) return CallbackSelektierteGeraete();
                return new List<Geraete>();
            }
        }
        #endregion SelektierteGeraete

        #region AlleUnterkategorien
        public delegate List<Unterkategorien> AlleUnterkategorienDelegate();
        public AlleUnterkategorienDelegate CallbackAlleUnterkategorien { get; set; }

        /// <summary>
        /// OpenDokumentBearbeitenWnd narrows this list to subcategories whose parent is among the
        /// offered main categories.
        /// </summary>
        public List<Unterkategorien> AlleUnterkategorien
        {
            get
            {
                if (CallbackAlleUnterkategorien != null) return CallbackAlleUnterkategorien();
                return new List<Unterkategorien>();
            }
        }
        #endregion AlleUnterkategorien

        #region IstVorlagenKategorieSelektiert
        public delegate bool IstVorlagenKategorieSelektiertDelegate();
        public IstVorlagenKategorieSelektiertDelegate CallbackIstVorlagenKategorieSelektiert { get; set; }

        /// <summary>
        /// Decides in AddDoc whether address, order and folder are left empty and which fallback
        /// main category is chosen.
        /// </summary>
        public bool IstVorlagenKategorieSelektiert
        {
            get
            {
                if (CallbackIstVorlagenKategorieSelektiert != null) return CallbackIstVorlagenKategorieSelektiert();
                return false;
            }
        }
        #endregion IstVorlagenKategorieSelektiert
        #region VorlagenHauptkategorienGefiltertMitAdressgruppe
        public delegate List<Hauptkategorien> VorlagenHauptkategorienGefiltertMitAdressgruppeDelegate();
        public VorlagenHauptkategorienGefiltertMitAdressgruppeDelegate CallbackVorlagenHauptkategorienGefiltertMitAdressgruppe { get; set; }

        /// <summary>
        /// Joined with the allowed main categories to form the choice list of the edit dialog.
        /// </summary>
        public List<Hauptkategorien> VorlagenHauptkategorienGefiltertMitAdressgruppe
        {
            get
            {
                if (CallbackVorlagenHauptkategorienGefiltertMitAdressgruppe != null) return CallbackVorlagenHauptkategorienGefiltertMitAdressgruppe();
                return new List<Hauptkategorien>();
            }
        }
        #endregion VorlagenHauptkategorienGefiltertMitAdressgruppe
        #region ErlaubteHauptkategorienGefiltertMitAdressgruppe
        public delegate List<Hauptkategorien> ErlaubteHauptkategorienGefiltertMitAdressgruppeDelegate();
        public ErlaubteHauptkategorienGefiltertMitAdressgruppeDelegate CallbackErlaubteHauptkategorienGefiltertMitAdressgruppe { get; set; }

        public List<Hauptkategorien> ErlaubteHauptkategorienGefiltertMitAdressgruppe
        {
            get
            {
                if (CallbackErlaubteHauptkategorienGefiltertMitAdressgruppe != null) return CallbackErlaubteHauptkategorienGefiltertMitAdressgruppe();
                return new List<Hauptkategorien>();
            }
        }
        #endregion ErlaubteHauptkategorienGefiltertMitAdressgruppe


        #region DokumenteUngefiltert
        public delegate List<VerzeichnisseDokumente> DokumenteUngefiltertDelegate();
        public DokumenteUngefiltertDelegate CallbackDokumenteUngefiltert { get; set; }

        /// <summary>
        /// OpenDokumentBearbeitenWnd appends newly saved records to the returned list, so they
        /// reach the host only if the callback hands out the host's own list instance and not a
        /// copy.
        /// </summary>
        public List<VerzeichnisseDokumente> DokumenteUngefiltert
        {
            get
            {
                if (CallbackDokumenteUngefiltert != null) return CallbackDokumenteUngefiltert();
                return new List<VerzeichnisseDokumente>();
            }
        }
        #endregion DokumenteUngefiltert

        #region VorlagenUngefiltert
        public delegate List<VerzeichnisseDokumente> VorlagenUngefiltertDelegate();
        public VorlagenUngefiltertDelegate CallbackVorlagenUngefiltert { get; set; }

        /// <summary>
        /// Receives newly saved templates the same way DokumenteUngefiltert receives newly saved
        /// documents.
        /// </summary>
        public List<VerzeichnisseDokumente> VorlagenUngefiltert
        {
            get
            {
                if (CallbackVorlagenUngefiltert != null) return CallbackVorlagenUngefiltert();
                return new List<VerzeichnisseDokumente>();
            }
        }
        #endregion VorlagenUngefiltert

        #region SuchbegriffFilter
        public delegate string SuchbegriffFilterDelegate();
        public SuchbegriffFilterDelegate CallbackSuchbegriffFilter { get; set; }

        /// <summary>
        /// Unlike the list properties, this returns null when the callback is unset, which the
        /// filter warning treats like an empty search term.
        /// </summary>
        public string SuchbegriffFilter
        {
            get
            {
                return CallbackSuchbegriffFilter?.Invoke();
            }
        }
        #endregion SuchbegriffFilter

        #region Adresse
        public delegate Adresse AdresseDelegate();
        public AdresseDelegate CallbackAdresse { get; set; }

        /// <summary>
        /// Returns null when unset; AddDoc reads its Key whenever no template category is selected.
        /// </summary>
        public Adresse Adresse
        {
            get
            {
                return CallbackAdresse?.Invoke();
            }
        }
        #endregion Adresse
        #region SelektierteHauptkategorie
        public delegate Hauptkategorien SelektierteHauptkategorieDelegate();
        public SelektierteHauptkategorieDelegate CallbackSelektierteHauptkategorie { get; set; }

        public Hauptkategorien SelektierteHauptkategorie
        {
            get
            {
                return CallbackSelektierteHauptkategorie?.Invoke();
            }
        }
        #endregion SelektierteHauptkategorie

        #region SelektierterOrdner
        public delegate List<Verzeichnisse> SelektierteOrdnerDelegate();
        public SelektierteOrdnerDelegate CallbackSelektierteOrdner { get; set; }

        /// <summary>
        /// AddDoc takes only the first folder of this list as the path for a new document.
        /// </summary>
        public List<Verzeichnisse> SelektierteOrdner
        {
            get
            {
                if (CallbackSelektierteOrdner != null) return CallbackSelektierteOrdner();
                return new List<Verzeichnisse>();
            }
        }
        #endregion SelektierteOrdner

        #region SelektierterAuftrag
        public delegate Auftrag SelektierterAuftragDelegate();
        public SelektierterAuftragDelegate CallbackSelektierterAuftrag { get; set; }

        public Auftrag SelektierterAuftrag
        {
            get
            {
                return CallbackSelektierterAuftrag?.Invoke();
            }
        }
        #endregion SelektierterAuftrag
        #region SelektierteUnterkategorie
        public delegate Unterkategorien SelektierteUnterkategorieDelegate();
        public SelektierteUnterkategorieDelegate CallbackSelektierteUnterkategorie { get; set; }

        public Unterkategorien SelektierteUnterkategorie
        {
            get
            {
                return CallbackSelektierteUnterkategorie?.Invoke();
            }
        }
        #endregion SelektierteUnterkategorie

        #region {private easy}
        /// <summary>
        /// Source of the displayed documents; their IstSelektiert flag decides what editing, cart
        /// and upload work on.
        /// </summary>
        private DokumenteViewerVM DokumenteViewerVM { get; set; }
        #endregion {private easy}

        #region DokumenteKorbWndVM
        /// <summary>
        /// Read-only and created in the constructor, so the cart contents outlive any cart window.
        /// </summary>
        public DokumenteKorbWndVM DokumenteKorbWndVM { get; }
        /// <summary>
        /// Holds the open cart window so OpenShoppingCartWnd shows at most one at a time.
        /// </summary>
        private DokumenteKorbWnd DokumenteKorbWnd { get; set; }

        /// <summary>
        /// Clearing the reference lets the next OpenShoppingCartWnd call create and show a new
        /// window.
        /// </summary>
        public void UnregisterDokumenteKorbWnd()
        {
            DokumenteKorbWnd = null;
        }
        #endregion DokumenteKorbWndVM

        #region EditDocCommand
        private ICommand _editDocCommand;
        public ICommand EditDocCommand
        {
            get
            {
                // The command is created once on first read and then reused; its can-execute check
                // always returns true.
                return _editDocCommand ??= new Command(() =>
                {
                    EditDoc();
                }, () =>
                {
                    return true;
                });
            }
        }
        /// <summary>
        /// Collects the checked documents of the viewer, warns when none is checked and otherwise
        /// opens the edit dialog with them; any exception is shown as an error message.
        /// </summary>
        private void EditDoc()
        {
            try
            {

                var selektierteDokumente = DokumenteViewerVM.Documents.Where(c => c.IstSelektiert).ToList();
                if (selektierteDokumente.Count == 0)
                {
                    Message.Instance.ShowMsg("Bitte haken Sie mindestens ein Dokument an.",
                        "Achtung", MsgButton.OK, MsgImage.None);
                    return;
                }

                OpenDokumentBearbeitenWnd(selektierteDokumente);
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex);
            }
        }
        #endregion EditDocCommand
        #region AddDocCommand
        private ICommand _AddDocCommand;
        public ICommand AddDocCommand
        {
            get
            {
                return _AddDocCommand ??= new Command(() =>
                {
                    AddDoc();
                }, () =>
                {
                    return true;
                });
            }
        }
        /// <summary>
        /// Prefills a new document from the current selection and opens the edit dialog for it
        /// alone.
        /// </summary>
        private void AddDoc()
        {
            try
            {
                // In the template category the address, order and folder stay null, so a template
                // is not tied to a customer or a folder.
                var currentAdresseKey = IstVorlagenKategorieSelektiert ? null : Adresse.Key;
                var currentAuftragKey = IstVorlagenKategorieSelektiert ? null : SelektierterAuftrag?.Key;
                var currentHkGUID = SelektierteHauptkategorie?.HauptkategorieGUID;
                var currentUkGUID = SelektierteUnterkategorie?.UnterkategorieGUID;
                var currentOrdnerPfad = IstVorlagenKategorieSelektiert ? null : SelektierteOrdner?.FirstOrDefault()?.OrdnerPfad;
                // With no main category selected, a default is looked up in the database so the
                // new document always starts with one.
                if (string.IsNullOrEmpty(currentHkGUID))
                {
                    using var ent = new DokumentenmanagementEntities();

                    if (IstVorlagenKategorieSelektiert)
                    {
                        // Prefers the template category with this exact name and falls back to the
                        // first template category.
                        currentHkGUID = ent.Hauptkategorien.FirstOrDefault(c => c.IstVorlage && c.Bezeichnung == "Allgemeine Dokumente")?.HauptkategorieGUID;
                        currentHkGUID ??= ent.Hauptkategorien.FirstOrDefault(c => c.IstVorlage).HauptkategorieGUID;
                    }
                    else
                    {
                        // First throws when no row has this CodexID, and the catch below then
                        // shows that as an error instead of opening the dialog.
                        currentHkGUID = ent.Hauptkategorien.First(c => c.CodexID == "I00").HauptkategorieGUID;
                    }
                }

                // A fresh VerzeichnisseDokumente backs the view model; OpenDokumentBearbeitenWnd
                // treats entries with ID 0 as new documents.
                var dokVM = new DokumenteVM(new VerzeichnisseDokumente(), CodexSSt.AngemeldeterUser, Environment.MachineName)
                {
                    FirmenNr = CodexSSt.FirmenNr,
                    AdresseKey = currentAdresseKey,
                    AuftragKey = currentAuftragKey,
                    HauptkategorieGUID = currentHkGUID,
                    UnterkategorieGUID = currentUkGUID,
                    OrdnerPfad = currentOrdnerPfad
                };
                var doks = new List<DokumenteVM> { dokVM };

                OpenDokumentBearbeitenWnd(doks);
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex);
            }
        }
        #endregion AddDocCommand

        #region OpenDokumentBearbeitenWnd
        /// <returns>true, falls Dokumente gespeichert wurden</returns>
        public bool OpenDokumentBearbeitenWnd(List<DokumenteVM> doks)
        {
            // Null or empty input returns false without showing a dialog.
            if (doks == null || doks.Count == 0) return false;

            // Documents whose folder or main category is missing count as neither kind, because a
            // null compared with true or with false is false in both checks.
            bool istVorlagenSelektiert = doks.Any(c => c.Verzeichnis?.Hauptkategorie?.IstVorlage == true);
            bool istDokSelektiert = doks.Any(c => c.Verzeichnis?.Hauptkategorie?.IstVorlage == false);
            // Example: one template and one normal document together are refused with a message,
            // and false is returned.
            if (istVorlagenSelektiert && istDokSelektiert)
            {
                Message.Instance.ShowMsg("Vorlagen und Dokumente können nicht gleichzeitig bearbeitet werden.",
                    "Achtung", MsgButton.OK, MsgImage.None);
                return false;
            }

            // IDs of documents that already exist are captured before the dialog so their cart
            // entries can be matched afterwards; allowAddNewDok only picks the wording of the
            // filter warning.
            var originalDokIDs = doks.Where(c => c.ID != 0).Select(c => c.ID).ToList();
            bool allowAddNewDok = doks.Any(c => c.ID == 0);

            // The dialog offers the allowed main categories plus the template ones, and only
            // subcategories whose parent is in that combined list.
            var hauptkategorien = new List<Hauptkategorien>();
            hauptkategorien.AddRange(ErlaubteHauptkategorienGefiltertMitAdressgruppe);
            hauptkategorien.AddRange(VorlagenHauptkategorienGefiltertMitAdressgruppe);
            var unterkategorien = AlleUnterkategorien.Where(u => hauptkategorien.Any(h => h.HauptkategorieGUID == u.HauptkategorieGUID)).ToList();

            var docBearbeitenVM = new DokumentBearbeitenVM(doks, hauptkategorien, unterkategorien);

            // The code below runs after the dialog returns and reads what it stored in
            // GespeicherteDokumente.
            MvvmDialogService.Instance.ShowDialog(this, docBearbeitenVM);

            var ergebnisDokumente = docBearbeitenVM.GespeicherteDokumente;
            // Closing the dialog without saving leaves this empty, so nothing is merged and false
            // is returned.
            if (ergebnisDokumente != null && ergebnisDokumente.Count > 0)
            {
                // A dokumentenID of 0 marks an entry that was new when the dialog opened; such
                // records are added to the unfiltered document or template list by their template
                // flag.
                var savedNonTemplates = ergebnisDokumente.Where(c => c.dokumentenID == 0L && c.doc.Verzeichnis?.Hauptkategorie?.IstVorlage == false).Select(c => c.doc).ToList();
                DokumenteUngefiltert.AddRange(savedNonTemplates);
                var savedTemplates = ergebnisDokumente.Where(c => c.dokumentenID == 0L && c.doc.Verzeichnis?.Hauptkategorie?.IstVorlage == true).Select(c => c.doc).ToList();
                VorlagenUngefiltert.AddRange(savedTemplates);

                //Assign saved id and guids to doks
                //Add already saved newly added doks to doks that will be refreshed into ui
                //###################################
                var pendingRefreshDokList = new List<DokumenteVM>();
                pendingRefreshDokList.AddRange(DokumenteUngefiltert.Where(c => originalDokIDs.Any(id => id == c.ID)).Select(c => new DokumenteVM(c, CodexSSt.AngemeldeterUser, Environment.MachineName)));
                pendingRefreshDokList.AddRange(VorlagenUngefiltert.Where(c => originalDokIDs.Any(id => id == c.ID)).Select(c => new DokumenteVM(c, CodexSSt.AngemeldeterUser, Environment.MachineName)));

                AssignSavedDoks(ergebnisDokumente, pendingRefreshDokList);

                // Cart entries are matched by the ID they held before saving and receive the saved
                // record's ID and GUIDs.
                var cartDocs = DokumenteKorbWndVM.DocsInCart.Where(c => originalDokIDs.Any(id => id == c.ID)).ToList();
                AssignSavedDoks(ergebnisDokumente, cartDocs);
                //###################################
                RefreshDokumente();
                DokumenteKorbWndVM.RefreshDocsInCart();
                // A search term may hide the saved documents, so the user is warned, with "neuen"
                // for dialogs that included a new document and "bearbeiteten" otherwise.
                if (!string.IsNullOrEmpty(SuchbegriffFilter))
                {
                    Message.Instance.ShowMsg("Sie haben einen Filter gesetzt.\nEvtl. werden die " + (allowAddNewDok ? "neuen" : "bearbeiteten") + " Dokumente nicht angezeigt.",
                        "Achtung", MsgButton.OK, MsgImage.None);
                }
                return true;
            }

            return false;
        }
        /// <summary>
        /// Pairs each target with the first saved entry whose dokumentenID equals the target's
        /// current ID; targets without a match are left unchanged.
        /// </summary>
        private void AssignSavedDoks(IEnumerable<(VerzeichnisseDokumente doc, long dokumentenID)> savedDoks, IEnumerable<DokumenteVM> targetDoks)
        {
            foreach (var targetDok in targetDoks)
            {
                var savedDok = savedDoks.Where(c => c.dokumentenID == targetDok.ID).Select(c => c.doc).FirstOrDefault();
                if (savedDok != null)
                {
                    // Example: a target with ID 42 and a saved pair (record with ID 57, 42) ends
                    // up with ID 57 and that record's GUIDs.
                    targetDok.ID = savedDok.ID;

                    // Setting null first makes each GUID property pass through null even when the
                    // saved GUID equals the current one.
                    targetDok.DokumentGUID = null;
                    targetDok.DokumentGUID = savedDok.DokumentGUID;

                    targetDok.VerzeichnisGUID = null;
                    targetDok.VerzeichnisGUID = savedDok.VerzeichnisGUID;
                }
            }
        }


        #endregion OpenDokumentBearbeitenWnd

        #region OpenShoppingCartWndCommand
        private ICommand _openShoppingCartWndCommand;
        public ICommand OpenShoppingCartWndCommand
        {
            get
            {
                return _openShoppingCartWndCommand ??= new Command(() =>
                {
                    OpenShoppingCartWnd();
                }, () =>
                {
                    return true;
                });
            }
        }
        /// <summary>
        /// Only one cart window exists at a time; when it is already open it is brought to the
        /// front instead.
        /// </summary>
        private void OpenShoppingCartWnd()
        {
            if (DokumenteKorbWnd == null)
            {
                DokumenteKorbWnd = new DokumenteKorbWnd(DokumenteKorbWndVM);
                DokumenteKorbWnd.Show();
            }
            else
            {
                // Setting Topmost to true and then back to false raises the window without pinning
                // it above other windows.
                DokumenteKorbWnd.Topmost = true;
                DokumenteKorbWnd.Topmost = false;
            }
        }
        /// <summary>
        /// Cart size as text for binding, "0" when the list is null; it raises no change itself, so
        /// AddToCart raises it by name.
        /// </summary>
        public string ShoppingCartSize
        {
            get
            {
                if (DokumenteKorbWndVM.DocsInCart == null) return "0";
                return DokumenteKorbWndVM.DocsInCart.Count().ToString();
            }
        }
        #endregion  OpenShoppingCartWndCommand

        #region GetSignedCommand
        private ICommand _getSignedCommand;
        public ICommand GetSignedCommand
        {
            get
            {
                // The async lambda is awaited inside the command action, so exceptions stay within
                // GetSigned's own catch blocks.
                return _getSignedCommand ??= new Command(async () =>
                {
                    await GetSigned();
                }, () =>
                {
                    return true;
                });
            }
        }
        /// <summary>
        /// Checks the connection first, downloads signed documents, reloads the list and then
        /// reports the count.
        /// </summary>
        private async Task GetSigned()
        {
            try
            {
                if (!Utils.INetConHelper.IsInternetConnectionAvailable())
                {
                    Message.Instance.ShowMsg("Keine Internetverbindung.",
                        "Achtung", MsgButton.OK, MsgImage.None);
                    return;
                }

                string msg = "";
                try
                {
                    // The result is the number of downloaded documents; a failure here is shown,
                    // msg stays empty, and the reload below still runs.
                    var erg = await OnlineUnterschriftWebServiceLocator.GetWebService(Utils.CodexSSt.OnlineUnterschriftWebServiceBaseUrl).DownloadSignedDocs();
                    // Example: a result of 1 gives the singular text, 3 the plural one, and 0 or
                    // less the notice that nothing is available.
                    if (erg > 0)
                    {
                        if (erg == 1)
                        {
                            msg = $"Es wurde {erg} unterschriebenes Dokument vom Unterschriften-Server heruntergeladen.";
                        }
                        else
                        {
                            msg = $"Es wurden {erg} unterschriebene Dokumente vom Unterschriften-Server heruntergeladen.";
                        }
                    }
                    else
                    {
                        msg = "Es liegen derzeit keine unterschriebenen Dokumente auf dem Unterschriften-Server vor.";
                    }
                }
                catch (Exception ex)
                {
                    Message.Instance.ShowErr(ex);
                }

                // Runs whether or not the download succeeded, so documents fetched before an error
                // still appear.
                ReloadDokumente();

                if (!string.IsNullOrEmpty(msg))
                {
                    Message.Instance.ShowMsg(msg,
                        "Hinweis", MsgButton.OK, MsgImage.Asterisk);
                }

            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex);
            }
        }
        #endregion GetSignedCommand

        #region DokUploadSplitButtonVM
        public SplitButtonViewModel DokUploadSplitButtonVM { get; set; }
        #endregion DokUploadSplitButtonVM

        #region SendToCodexAppProCanExecute
        /// <summary>
        /// Cleared while SendToCodexAppPro runs and reset in its finally block, so the upload is
        /// available again even after an error.
        /// </summary>
        private bool _SendToCodexAppProCanExecute = true;
        public bool SendToCodexAppProCanExecute
        {
            get
            {
                return _SendToCodexAppProCanExecute;
            }
            set
            {
                // PropertyChanged is raised only when the value really changes.
                if (value == _SendToCodexAppProCanExecute) return;
                _SendToCodexAppProCanExecute = value;
                OnPropertyChanged();
            }
        }
        #endregion SendToCodexAppProCanExecute
        /// <summary>
        /// Hands the viewer's checked documents to the cart view model, which uploads them or
        /// removes them when removeDocs is true.
        /// </summary>
        private async Task SendToCodexAppPro(bool removeDocs)
        {
            try
            {
                SendToCodexAppProCanExecute = false;

                var selDoc = DokumenteViewerVM.Documents.Where(c => c.IstSelektiert).ToList();
                await DokumenteKorbWndVM.DocsToCodexAppPro(selDoc, removeDocs);
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex);
            }
            finally
            {
                SendToCodexAppProCanExecute = true;
            }
        }
        #region AddToCartCommand
        private ICommand _addToCartCommand;
        public ICommand AddToCartCommand
        {
            get
            {
                return _addToCartCommand ??= new Command(() =>
                {
                    AddToCart();
                }, () =>
                {
                    return true;
                });
            }
        }
        /// <summary>
        /// Copies each checked document into the cart unless an entry with the same ID is already
        /// there, then unchecks all checked documents.
        /// </summary>
        private void AddToCart()
        {
            var ldc = DokumenteViewerVM.Documents;
            List<DokumenteVM> selektierteDocs = null;
            // A null document list leaves selektierteDocs null, so nothing is added and nothing is
            // unchecked.
            if (ldc != null)
            {
                selektierteDocs = ldc.Where(c => c.IstSelektiert).ToList();
            }

            if (selektierteDocs != null)
            {
                foreach (var dok in selektierteDocs)
                {
                    // Duplicates are found by ID only; example: with ID 5 already in the cart,
                    // checked documents 5 and 7 add only 7.
                    if (DokumenteKorbWndVM.DocsInCart.Where(c => c.ID == dok.ID).Count() == 0)
                    {
                        // The cart copy keeps only ID, GUIDs, user and machine name of the source
                        // and starts checked.
                        var docToAdd = new DokumenteVM(new VerzeichnisseDokumente(), dok.UserName, dok.MachineName)
                        {
                            ID = dok.ID,
                            DokumentGUID = dok.DokumentGUID,
                            VerzeichnisGUID = dok.VerzeichnisGUID,
                            IstSelektiert = true
                        };
                        DokumenteKorbWndVM.DocsInCart.Add(docToAdd);
                        // Both notifications are raised per added document, because the cart list
                        // does not report the change on its own here.
                        OnPropertyChanged("ShoppingCartSize");
                        DokumenteKorbWndVM.OnPropertyChanged("DocsInCart");
                    }
                }
            }

            // Documents are unchecked whether or not they were added, so the next action starts
            // with an empty selection.
            selektierteDocs?.ForEach(c => c.IstSelektiert = false);
        }
        #endregion AddToCartCommand
        #region RefreshCommand
        private ICommand _RefreshCommand;
        public ICommand RefreshCommand
        {
            get
            {
                return _RefreshCommand ??= new Command(() =>
                {
                    Refresh();
                }, () =>
                {
                    return true;
                });
            }
        }
        /// <summary>
        /// Full reload through the host callback; an exception from the host is shown instead of
        /// escaping the command.
        /// </summary>
        private void Refresh()
        {
            try
            {
                ReloadDokumente();
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex);
            }
        }
        #endregion RefreshCommand


        #region Implementation of INotifyPropertyChanged
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// CallerMemberName fills in the name when called from a property setter; callers
        /// elsewhere, such as AddToCart, pass it explicitly.
        /// </summary>
        public void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion Implementation of INotifyPropertyChanged
    }
    #endregion DokumentListe
}
