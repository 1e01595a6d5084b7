/*
 * Shows the documents and templates of one address in a WPF control: a customer header, a list of
 * orders with document counts, two category trees (documents and templates) with main categories,
 * subcategories and folders, a device list and an embedded documents viewer. Initialize loads
 * categories, documents, templates and devices from the database into cached unfiltered lists,
 * builds the UI, picks an initial order and category, applies the CodexSSt visibility switches
 * and, on its first call, creates a DokumentListeVM wired back to this control through callbacks.
 * Clicks on orders, categories and folders set the selection properties and then call
 * FilterAndShow, which filters the cached lists and refills DokumenteViewerVM.Documents. Reload
 * and delete paths change the cached lists and then go through RefreshDokumente. The host is told
 * of changes through the public events, each guarded by its own enabled flag.
 */
using Dokumentenmanagement.DB;
using Telerik.Windows.Controls;
using Dokumentenmanagement.Interfaces;
using Dokumentenmanagement.Utils;
using Dokumentenmanagement.Viewmodels;
using LinqKit;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.Entity;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Label = System.Windows.Controls.Label;

namespace Dokumentenmanagement.Views
{
    public partial class DokumentListe : UserControl
    {
        /// <summary>
        /// Marks the Borders made by CreateHighlightBorder, so the reset and highlight methods
        /// touch only these borders; thickness 0 means not highlighted and 2 means highlighted.
        /// </summary>
        private const string HighlightBorderTag = "HighlightBorder";
        /// <summary>
        /// Tab positions in tabKategorien: SelectKategorie sets SelectedIndex from them and
        /// tabKategorien_SelectionChanged switches on them.
        /// </summary>
        private const int TabIndexDokumente = 0;
        private const int TabIndexVorlagen = 1;

        #region EventHandlers

        /// <summary>
        /// The path comes from DokumentDA.Filename; both arguments are empty strings when the
        /// viewer reports no selected document.
        /// </summary>
        public delegate void DokumentSelectedEventHandler(string dokumentGUID, string path);
        public event DokumentSelectedEventHandler DokumentSelected;
        private void RaiseDokumentSelected(string dokumentGUID, string path)
        {
            // Every Raise method follows this pattern: it fires only if someone subscribed and the
            // matching _XxxEventEnabled flag is set. Initialize clears the AuftragSelected and
            // KategorieSelected flags while it makes its own initial selection.
            if (DokumentSelected != null && _DokumentSelectedEventEnabled)
                DokumentSelected(dokumentGUID, path);
        }

        /// <summary>
        /// Raised with the current search text and full-text checkbox state when Return is pressed,
        /// when the checkbox toggles, and with an empty text whenever a category or folder click
        /// clears the search box.
        /// </summary>
        public delegate void SuchbegriffChangedEventHandler(string suchbegriff, bool volltextsuche);
        public event SuchbegriffChangedEventHandler SuchbegriffChanged;
        private void RaiseSuchbegriffChanged(string suchbegriff, bool volltextsuche)
        {
            if (SuchbegriffChanged != null && _SuchbegriffChangedEventEnabled)
                SuchbegriffChanged(suchbegriff, volltextsuche);
        }

        /// <summary>
        /// Raised only when Return is pressed in the file format filter box, with the raw
        /// comma-separated text.
        /// </summary>
        public delegate void DateiformatFilterChangedEventHandler(string dateiformatFilter);
        public event DateiformatFilterChangedEventHandler DateiformatFilterChanged;
        private void RaiseDateiformatFilterChanged(string dateiformatFilter)
        {
            if (DateiformatFilterChanged != null && _DateiformatFilterChangedEventEnabled)
                DateiformatFilterChanged(dateiformatFilter);
        }

        /// <summary>
        /// Raised by the category and folder click handlers with the Kategorie built by
        /// SelektierteKategorie; folder clicks raise it only when the category actually changes.
        /// </summary>
        public delegate void KategorieSelectedEventHandler(CodexSSt.Kategorie selektierteKategorie);
        public event KategorieSelectedEventHandler KategorieSelected;
        private void RaiseKategorieSelected(CodexSSt.Kategorie selektierteKategorie)
        {
            if (KategorieSelected != null && _KategorieSelectedEventEnabled)
                KategorieSelected(selektierteKategorie);
        }

        /// <summary>
        /// The argument is null when the order entry without a key ("Alle Aufträge") is chosen.
        /// </summary>
        public delegate void AuftragSelectedEventHandler(CodexSSt.Auftrag selektierterAuftrag);
        public event AuftragSelectedEventHandler AuftragSelected;
        private void RaiseAuftragSelected(CodexSSt.Auftrag selektierterAuftrag)
        {
            if (AuftragSelected != null && _AuftragSelectedEventEnabled)
                AuftragSelected(selektierterAuftrag);
        }

        /// <summary>
        /// btnPrint, which raises this, is only visible when the selected main category has
        /// DruckenErlaubt.
        /// </summary>
        public delegate void DruckenButtonClickedEventHandler();
        public event DruckenButtonClickedEventHandler DruckenButtonClicked;
        void RaiseDruckenButtonClicked()
        {
            if (DruckenButtonClicked != null && _DruckenButtonClickedEventEnabled)
                DruckenButtonClicked();
        }

        /// <summary>
        /// btnKonfig, which raises this, is only visible when the selected main category has
        /// KonfigErlaubt.
        /// </summary>
        public delegate void KonfigButtonClickedEventHandler();
        public event KonfigButtonClickedEventHandler KonfigButtonClicked;
        private void RaiseKonfigButtonClicked()
        {
            if (KonfigButtonClicked != null && _KonfigButtonClickedEventEnabled)
                KonfigButtonClicked();
        }

        /// <summary>
        /// The flag is false for the documents tab menu item and true for the templates tab menu
        /// item.
        /// </summary>
        public delegate void HauptkategorienBearbeitenItemClickedEventHandler(bool vorlagenBearbeitung);
        public event HauptkategorienBearbeitenItemClickedEventHandler HauptkategorienBearbeitenItemClicked;
        void RaiseHauptkategorienBearbeitenItemClicked(bool vorlagenBearbeitung)
        {
            if (HauptkategorienBearbeitenItemClicked != null && _HauptkategorienBearbeitenItemClickedEventEnabled)
                HauptkategorienBearbeitenItemClicked(vorlagenBearbeitung);
        }

        /// <summary>
        /// Same true/false meaning as for main categories: true comes from the templates tab.
        /// </summary>
        public delegate void UnterkategorienBearbeitenItemClickedEventHandler(bool vorlagenBearbeitung);
        public event UnterkategorienBearbeitenItemClickedEventHandler UnterkategorienBearbeitenItemClicked;
        private void RaiseUnterkategorienBearbeitenItemClicked(bool vorlagenBearbeitung)
        {
            if (UnterkategorienBearbeitenItemClicked != null && _UnterkategorienBearbeitenItemClickedEventEnabled)
                UnterkategorienBearbeitenItemClicked(vorlagenBearbeitung);
        }

        /// <summary>
        /// Raised at the end of every Initialize, so also after ReInitialize and after the address
        /// or project search has rebuilt the control, with the final order and category selection.
        /// </summary>
        public delegate void DokumentListeInitializedEventHandler(CodexSSt.Adresse adresse, IEnumerable<CodexSSt.Auftrag> auftraege,
                                                                   CodexSSt.Auftrag selektierterAuftrag, CodexSSt.Kategorie selektierteKategorie);
        public event DokumentListeInitializedEventHandler DokumentListeInitialized;
        private void RaiseDokumentListeInitialized(CodexSSt.Adresse adresse, IEnumerable<CodexSSt.Auftrag> auftraege,
                                                   CodexSSt.Auftrag selektierterAuftrag, CodexSSt.Kategorie selektierteKategorie)
        {
            if (DokumentListeInitialized != null && _DokumentListeInitializedEventEnabled)
                DokumentListeInitialized(adresse, auftraege, selektierterAuftrag, selektierteKategorie);
        }

        /// <summary>
        /// Raised after the internet check and before the device list is reread from the database,
        /// so synchronous handlers finish before the reread.
        /// </summary>
        public delegate void GeraeteListeAktualisierenButtonClickedEventHandler();
        public event GeraeteListeAktualisierenButtonClickedEventHandler GeraeteListeAktualisierenButtonClicked;
        private void RaiseGeraeteListeAktualisierenButtonClicked()
        {
            if (GeraeteListeAktualisierenButtonClicked != null && _GeraeteListeAktualisierenButtonClickedEventEnabled)
                GeraeteListeAktualisierenButtonClicked();
        }

        /// <summary>
        /// Forwarded from the viewer VM only when IsDokumenteViewerLoaded changes to true.
        /// </summary>
        public delegate void DokumenteViewerLoadedEventHandler();
        public event DokumenteViewerLoadedEventHandler DokumenteViewerLoaded;
        private void RaiseDokumenteViewerLoaded()
        {
            if (DokumenteViewerLoaded != null && _DokumenteViewerLoadedEventEnabled)
                DokumenteViewerLoaded();
        }

        /// <summary>
        /// The argument is the EnumViewMode name of the viewer's new ViewMode.
        /// </summary>
        public delegate void DokumenteViewModeChangedEventHandler(string viewMode);
        public event DokumenteViewModeChangedEventHandler DokumenteViewModeChanged;
        private void RaiseDokumenteViewModeChanged(string viewMode)
        {
            if (DokumenteViewModeChanged != null && _DokumenteViewModeChangedEventEnabled)
                DokumenteViewModeChanged(viewMode);
        }

        #endregion EventHandlers

        #region Properties

        /// <summary>
        /// Every document entry of the address in the allowed main categories, one entry per
        /// document and folder. FilterAndShow, the counts and the trees are all derived from this
        /// cached list, which changes only through Initialize, the reload methods and deletion.
        /// </summary>
        private List<VerzeichnisseDokumente> DokumenteUngefiltert { get; set; }
        /// <summary>
        /// Template entries; AllTemplates loads them without an address key, so they do not depend
        /// on the shown address.
        /// </summary>
        private List<VerzeichnisseDokumente> VorlagenUngefiltert { get; set; }
        private CodexSSt.Adresse Adresse { get; set; }
        private Adressgruppen Adressgruppe { get; set; }
        private List<CodexSSt.Auftrag> Auftraege { get; set; }
        private Hauptkategorien SelektierteHauptkategorie { get; set; }
        private Unterkategorien SelektierteUnterkategorie { get; set; }
        /// <summary>
        /// All folders sharing the clicked folder name, as grouped by ShowOrdner; null means no
        /// folder is selected.
        /// </summary>
        private List<Verzeichnisse> SelektierteOrdner { get; set; }
        /// <summary>
        /// Remembered per tab so tabKategorien_SelectionChanged can restore the last category when
        /// the user switches between documents and templates.
        /// </summary>
        private CodexSSt.Kategorie ZuletztSelektierteDokumentenKategorie { get; set; }
        private CodexSSt.Kategorie ZuletztSelektierteVorlagenKategorie { get; set; }

        /// <summary>
        /// Derived on every access: a subcategory with a non-empty GUID wins; otherwise the main
        /// category is used, and null is returned when neither is set. Each read builds a new
        /// Kategorie via CodexSSt.CreateKategorie, so compare by GUID or CodexID, not by reference.
        /// </summary>
        public CodexSSt.Kategorie SelektierteKategorie
        {
            get
            {
                if (SelektierteUnterkategorie == null || string.IsNullOrEmpty(SelektierteUnterkategorie.UnterkategorieGUID))
                    return SelektierteHauptkategorie == null ? null : CodexSSt.CreateKategorie(SelektierteHauptkategorie);
                else
                    return CodexSSt.CreateKategorie(SelektierteUnterkategorie);
            }
        }

        /// <summary>
        /// Null stands for "all orders"; Lbl_AuftragButtonDown maps the keyless entry to null.
        /// </summary>
        public CodexSSt.Auftrag SelektierterAuftrag { get; set; }

        /// <summary>
        /// Builds a new list from the list box selection on every read, so it always reflects the
        /// current UI selection.
        /// </summary>
        public List<Geraete> SelektierteGeraete => lstGeraete.SelectedItems.Cast<Geraete>().ToList();

        private List<Hauptkategorien> AlleHauptkategorien { get; set; }
        private List<Unterkategorien> AlleUnterkategorien { get; set; }
        /// <summary>
        /// Main categories allowed for the address group, narrowed further to those listed in
        /// CodexSSt.ErlaubteHauptkategorienGUIDs.
        /// </summary>
        private List<Hauptkategorien> ErlaubteHauptkategorienGefiltertMitAdressgruppe { get; set; }
        private List<Hauptkategorien> VorlagenHauptkategorienGefiltertMitAdressgruppe { get; set; }

        /// <summary>
        /// Decides whether FilterAndShow reads VorlagenUngefiltert or the order-filtered documents.
        /// </summary>
        public bool IstVorlagenKategorieSelektiert => SelektierteKategorie != null && SelektierteKategorie.IstVorlage;

        /// <summary>
        /// Casts the viewer's DataContext on every access, so the viewer must already have a
        /// DokumenteViewerVM as its DataContext.
        /// </summary>
        private DokumenteViewerVM DokumenteViewerVM => (DokumenteViewerVM) ucDokumenteViewer.DataContext;
        public bool IsDokumenteViewerLoaded => DokumenteViewerVM.IsDokumenteViewerLoaded;

        /// <summary>
        /// The setter maps "TileView" (any letter case) to TileView and every other string,
        /// including null, to GridView.
        /// </summary>
        public string DokumenteViewMode
        {
            get => DokumenteViewerVM.ViewMode.ToString();
            set => SetDokumenteViewMode(value);
        }

        private List<DokumentCheckout> _DokumentCheckouts;
        /// <summary>
        /// Lazy cache of the checkouts for the documents in DokumenteUngefiltert. It is set back to
        /// null on Initialize, ReloadDokumente and every checkout, check-in or revert, so the next
        /// FilterAndShow reads it again. It throws if the documents are not loaded yet.
        /// </summary>
        private List<DokumentCheckout> DokumentCheckouts
        {
            get
            {
                if (_DokumentCheckouts == null)
                {
                    if (DokumenteUngefiltert == null)
                        throw new NullReferenceException(nameof(DokumenteUngefiltert));

                    var dokumentGUIDs = DokumenteUngefiltert.Select(c => c.DokumentGUID).ToList();

                    using (var dbContext = new DokumentenmanagementEntities())
                    {
                        // Reads the whole checkout table and filters in memory against the
                        // document GUIDs.
                        var dbDokCheckouts = dbContext.DokumentCheckout.ToList();
                        _DokumentCheckouts = dbDokCheckouts.Where(c => dokumentGUIDs.Contains(c.DokumentGUID)).ToList();
                    }
                }

                return _DokumentCheckouts;
            }
        }

        /// <summary>
        /// One starter per control; Initialize subscribes OnCodexEditorClosed to it to refresh the
        /// preview after editing.
        /// </summary>
        private DokumentEditStarter DokEditStarter { get; } = new DokumentEditStarter();

        #endregion Properties

        public DokumentListe()
        {
            InitializeComponent();
        }

        #region public Initialize()

        /// <summary>
        /// Gate flags for the Raise methods; all start true.
        /// </summary>
        private bool _DokumentSelectedEventEnabled = true;
        private bool _SuchbegriffChangedEventEnabled = true;
        private bool _DateiformatFilterChangedEventEnabled = true;
        private bool _KategorieSelectedEventEnabled = true;
        private bool _AuftragSelectedEventEnabled = true;
        private bool _DruckenButtonClickedEventEnabled = true;
        private bool _KonfigButtonClickedEventEnabled = true;
        private bool _HauptkategorienBearbeitenItemClickedEventEnabled = true;
        private bool _UnterkategorienBearbeitenItemClickedEventEnabled = true;
        private bool _DokumentListeInitializedEventEnabled = true;
        private bool _GeraeteListeAktualisierenButtonClickedEventEnabled = true;
        private bool _DokumenteViewerLoadedEventEnabled = true;
        private bool _DokumenteViewModeChangedEventEnabled = true;

        /// <summary>
        /// Rebuilds the whole control for an address. selektierteKategorieCodexID starting with "V"
        /// selects in the templates tab, and "V" alone means all templates. It throws
        /// ArgumentNullException for a null address and ArgumentException when the address group is
        /// not in the database.
        /// </summary>
        public void Initialize(CodexSSt.Adresse adresse, IEnumerable<CodexSSt.Auftrag> auftraege = null, string selektierterAuftragKey = null, string dateiformatFilter = null, string selektierteKategorieCodexID = null)
        {
            if (adresse == null)
                throw new ArgumentNullException(nameof(adresse));

            Adresse = adresse;
            // A null order list becomes an empty list, so ShowAuftraege can enumerate it safely.
            Auftraege = auftraege == null ? new List<CodexSSt.Auftrag>() : auftraege.ToList();
            SelektierteHauptkategorie = null;
            SelektierteUnterkategorie = null;
            SelektierterAuftrag = null;
            List<Geraete> geraete;

            using (var dbKontext = new DokumentenmanagementEntities())
            {
                Adressgruppe = dbKontext.Adressgruppen.FirstOrDefault(ag => ag.CodexID == Adresse.AdressgruppeCodexID);
                if (Adressgruppe == null)
                    throw new ArgumentException("Die Adressgruppe mit der CodexID " + Adresse.AdressgruppeCodexID + " wurde nicht in der Datenbank gefunden.", "Adresse.AdressgruppeCodexID");

                // The loading order matters: AllDocuments needs Adresse and
                // ErlaubteHauptkategorienGefiltertMitAdressgruppe, and AllTemplates needs
                // VorlagenHauptkategorienGefiltertMitAdressgruppe; both throw
                // InvalidOperationException if these are still null.
                AlleHauptkategorien = KategorieDA.LoadHauptkategorien();
                AlleUnterkategorien = KategorieDA.LoadUnterkategorien();
                var erlaubteHauptkategorien = KategorieDA.LoadHauptkategorien(false, Adressgruppe.AdressgruppeGUID);
                ErlaubteHauptkategorienGefiltertMitAdressgruppe = erlaubteHauptkategorien.Where(hk => CodexSSt.ErlaubteHauptkategorienGUIDs.Contains(hk.HauptkategorieGUID)).ToList();
                VorlagenHauptkategorienGefiltertMitAdressgruppe = KategorieDA.LoadHauptkategorien(true, Adressgruppe.AdressgruppeGUID);
                DokumenteUngefiltert = AllDocuments();
                VorlagenUngefiltert = AllTemplates();
                geraete = dbKontext.Geraete.ToList();
            }

            // Removing before adding keeps exactly one subscription when Initialize runs
            // repeatedly.
            DokEditStarter.CodexEditorClosed -= OnCodexEditorClosed;
            DokEditStarter.CodexEditorClosed += OnCodexEditorClosed;
            DokumenteViewerVM.PropertyChanged -= DokumenteViewerVM_PropertyChanged;
            DokumenteViewerVM.PropertyChanged += DokumenteViewerVM_PropertyChanged;

            // The Show methods reuse existing labels and tree items, so these containers are
            // emptied here so that nothing from the previous address survives; the checkout cache
            // is dropped for the same reason.
            DokumenteViewerVM.Documents.Clear();
            grdAuftraege.Children.Clear();
            treeKategorien.Items.Clear();
            treeVorlagenKategorien.Items.Clear();
            _DokumentCheckouts = null;

            ShowKunde(Adressgruppe.Bezeichnung, Adresse);
            ShowAuftraege(DokumenteUngefiltert);
            ShowVorlagenKategorien();
            ShowGeraete(geraete);
            ShowDateiformatFilter(dateiformatFilter);

            // Stops AuftragSelected and KategorieSelected from firing for the programmatic
            // selection below; the host learns the final state from DokumentListeInitialized
            // instead.
            _AuftragSelectedEventEnabled = false;
            _KategorieSelectedEventEnabled = false;

            if (!CodexSSt.HideDokumente)
            {
                // With no order key and the "Alle Aufträge" entry hidden, only the document tree
                // is built. Otherwise SelectAuftrag goes through the order click handler, which
                // builds the tree and selects all documents.
                if (string.IsNullOrEmpty(selektierterAuftragKey) && CodexSSt.HideAlleAuftraegeElement)
                    ShowDokumentKategorien();
                else
                    SelectAuftrag(selektierterAuftragKey);
            }

            if (selektierteKategorieCodexID != null)
            {
                // Cleared so that the check below sees a non-null SelektierteKategorie only if
                // SelectKategorie really found the requested category.
                SelektierteHauptkategorie = null;
                SelektierteUnterkategorie = null;
                // Example: "V" gives kategorieCodexID "" and istVorlage true (all templates); "VX"
                // keeps "VX" and looks it up with istVorlage true; any ID not starting with V is
                // looked up in the documents tab.
                var kategorieCodexID = selektierteKategorieCodexID.Equals("V") ? "" : selektierteKategorieCodexID;
                var istVorlage = selektierteKategorieCodexID.StartsWith("V");
                SelectKategorie(kategorieCodexID, istVorlage);
            }

            // Fallback when no category was requested or the requested one was not found.
            if (selektierteKategorieCodexID == null || SelektierteKategorie == null)
            {
                if (!CodexSSt.HideDokumente)
                {
                    // For these address groups the code first tries "I00" and then falls back to
                    // the all-documents entry if nothing was selected.
                    if (Adressgruppe.CodexID == "K" || Adressgruppe.CodexID == "I") // treeKategorien wird angezeigt
                        SelectKategorie("I00", false);
                    if (SelektierteKategorie == null)
                        SelectKategorie("", false);
                }
                else if (!CodexSSt.HideVorlagen)
                    SelectKategorie("", true);
            }

            _AuftragSelectedEventEnabled = true;
            _KategorieSelectedEventEnabled = true;

            // Visibility and enabled states are reapplied on every Initialize from the current
            // CodexSSt switches and address group.
            HideKopfzeile();
            HideDokumente();
            HideVorlagen();
            HideGeraete();
            HideAdresse();
            HideAuftraege();
            HideKategorieBearbeitung();
            DisableDateiformatFilter();
            DisableDokumentBearbeitung();

            // The view model is created only on the first Initialize and kept afterwards. Its
            // callbacks are lambdas or method groups on this control, so they always read the
            // current fields, also after later Initialize or reload calls.
            if (!(DataContext is DokumentListeVM dokumentListeVM))
            {
                dokumentListeVM = new DokumentListeVM(DokumenteViewerVM);
                dokumentListeVM.CallbackReloadDokumente = ReloadDokumente;
                dokumentListeVM.CallbackReloadDokument = ReloadDokument;
                dokumentListeVM.CallbackHighlightDoksAmGeraet = HighlightDoksAmGeraet;
                dokumentListeVM.CallbackRefreshDokumente = RefreshDokumente;
                dokumentListeVM.CallbackSelektierteGeraete = () => SelektierteGeraete;
                dokumentListeVM.CallbackErlaubteHauptkategorienGefiltertMitAdressgruppe = () => ErlaubteHauptkategorienGefiltertMitAdressgruppe;
                dokumentListeVM.CallbackAlleUnterkategorien = () => AlleUnterkategorien;
                dokumentListeVM.CallbackDokumenteUngefiltert = () => DokumenteUngefiltert;
                dokumentListeVM.CallbackVorlagenUngefiltert = () => VorlagenUngefiltert;
                dokumentListeVM.CallbackIstVorlagenKategorieSelektiert = () => IstVorlagenKategorieSelektiert;
                dokumentListeVM.CallbackVorlagenHauptkategorienGefiltertMitAdressgruppe = () => VorlagenHauptkategorienGefiltertMitAdressgruppe;
                dokumentListeVM.CallbackSuchbegriffFilter = () => txtSuchbegriffFilter.Text;
                dokumentListeVM.CallbackAdresse = () => Adresse;
                dokumentListeVM.CallbackSelektierteHauptkategorie = () => SelektierteHauptkategorie;
                dokumentListeVM.CallbackSelektierteOrdner = () => SelektierteOrdner;
                dokumentListeVM.CallbackSelektierterAuftrag = () => SelektierterAuftrag;
                dokumentListeVM.CallbackSelektierteUnterkategorie = () => SelektierteUnterkategorie;
                DataContext = dokumentListeVM;
            }

            // Reports the state after the initial selection, because the selection events were
            // suppressed above.
            RaiseDokumentListeInitialized(Adresse, Auftraege, SelektierterAuftrag, SelektierteKategorie);
        }

        #endregion public Initialize()

        public void ReInitialize()
        {
            // Re-runs Initialize with the current address, orders, order key, format filter and
            // category. The category selection it makes goes through the click handlers, which
            // clear the search text.
            Initialize(Adresse, Auftraege, SelektierterAuftrag?.Key, txtDateiformatFilter.Text, SelektierteKategorie?.CodexID);
        }

        public void ReloadDokumente()
        {
            // Reloads only the documents and the checkout cache; templates stay as cached.
            using (new DokumentenmanagementEntities())
            {
                DokumenteUngefiltert = AllDocuments();
                _DokumentCheckouts = null;
            }

            RefreshDokumente();
        }

        public void ReloadDokument(string dokumentGUID)
        {
            // One document can sit in the document list, the template list, or both, and each list
            // is reloaded separately.
            var dokUngefDokument = DokumenteUngefiltert.Where(c => c.DokumentGUID == dokumentGUID).ToList();
            var vorlagenUngefDokument = VorlagenUngefiltert.Where(c => c.DokumentGUID == dokumentGUID).ToList();

            if (dokUngefDokument.Count > 0)
                ReloadDokumentIntern(dokumentGUID, false);

            if (vorlagenUngefDokument.Count > 0)
                ReloadDokumentIntern(dokumentGUID, true);

            RefreshDokumente();
        }

        private void ReloadDokumentIntern(string dokumentGUID, bool istVorlage)
        {
            // Works on the cached list itself, not a copy, so the removals and additions below
            // change the cache directly.
            var dokumenteUngefiltert = istVorlage ? VorlagenUngefiltert : DokumenteUngefiltert;
            var dokUngefDokument = dokumenteUngefiltert.Where(c => c.DokumentGUID == dokumentGUID).ToList();

            // Removes every entry of the document (one per folder it is in) before re-adding fresh
            // copies.
            dokumenteUngefiltert.RemoveAll(c => dokUngefDokument.Contains(c));

            foreach (var dok in dokUngefDokument)
            {
                // Each entry is reread by its own ID; entries no longer found in the database stay
                // removed. New entries end up at the end of the list, which does not matter
                // because FilterAndShow sorts.
                var dbDok = DokumentDA.LoadDokumente(true, verzeichnisseDokumenteID: dok.ID).FirstOrDefault();

                if (dbDok != null)
                    dokumenteUngefiltert.Add(dbDok);
            }
        }

        private void RefreshDokumente()
        {
            // Order counts, both trees and then the list are refreshed from the cached lists.
            ShowAuftraege(DokumenteUngefiltert);
            ShowDokumentKategorien();
            ShowVorlagenKategorien();
            FilterAndShow();
        }

        #region HideXxxx

        private void HideKopfzeile()
        {
            grdKopfzeile.Visibility = CodexSSt.HideKopfzeile ? Visibility.Collapsed : Visibility.Visible;
        }

        private void HideDokumente()
        {
            tabitmDokumente.Visibility = CodexSSt.HideDokumente ? Visibility.Collapsed : Visibility.Visible;
        }

        private void HideVorlagen()
        {
            // Templates are shown only when an address group is loaded, the group allows templates
            // and the global switch does not hide them.
            var vorlagenAnzeigen = Adressgruppe != null && Adressgruppe.VorlagenAnzeigen && !CodexSSt.HideVorlagen;
            tabitmVorlagen.Visibility = vorlagenAnzeigen ? Visibility.Visible : Visibility.Collapsed;
        }

        private void HideGeraete()
        {
            // Hiding sets the device row height to 0; this method never sets it back.
            if (CodexSSt.HideGeraete)
                rowGeraete.Height = new GridLength(0);
        }

        private void HideButtons()
        {
            // The print and config buttons follow the flags of the selected main category and are
            // hidden when none is selected; HideButtons runs after each category or folder click.
            btnPrint.Visibility = SelektierteHauptkategorie != null && SelektierteHauptkategorie.DruckenErlaubt ? Visibility.Visible : Visibility.Collapsed;
            btnKonfig.Visibility = SelektierteHauptkategorie != null && SelektierteHauptkategorie.KonfigErlaubt ? Visibility.Visible : Visibility.Collapsed;
            btnAdressSuche.Visibility = CodexSSt.HideAdressSuche ? Visibility.Collapsed : Visibility.Visible;
            btnProjektSuche.Visibility = CodexSSt.HideAuftragsSuche ? Visibility.Collapsed : Visibility.Visible;
            btnDeleteDokument.Visibility = CodexSSt.HideDokumenteLoeschen ? Visibility.Collapsed : Visibility.Visible;
        }

        private void HideAdresse()
        {
            grdAdresse.Visibility = CodexSSt.HideAdresse ? Visibility.Collapsed : Visibility.Visible;
        }

        private void HideAuftraege()
        {
            var auftraegeAnzeigen = !CodexSSt.HideAuftraege && Adressgruppe != null && Adressgruppe.AuftraegeAnzeigen;
            grdAuftrag.Visibility = auftraegeAnzeigen ? Visibility.Visible : Visibility.Collapsed;
        }

        private void HideKategorieBearbeitung()
        {
            btnKategorienBearbeiten.Visibility = CodexSSt.HideKategorieBearbeitung ? Visibility.Collapsed : Visibility.Visible;
            btnVorlagenKategorienBearbeiten.Visibility = CodexSSt.HideKategorieBearbeitung ? Visibility.Collapsed : Visibility.Visible;
        }

        private void HideOrdnerBearbeitung()
        {
            mnuitmOrdnerErstellen.Visibility = CodexSSt.HideOrdnerBearbeitung ? Visibility.Collapsed : Visibility.Visible;
            mnuitmOrdnerLöschen.Visibility = CodexSSt.HideOrdnerBearbeitung ? Visibility.Collapsed : Visibility.Visible;
            mnuitmOrdnerUmbenennen.Visibility = CodexSSt.HideOrdnerBearbeitung ? Visibility.Collapsed : Visibility.Visible;
        }

        #endregion HideXxxx

        #region DisableXxxx

        private void DisableButtons()
        {
            // The three device buttons are enabled whenever the device list has items, whatever is
            // selected.
            btnDokumenteVonGeraet.IsEnabled = lstGeraete.Items.Count > 0;
            btnDokumenteAmGeraet.IsEnabled = lstGeraete.Items.Count > 0;
            btnDokumenteAufGeraet.IsEnabled = lstGeraete.Items.Count > 0;
            // Adding a document is allowed with no folder selected, or when at least one of the
            // grouped folders belongs to the selected order, where "no order" on both sides also
            // counts as a match. Example: folders with keys "A" and null, selected order "A":
            // allowed; no order selected: also allowed through the null folder.
            btnAddDokument.IsEnabled = SelektierteOrdner == null || SelektierteOrdner.Any(c => c.AuftragKey == SelektierterAuftrag?.Key || string.IsNullOrEmpty(c.AuftragKey) && string.IsNullOrEmpty(SelektierterAuftrag?.Key));
        }

        private void DisableOrdnerBearbeitung()
        {
            // Creating a folder follows the same rule as btnAddDokument; renaming and deleting
            // additionally require a selected folder.
            mnuitmOrdnerErstellen.IsEnabled = SelektierteOrdner == null || SelektierteOrdner.Any(c => c.AuftragKey == SelektierterAuftrag?.Key || string.IsNullOrEmpty(c.AuftragKey) && string.IsNullOrEmpty(SelektierterAuftrag?.Key));
            mnuitmOrdnerLöschen.IsEnabled = SelektierteOrdner != null && SelektierteOrdner.Any(c => c.AuftragKey == SelektierterAuftrag?.Key || string.IsNullOrEmpty(c.AuftragKey) && string.IsNullOrEmpty(SelektierterAuftrag?.Key));
            mnuitmOrdnerUmbenennen.IsEnabled = SelektierteOrdner != null && SelektierteOrdner.Any(c => c.AuftragKey == SelektierterAuftrag?.Key || string.IsNullOrEmpty(c.AuftragKey) && string.IsNullOrEmpty(SelektierterAuftrag?.Key));
        }

        private void DisableDateiformatFilter()
        {
            txtDateiformatFilter.IsEnabled = !CodexSSt.DisableDateiformatFilterBearbeitung;
        }

        private void DisableDokumentBearbeitung()
        {
            DokumenteViewerVM.AllowDocumentEditing = !CodexSSt.DisableDokumentBearbeitung;
        }

        #endregion DisableXxxx

        private void ShowGeraete(List<Geraete> geraete)
        {
            // Devices are shown sorted by Bezeichnung; DisableButtons runs right after because the
            // device buttons depend on the item count.
            lstGeraete.ItemsSource = geraete.OrderBy(c => c.Bezeichnung);
            DisableButtons();
        }

        private void ShowDateiformatFilter(string dateiformat)
        {
            txtDateiformatFilter.Text = dateiformat;
        }

        private void ShowKunde(string adressgruppenBezeichnung, CodexSSt.Adresse adresse)
        {
            lblAdressgruppe.Content = adressgruppenBezeichnung;

            // Name, street and "PLZ Ort" are stacked as three labels; the negative top margin
            // pulls the lines closer together.
            var lblAdresse = new StackPanel { Orientation = Orientation.Vertical };
            lblAdresse.Children.Add(new Label { Content = adresse.Name, Margin = new Thickness(0, -2, 0, 0) });
            lblAdresse.Children.Add(new Label { Content = adresse.Strasse, Margin = new Thickness(0, -2, 0, 0) });
            lblAdresse.Children.Add(new Label { Content = adresse.PLZ + " " + adresse.Ort, Margin = new Thickness(0, -2, 0, 0) });
            lblKunde.Content = lblAdresse;
        }

        private void ShowAuftraege(List<VerzeichnisseDokumente> doks)
        {
            StackPanel spAlleAuftraege;

            // The first call creates the panel, and later calls reuse it so that existing order
            // labels keep their click handlers and highlight.
            if (grdAuftraege.Children.Count == 0)
            {
                spAlleAuftraege = new StackPanel { Orientation = Orientation.Vertical };
                grdAuftraege.Children.Add(spAlleAuftraege);
            }
            else
            {
                spAlleAuftraege = grdAuftraege.Children.OfType<StackPanel>().First();
            }

            List<CodexSSt.Auftrag> auftraege = new List<CodexSSt.Auftrag>();

            // The keyless pseudo entry comes first; its empty key is what the count and selection
            // code treat as "all orders".
            if (!CodexSSt.HideAlleAuftraegeElement)
                auftraege.Add(new CodexSSt.Auftrag { Suchbegriff = "Alle Aufträge" });

            Auftraege.ForEach(a => auftraege.Add(a));

            foreach (CodexSSt.Auftrag auftrag in auftraege)
            {
                // Existing labels are found by order key, so a refresh only updates their text.
                Label lblAuftrag = spAlleAuftraege.FindLogicalChildren<Label>().FirstOrDefault(l => ((CodexSSt.Auftrag)l.DataContext).Key == auftrag.Key);

                if (lblAuftrag == null)
                {
                    lblAuftrag = new Label { DataContext = auftrag };
                    lblAuftrag.Margin = new Thickness(2);
                    // With order selection disabled the labels get no click handler; SelectAuftrag
                    // can still call the handler directly.
                    if (!CodexSSt.DisableAuftragSelektierung)
                        lblAuftrag.MouseLeftButtonDown += Lbl_AuftragButtonDown;

                    // Wrapping in a tagged border lets Highlight and ResetAuftraegeHighlight mark
                    // the selected order.
                    Border bor = CreateHighlightBorder(lblAuftrag);
                    spAlleAuftraege.Children.Add(bor);
                }

                int anzahl;
                string auftragsBez;

                // Keyless entry: counts every cached document. Other orders count only documents
                // whose folder carries that order key.
                if (string.IsNullOrEmpty(auftrag.Key))
                {
                    anzahl = doks.Count();
                    auftragsBez = auftrag.Suchbegriff;
                }
                else
                {
                    anzahl = doks.Where(c => c.Verzeichnis != null && c.Verzeichnis.AuftragKey == auftrag.Key).Count();
                    // Example: a repair order with CodexID "X" and Suchbegriff "Y" and 3 matching
                    // documents shows "Reparatur X: Y (3)".
                    auftragsBez = (auftrag.Reparatur ? "Reparatur " : "Projekt ") + auftrag.CodexID + ": " + auftrag.Suchbegriff;
                }

                lblAuftrag.Content = auftragsBez + " (" + anzahl.ToString() + ")";
            }
        }

        private void ShowDokumentKategorien()
        {
            // Uses the documents narrowed to the selected order, and passes address and order keys
            // so that only their folders are loaded.
            if (!CodexSSt.HideDokumente)
                ShowKategorienIntern(false, treeKategorien, ErlaubteHauptkategorienGefiltertMitAdressgruppe, DokumenteGefiltertMitAuftrag, CodexSSt.FirmenNr, Adresse.Key, SelektierterAuftrag?.Key);
        }

        private void ShowVorlagenKategorien()
        {
            // Templates use the unfiltered template list and no address or order key.
            if (!CodexSSt.HideVorlagen)
                ShowKategorienIntern(true, treeVorlagenKategorien, VorlagenHauptkategorienGefiltertMitAdressgruppe, VorlagenUngefiltert, CodexSSt.FirmenNr, null, null);
        }

        private void ShowKategorienIntern(bool vorlagenKategorienAnzeigen, TreeView treeView, List<Hauptkategorien> hauptkategorien,
                                          List<VerzeichnisseDokumente> doks, int firmenNr, string adresseKey, string auftragKey)
        {
            // Copies the list so the inserted virtual entry does not end up in the cached category
            // list.
            var hauptkategorien2 = hauptkategorien.ToList();

            // Der Alle-Dokumente-/Alle-Vorlagen-Eintrag kommt als virtueller Hauptkategorie-Eintrag in die TreeView
            var alleDokumente = new Hauptkategorien
            {
                Bezeichnung = "Alle " + (vorlagenKategorienAnzeigen ? "Vorlagen" : "Dokumente"),
                ID = 0,
                HauptkategorieGUID = "",
                IstVorlage = vorlagenKategorienAnzeigen
            };

            // The virtual entry has ID 0 and an empty GUID; ID 0 is what SelectKategorie(""),
            // FilterAndShow and the context menu check treat as "all".
            hauptkategorien2.Insert(0, alleDokumente);

            foreach (Hauptkategorien hauptkategorie in hauptkategorien2)
            {
                // Existing tree items are matched by category ID, so refreshes keep their
                // expansion and highlight.
                TreeViewItem tviHauptkategorie = treeView.FindLogicalChildren<TreeViewItem>().Where(tvi => tvi.DataContext is Hauptkategorien).FirstOrDefault(tvi => ((Hauptkategorien)tvi.DataContext).ID == hauptkategorie.ID);

                if (tviHauptkategorie == null)
                {
                    tviHauptkategorie = CreateTreeViewItemFor(hauptkategorie);
                    treeView.Items.Add(tviHauptkategorie);
                }

                Label lblHauptkategorie = tviHauptkategorie.FindLogicalChildren<Label>().FirstOrDefault();
                // The virtual entry counts all passed documents; a real main category counts the
                // documents whose folder has its GUID. Example: 10 documents, 4 in category A,
                // gives "Alle Dokumente (10)" and "A (4)".
                var anzahl = hauptkategorie.ID == 0 ? doks.Count() : doks.Where(d => d.Verzeichnis != null && d.Verzeichnis.HauptkategorieGUID == hauptkategorie.HauptkategorieGUID).Count();
                lblHauptkategorie.Content = hauptkategorie.Bezeichnung + " (" + anzahl.ToString() + ")";

                foreach (Unterkategorien unterkategorie in hauptkategorie.Unterkategorien)
                {
                    TreeViewItem tviUnterkategorie = tviHauptkategorie.FindLogicalChildren<TreeViewItem>().Where(tvi => tvi.DataContext is Unterkategorien).FirstOrDefault(tvi => ((Unterkategorien)tvi.DataContext).ID == unterkategorie.ID);

                    if (tviUnterkategorie == null)
                    {
                        tviUnterkategorie = CreateTreeViewItemFor(unterkategorie);
                        tviHauptkategorie.Items.Add(tviUnterkategorie);
                    }

                    Label lblUnterkategorie = tviUnterkategorie.FindLogicalChildren<Label>().FirstOrDefault();
                    anzahl = doks.Where(d => d.Verzeichnis != null && d.Verzeichnis.UnterkategorieGUID == unterkategorie.UnterkategorieGUID).Count();
                    lblUnterkategorie.Content = unterkategorie.Bezeichnung + " (" + anzahl.ToString() + ")";

                    // Subcategory folders are reread from the database on every refresh and then
                    // rebuilt by ShowOrdner.
                    List<Verzeichnisse> dbUnterkategorienOrdner = VerzeichnisDA.LoadUnterkategorienOrdner(firmenNr, unterkategorie.UnterkategorieGUID, adresseKey, auftragKey);
                    ShowOrdner(doks, dbUnterkategorienOrdner, tviUnterkategorie, auftragKey);
                }

                // Only real main categories get folders directly below them; the virtual entry has
                // none.
                if (hauptkategorie.ID != 0)
                {
                    List<Verzeichnisse> dbHauptkategorienOrdner = VerzeichnisDA.LoadHauptkategorienOrdner(firmenNr, hauptkategorie.HauptkategorieGUID, adresseKey, auftragKey);
                    ShowOrdner(doks, dbHauptkategorienOrdner, tviHauptkategorie, auftragKey);
                }
            }
        }

        private void ShowOrdner(List<VerzeichnisseDokumente> doks, List<Verzeichnisse> ordner, TreeViewItem tviParent, string auftragKey)
        {
            // Existing folder items are removed and rebuilt on every call, so newly built folder
            // items start collapsed; ToList avoids changing Items while enumerating it.
            foreach (TreeViewItem tviOrdner in tviParent.Items.OfType<TreeViewItem>().Where(tvi => tvi.DataContext is List<Verzeichnisse>).ToList())
            {
                tviParent.Items.Remove(tviOrdner);
            }

            // Nach Ordnerbezeichnung gruppieren
            foreach (var verzeichnisOrdner in ordner.GroupBy(o => o.OrdnerBezeichnung, StringComparer.OrdinalIgnoreCase))
            {
                // Folders with the same name, ignoring letter case (for example one for an order
                // and one without), are merged into one tree item carrying the whole group.
                var verzeichnisseOrdner = verzeichnisOrdner.ToList();
                TreeViewItem tviOrdner = CreateTreeViewItemFor(verzeichnisseOrdner);
                tviParent.Items.Add(tviOrdner);

                tviOrdner.DataContext = verzeichnisseOrdner;

                Label lblOrdner = tviOrdner.FindLogicalChildren<Label>().FirstOrDefault();
                var ordnerGUIDs = verzeichnisseOrdner.Select(o => o.VerzeichnisGUID).ToList();
                // The count covers documents in every grouped folder and in all their nested
                // subfolders.
                var unterordnerGUIDs = verzeichnisseOrdner.SelectMany(o => o.UnterVerzeichnisseRekursiv).Select(o => o.VerzeichnisGUID).ToList();
                ordnerGUIDs.AddRange(unterordnerGUIDs);
                var anzahl = doks.Where(d => ordnerGUIDs.Contains(d.VerzeichnisGUID)).Count();
                lblOrdner.Content = verzeichnisseOrdner[0].OrdnerBezeichnung + " (" + anzahl.ToString() + ")";

                // Groups containing no folder of the current order (or, with no order, no folder
                // without order key) are shown at 60% opacity but stay clickable.
                var highlight = verzeichnisseOrdner.Any(c => c.AuftragKey == auftragKey || string.IsNullOrEmpty(c.AuftragKey) && string.IsNullOrEmpty(auftragKey));
                lblOrdner.FindLogicalParent<Border>().Opacity = highlight ? 1.0 : 0.6;

                var unterOrdner = verzeichnisseOrdner.SelectMany(o => o.UnterVerzeichnisse).ToList();
                // Recurses with the subfolders of all grouped folders, so nested folders are
                // merged by name in the same way.
                ShowOrdner(doks, unterOrdner, tviOrdner, auftragKey);
            }

            // A parent left without children is collapsed.
            if (tviParent.Items.Count == 0 && tviParent.IsExpanded)
                tviParent.IsExpanded = false;
        }

        private TreeViewItem CreateTreeViewItemFor(Hauptkategorien hauptkategorie)
        {
            StackPanel stpHauptkategorie = new StackPanel { Orientation = Orientation.Horizontal };
            // The main category is shown as a Button holding the icon and a label whose text
            // ShowKategorienIntern fills in later.
            stpHauptkategorie.Children.Add(hauptkategorie.Icon.ByteArrayToImage());
            Label lblHauptkategorie = new Label { Margin = new Thickness(2) };
            stpHauptkategorie.Children.Add(lblHauptkategorie);

            Button btnHauptkategorie = new Button();
            btnHauptkategorie.HorizontalContentAlignment = HorizontalAlignment.Left;

            btnHauptkategorie.Content = stpHauptkategorie;
            btnHauptkategorie.Click += btnHauptkategorie_Click;
            // The right button goes to the same handler so a right click selects the category
            // before the context menu opens; the handler toggles expansion only for a real Click.
            btnHauptkategorie.MouseRightButtonDown += btnHauptkategorie_Click;

            Border borHauptkategorie = CreateHighlightBorder(btnHauptkategorie);

            TreeViewItem tviHauptKategorie = new TreeViewItem
            {
                DataContext = hauptkategorie,
                HorizontalContentAlignment = HorizontalAlignment.Stretch,
                Header = borHauptkategorie,
            };

            return tviHauptKategorie;
        }

        private TreeViewItem CreateTreeViewItemFor(Unterkategorien unterkategorie)
        {
            StackPanel stpUnterkategorie = new StackPanel() { Orientation = Orientation.Horizontal };
            stpUnterkategorie.Children.Add(unterkategorie.Icon.ByteArrayToImage());
            Label lblUnterkategorie = new Label() { Margin = new Thickness(2) };
            // Right clicks use the same handler; it toggles expansion only when ChangedButton is
            // Left.
            lblUnterkategorie.MouseLeftButtonDown += lblUnterkategorie_MouseLeftButtonDown;
            lblUnterkategorie.MouseRightButtonDown += lblUnterkategorie_MouseLeftButtonDown;
            stpUnterkategorie.Children.Add(lblUnterkategorie);
            Border borUnterkategorie = CreateHighlightBorder(stpUnterkategorie);

            TreeViewItem tviUnterkategorie = new TreeViewItem
            {
                DataContext = unterkategorie,
                HorizontalContentAlignment = HorizontalAlignment.Stretch
            };

            // Vermeidet die graue Umrandung
            tviUnterkategorie.Selected += (sender, e) => ((TreeViewItem) sender).IsSelected = false;
            tviUnterkategorie.Header = borUnterkategorie;
            return tviUnterkategorie;
        }

        private TreeViewItem CreateTreeViewItemFor(List<Verzeichnisse> ordner)
        {
            StackPanel stpOrdner = new StackPanel() { Orientation = Orientation.Horizontal };
            Image img = new Image { Width = 16, Height = 16 };
            // Folders start with the closed icon; the Expanded and Collapsed handlers below swap
            // it.
            img.Source = (BitmapImage)FindResource("imgFolderClosed");
            stpOrdner.Children.Add(img);
            Label lblOrdner = new Label() { Margin = new Thickness(2) };
            lblOrdner.MouseLeftButtonDown += lblOrdner_MouseLeftButtonDown;
            lblOrdner.MouseRightButtonDown += lblOrdner_MouseLeftButtonDown;
            stpOrdner.Children.Add(lblOrdner);
            Border borOrdner = CreateHighlightBorder(stpOrdner);

            TreeViewItem tviOrdner = new TreeViewItem
            {
                DataContext = ordner,
                HorizontalContentAlignment = HorizontalAlignment.Stretch
            };
            // Vermeidet die graue Umrandung
            tviOrdner.Selected += (sender, e) => ((TreeViewItem) sender).IsSelected = false;
            // Expanded and Collapsed bubble up from nested folder items, so the OriginalSource
            // check makes only the folder's own state change its icon.
            tviOrdner.Collapsed += (sender, e) => { if (e.OriginalSource == tviOrdner) img.Source = (BitmapImage)FindResource("imgFolderClosed"); };
            tviOrdner.Expanded += (sender, e) => { if (e.OriginalSource == tviOrdner) img.Source = (BitmapImage)FindResource("imgFolderOpen"); };
            tviOrdner.Header = borOrdner;
            return tviOrdner;
        }

        private List<VerzeichnisseDokumente> DokumenteGefiltertMitAuftrag
        {
            get
            {
                // Without a selected order the cached list itself is returned; otherwise a new
                // list with documents in folders of that order.
                if (SelektierterAuftrag == null)
                    return DokumenteUngefiltert;

                return DokumenteUngefiltert.Where(c => c.Verzeichnis != null && c.Verzeichnis.AuftragKey == SelektierterAuftrag.Key).ToList();
            }
        }

        private void Lbl_AuftragButtonDown(object sender, MouseButtonEventArgs e)
        {
            // The event args may be null when SelectAuftrag calls this method.
            Label lblAuftrag = (Label)sender;
            CodexSSt.Auftrag auftrag = (CodexSSt.Auftrag)lblAuftrag.DataContext;
            // The keyless entry becomes null, meaning all orders.
            SelektierterAuftrag = string.IsNullOrEmpty(auftrag.Key) ? null : auftrag;
            RaiseAuftragSelected(SelektierterAuftrag);
            // The document tree is rebuilt first so its counts and folders match the new order.
            ShowDokumentKategorien();
            SelectKategorie("", false); // dazu muss ShowDokumentKategorien() schon gelaufen sein, wegen den Kategorie-Treeviews
            ResetAuftraegeHighlight();
            if (!CodexSSt.DisableAuftragSelektierung)
                Highlight(lblAuftrag);
        }

        /// <summary>
        /// Handles both the Click and the right mouse button of a main category button, and is
        /// called with null args by SelectHauptkategorie and the Collapsed handler.
        /// </summary>
        private void btnHauptkategorie_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                FrameworkElement fe = (FrameworkElement)sender;
                Hauptkategorien hauptkategorie = (Hauptkategorien)fe.DataContext;
                // Choosing a main category drops any subcategory and folder selection.
                SelektierteUnterkategorie = null;
                SelektierteHauptkategorie = hauptkategorie;
                SelektierteOrdner = null;

                var selektierteKategorie = SelektierteKategorie;

                // Remembered per tab for restoring when the user switches tabs.
                if (selektierteKategorie?.IstVorlage == true)
                    ZuletztSelektierteVorlagenKategorie = selektierteKategorie;
                if (selektierteKategorie?.IstVorlage == false)
                    ZuletztSelektierteDokumentenKategorie = selektierteKategorie;

                RaiseKategorieSelected(selektierteKategorie);

                ResetKategorienHighlight();
                Highlight(fe);
                // Every category choice clears the search box and tells the host about the empty
                // search.
                txtSuchbegriffFilter.Text = "";
                RaiseSuchbegriffChanged(txtSuchbegriffFilter.Text, chkVolltextsuche.IsChecked == true);
                FilterAndShow();
                HideButtons();
                DisableButtons();

                // Expansion toggles only on a real left click: null args (programmatic) and right
                // clicks leave it unchanged. The toggle expands a collapsed item that has
                // children, collapses an expanded one, and keeps an item without children
                // collapsed.
                if (e != null && e.RoutedEvent == ButtonBase.ClickEvent)
                {
                    TreeViewItem tvi = fe.FindLogicalParent<TreeViewItem>();
                    tvi.IsExpanded = tvi.Items.Count != 0 && !tvi.IsExpanded;
                }
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "", MsgButton.OK);
            }
        }

        private void lblUnterkategorie_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
                FrameworkElement fe = (FrameworkElement)sender;
                Unterkategorien unterkategorie = (Unterkategorien)fe.DataContext;
                SelektierteUnterkategorie = unterkategorie;
                // The main category is taken from the subcategory, so SelektierteKategorie returns
                // the subcategory while FilterAndShow still narrows by both.
                SelektierteHauptkategorie = unterkategorie?.Hauptkategorie;
                SelektierteOrdner = null;

                var selektierteKategorie = SelektierteKategorie;

                if (selektierteKategorie?.IstVorlage == true)
                    ZuletztSelektierteVorlagenKategorie = selektierteKategorie;
                if (selektierteKategorie?.IstVorlage == false)
                    ZuletztSelektierteDokumentenKategorie = selektierteKategorie;

                RaiseKategorieSelected(selektierteKategorie);

                ResetKategorienHighlight();
                Highlight(fe);
                txtSuchbegriffFilter.Text = "";
                RaiseSuchbegriffChanged(txtSuchbegriffFilter.Text, chkVolltextsuche.IsChecked == true);
                FilterAndShow();
                HideButtons();
                DisableButtons();

                // Same toggle rule as for main categories; right clicks and null args do not
                // toggle.
                if (e != null && e.ChangedButton == MouseButton.Left)
                {
                    TreeViewItem tvi = fe.FindLogicalParent<TreeViewItem>();
                    tvi.IsExpanded = tvi.Items.Count != 0 && !tvi.IsExpanded;
                }
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "", MsgButton.OK);
            }
        }

        private void lblOrdner_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
                FrameworkElement fe = (FrameworkElement)sender;
                List<Verzeichnisse> ordner = (List<Verzeichnisse>)fe.DataContext;
                // The first folder of the merged group supplies the categories; the group shares
                // its name, not necessarily its categories.
                Verzeichnisse ordner1 = ordner[0];
                var selectedKategorieVorher = SelektierteKategorie?.KategorieGUID;
                SelektierteUnterkategorie = ordner1.Unterkategorie;
                SelektierteHauptkategorie = ordner1.Hauptkategorie;

                var selektierteKategorie = SelektierteKategorie;

                // KategorieSelected is raised only when the category GUID changes, so clicking
                // folders inside the same category does not raise it again.
                if (selektierteKategorie != null && selektierteKategorie.KategorieGUID != selectedKategorieVorher)
                {
                    if (selektierteKategorie?.IstVorlage == true)
                        ZuletztSelektierteVorlagenKategorie = selektierteKategorie;
                    if (selektierteKategorie?.IstVorlage == false)
                        ZuletztSelektierteDokumentenKategorie = selektierteKategorie;

                    RaiseKategorieSelected(selektierteKategorie);
                }

                // Set after the category comparison; FilterAndShow then narrows the list to this
                // group and its subfolders.
                SelektierteOrdner = ordner;
                ResetKategorienHighlight();
                Highlight(fe);
                txtSuchbegriffFilter.Text = "";
                RaiseSuchbegriffChanged(txtSuchbegriffFilter.Text, chkVolltextsuche.IsChecked == true);
                FilterAndShow();
                HideButtons();
                DisableButtons();

                if (e != null && e.ChangedButton == MouseButton.Left)
                {
                    TreeViewItem tvi = fe.FindLogicalParent<TreeViewItem>();
                    tvi.IsExpanded = tvi.Items.Count != 0 && !tvi.IsExpanded;
                }
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "", MsgButton.OK);
            }
        }

        private Border CreateHighlightBorder(UIElement child)
        {
            // Starts with thickness 0 (not highlighted); Highlight sets it to 2.
            return new Border
            {
                BorderBrush = (Brush)FindResource("HighlightBorderBrush"),
                BorderThickness = new Thickness(0),
                CornerRadius = new CornerRadius(2),
                Tag = HighlightBorderTag,
                Child = child
            };
        }

        private void ResetKategorienHighlightIntern(TreeView treeView)
        {
            // Clears highlights only on tagged borders in the given tree.
            foreach (Border border in treeView.FindLogicalChildren<Border>().Where(b => Equals(b.Tag, HighlightBorderTag)))
                border.BorderThickness = new Thickness(0);
        }

        private void ResetKategorienHighlight()
        {
            // Both trees are reset so that only one category or folder is highlighted across the
            // two tabs.
            ResetKategorienHighlightIntern(treeKategorien);
            ResetKategorienHighlightIntern(treeVorlagenKategorien);
        }

        private void ResetAuftraegeHighlight()
        {
            foreach (Border border in grdAuftraege.FindLogicalChildren<Border>().Where(b => Equals(b.Tag, HighlightBorderTag)))
                border.BorderThickness = new Thickness(0);
        }

        public void SelectAuftrag(string auftragKey)
        {
            ResetAuftraegeHighlight();
            // A null key is searched as an empty key; when no label matches, nothing is selected
            // and the order highlight stays cleared.
            var auftragSearchKey = auftragKey ?? "";
            Label lblAuftragToBeSelected = grdAuftraege.FindLogicalChildren<Label>().FirstOrDefault(l => string.Equals(((CodexSSt.Auftrag)l.DataContext).Key, auftragSearchKey));
            if (lblAuftragToBeSelected != null)
                Lbl_AuftragButtonDown(lblAuftragToBeSelected, null);
        }

        public void SelectKategorie(string kategorieCodexID, bool istVorlage)
        {
            // The tab is switched first; changing the index can raise
            // tabKategorien_SelectionChanged, which selects the remembered category of that tab
            // before this method continues with its own choice.
            tabKategorien.SelectedIndex = istVorlage ? TabIndexVorlagen : TabIndexDokumente;

            // An empty or null ID selects the virtual "all" entry with ID 0.
            if (string.IsNullOrEmpty(kategorieCodexID))
            {
                SelectHauptkategorie(0, istVorlage);
                return;
            }

            // Subcategory codes are checked before main category codes; the found ID is then
            // searched only in the tree chosen by istVorlage, and nothing is selected if it is not
            // there.
            var unterkategrie = AlleUnterkategorien.FirstOrDefault(uk => string.Equals(uk.CodexID, kategorieCodexID));

            if (unterkategrie != null)
            {
                SelectUnterkategorie(unterkategrie.ID, istVorlage);
                return;
            }

            var hauptkategrie = AlleHauptkategorien.FirstOrDefault(hk => string.Equals(hk.CodexID, kategorieCodexID));

            if (hauptkategrie != null)
                SelectHauptkategorie(hauptkategrie.ID, istVorlage);
        }

        private void SelectHauptkategorie(long hauptkategorieID, bool istVorlage)
        {
            ResetKategorienHighlight();
            // Picks the main category item by ID in the requested tree and clicks its button with
            // null args, so expansion is not toggled.
            TreeViewItem tviHauptkategorien = istVorlage ? treeVorlagenKategorien.FindLogicalChildren<TreeViewItem>().Where(tvi => tvi.DataContext is Hauptkategorien).FirstOrDefault(tvi => ((Hauptkategorien)tvi.DataContext).ID == hauptkategorieID) : treeKategorien.FindLogicalChildren<TreeViewItem>().Where(tvi => tvi.DataContext is Hauptkategorien).FirstOrDefault(tvi => ((Hauptkategorien)tvi.DataContext).ID == hauptkategorieID);

            if (tviHauptkategorien != null)
            {
                Button btnHauptkategorie = tviHauptkategorien.FindLogicalChildren<Button>().FirstOrDefault();
                btnHauptkategorie_Click(btnHauptkategorie, null);
            }
        }

        private void SelectUnterkategorie(long unterkategorieID, bool istVorlage)
        {
            ResetKategorienHighlight();
            TreeView treeView = istVorlage ? treeVorlagenKategorien : treeKategorien;
            // The found item is a subcategory item, despite the variable name.
            TreeViewItem tviHauptkategorien = treeView.FindLogicalChildren<TreeViewItem>().Where(tvi => tvi.DataContext is Unterkategorien).FirstOrDefault(tvi => ((Unterkategorien)tvi.DataContext).ID == unterkategorieID);

            if (tviHauptkategorien != null)
            {
                Unterkategorien unterkategorie = (Unterkategorien)tviHauptkategorien.DataContext;

                // TreeViewItem der Hauptkategorie expanden
                treeView.FindLogicalChildren<TreeViewItem>().Where(tvi => tvi.DataContext is Hauptkategorien).FirstOrDefault(tvi => ((Hauptkategorien)tvi.DataContext).HauptkategorieGUID == unterkategorie.HauptkategorieGUID).IsExpanded = true;

                // The parent main category item, found by GUID, has been expanded so the
                // subcategory is visible; then its label handler runs with null args.
                Label lblUnterkategorie = tviHauptkategorien.FindLogicalChildren<Label>().FirstOrDefault();
                lblUnterkategorie_MouseLeftButtonDown(lblUnterkategorie, null);
            }
        }

        private void Highlight(FrameworkElement element)
        {
            // Walks up to the nearest Border: directly for order labels and category buttons, and
            // through the StackPanel for subcategory and folder labels.
            Border bor = element.FindLogicalParent<Border>();

            if (bor != null && Equals(bor.Tag, HighlightBorderTag))
                bor.BorderThickness = new Thickness(2);
        }

        private List<VerzeichnisseDokumente> AllDocuments()
        {
            // Preconditions: a company number, an address and the allowed category list must be
            // set before documents can load.
            if (CodexSSt.FirmenNr == 0)
                throw new InvalidOperationException("CodexSSt.FirmenNr == 0");
            if (Adresse == null)
                throw new InvalidOperationException("Adresse == null");
            if (ErlaubteHauptkategorienGefiltertMitAdressgruppe == null)
                throw new InvalidOperationException("ErlaubteHauptkategorienGefiltertMitAdressgruppe == null");

            var test = ErlaubteHauptkategorienGefiltertMitAdressgruppe.Select(hk => hk.HauptkategorieGUID).ToList();
            // Loads the address's document entries for the allowed main category GUIDs and then
            // reads the folder structure for the same entries and categories.
            List<VerzeichnisseDokumente> verzDoks = DokumentDA.LoadDokumente(true, erlaubteHauptkategorienGUIDs: test, firmenNr: CodexSSt.FirmenNr, adresseKey: Adresse.Key);
            DokumentDA.VerzeichnisStrukturEinlesen(verzDoks, Adresse.Key, ErlaubteHauptkategorienGefiltertMitAdressgruppe.Select(hk => hk.HauptkategorieGUID).ToList());
            return verzDoks;
        }

        private List<VerzeichnisseDokumente> AllTemplates()
        {
            if (CodexSSt.FirmenNr == 0)
                throw new InvalidOperationException("CodexSSt.FirmenNr == 0");
            if (VorlagenHauptkategorienGefiltertMitAdressgruppe == null)
                throw new InvalidOperationException("VorlagenHauptkategorienGefiltertMitAdressgruppe == null");

            // Loads templates by category and company number only, without an address; the folder
            // structure is read with a null address key.
            List<VerzeichnisseDokumente> verzDoks = DokumentDA.LoadDokumente(true, erlaubteHauptkategorienGUIDs: VorlagenHauptkategorienGefiltertMitAdressgruppe.Select(hk => hk.HauptkategorieGUID).ToList(), firmenNr: CodexSSt.FirmenNr);
            DokumentDA.VerzeichnisStrukturEinlesen(verzDoks, null, VorlagenHauptkategorienGefiltertMitAdressgruppe.Select(hk => hk.HauptkategorieGUID).ToList());
            return verzDoks;
        }

        private void FilterAndShow()
        {
            // Templates ignore the selected order; documents start already narrowed to it.
            IEnumerable<VerzeichnisseDokumente> dokumente = IstVorlagenKategorieSelektiert ? VorlagenUngefiltert : DokumenteGefiltertMitAuftrag;

            // Entries without a document or folder are never shown.
            dokumente = dokumente.Where(c => c.Dokument != null && c.Verzeichnis != null);

            if (!string.IsNullOrEmpty(txtSuchbegriffFilter.Text))
            {
                // Matching is case-insensitive through OrdinalIgnoreCase. Whitespace-only input
                // trims to an empty string, which matches every entry whose Bezeichnung is not
                // null.
                string txt = txtSuchbegriffFilter.Text.ToLower().Trim();

                // Matches if any of name, keywords, file name or creator contains the text; the
                // stored full text is searched only with the full-text checkbox ticked.
                dokumente = dokumente.Where(c =>
                                            c.Dokument.Bezeichnung?.IndexOf(txt, StringComparison.OrdinalIgnoreCase) >= 0
                                            || c.Dokument.Schlagworte?.IndexOf(txt, StringComparison.OrdinalIgnoreCase) >= 0
                                            || c.Dokument.Filename?.IndexOf(txt, StringComparison.OrdinalIgnoreCase) >= 0
                                            || c.Dokument.ErstelltDurch?.IndexOf(txt, StringComparison.OrdinalIgnoreCase) >= 0
                                            || chkVolltextsuche.IsChecked == true && c.Dokument.Volltext?.IndexOf(txt, StringComparison.OrdinalIgnoreCase) >= 0
                                     ).ToList();
            }

            DateTime? datumVon = raddtpDatumVon.SelectedDate;

            // The from-date is inclusive from midnight; with any date filter set, documents
            // without ErstelltAm are dropped.
            if (datumVon != null)
                dokumente = dokumente.Where(c => c.Dokument.ErstelltAm != null && c.Dokument.ErstelltAm.Value >= datumVon.Value.Date).ToList();

            DateTime? datumBis = raddtpDatumBis.SelectedDate;

            // The to-date covers the whole day: for a to-date of the 5th the cut-off is midnight
            // at the start of the 6th.
            if (datumBis != null)
                dokumente = dokumente.Where(c => c.Dokument.ErstelltAm != null && c.Dokument.ErstelltAm.Value < datumBis.Value.Date.AddDays(1)).ToList();

            if (!string.IsNullOrEmpty(txtDateiformatFilter.Text))
            {
                // Example: "pdf, .docx ," gives ["pdf", ".docx"], so file names ending in either
                // (any case) pass; entries without a file name never pass.
                var fileExts = txtDateiformatFilter.Text.Split(',').Select(fileExt => fileExt.Trim()).Where(fileExt => !string.IsNullOrEmpty(fileExt)).ToList();

                if (fileExts.Count > 0)
                {
                    var predicate = PredicateBuilder.New<VerzeichnisseDokumente>();

                    foreach (var fileExt in fileExts)
                    {
                        // Each extension is OR-ed onto the LinqKit predicate, so one matching
                        // ending is enough.
                        predicate = predicate.Or(c => !string.IsNullOrEmpty(c.Dokument.Filename) && c.Dokument.Filename.EndsWith(fileExt, StringComparison.OrdinalIgnoreCase));
                    }

                    dokumente = dokumente.Where(predicate);
                }
            }

            if (SelektierterAuftrag != null && !IstVorlagenKategorieSelektiert)
                dokumente = dokumente.Where(c => c.Verzeichnis.AuftragKey == SelektierterAuftrag.Key).ToList();

            // ID 0 (the virtual "all" entry) skips the category filters.
            if (SelektierteHauptkategorie != null && SelektierteHauptkategorie.ID != 0)
                dokumente = dokumente.Where(c => c.Verzeichnis.HauptkategorieGUID == SelektierteHauptkategorie.HauptkategorieGUID).ToList();

            if (SelektierteUnterkategorie != null && SelektierteUnterkategorie.ID != 0)
                dokumente = dokumente.Where(c => c.Verzeichnis.UnterkategorieGUID == SelektierteUnterkategorie.UnterkategorieGUID).ToList();

            if (SelektierteOrdner != null)
            {
                // The folder filter covers all folders of the merged group and every nested
                // subfolder.
                var ordnerGUIDs = SelektierteOrdner.Select(o => o.VerzeichnisGUID).ToList();
                var unterordnerGUIDs = SelektierteOrdner.SelectMany(o => o.UnterVerzeichnisseRekursiv).Select(o => o.VerzeichnisGUID).ToList();
                ordnerGUIDs.AddRange(unterordnerGUIDs);
                dokumente = dokumente.Where(c => ordnerGUIDs.Contains(c.VerzeichnisGUID)).ToList();
            }

            dokumente = dokumente.OrderBy(c => c.Dokument.Bezeichnung).ToList();

            // Die selektierten Elemente müssen einzeln herausgefunden werden
            var selektiertesDokumentGUID = DokumenteViewerVM.SelectedDocument == null ? "" : DokumenteViewerVM.SelectedDocument.DokumentGUID;
            // Selection and ticks are captured before the viewer list is cleared, then restored by
            // GUID on the new view models.
            var selektierteDokumenteGUIDs = DokumenteViewerVM.Documents.Where(c => c.IstSelektiert).Select(c => c.DokumentGUID).ToList();

            DokumenteViewerVM.Documents.Clear();
            var computerName = Environment.MachineName;
            var documents = new List<DokumenteVM>();

            foreach (var verzDok in dokumente)
            {
                var dokVM = new DokumenteVM(verzDok, CodexSSt.AngemeldeterUser, computerName);
                dokVM.IstSelektiert = selektierteDokumenteGUIDs.Contains(dokVM.DokumentGUID);
                // The checkout is looked up in the lazy cache, so the first FilterAndShow after a
                // reset queries the checkout table.
                dokVM.DokumentCheckout = DokumentCheckouts.FirstOrDefault(c => c.DokumentGUID == dokVM.DokumentGUID);
                documents.Add(dokVM);
            }

            // The collection is replaced by a new instance rather than filled item by item.
            DokumenteViewerVM.Documents = new System.Collections.ObjectModel.ObservableCollection<DokumenteVM>(documents);
            DokumenteViewerVM.SelectedDocument = DokumenteViewerVM.Documents.FirstOrDefault(c => c.DokumentGUID == selektiertesDokumentGUID);

            // Device highlighting is reapplied because the view models are new.
            HighlightDoksAmGeraet();
        }

        private void HighlightDoksAmGeraet()
        {
            var Documents = DokumenteViewerVM.Documents;
            List<Geraete> selektierteGeraete = SelektierteGeraete;

            List<string> dokGUIDs = new List<string>();

            // One query per selected device; with no device selected the GUID list stays empty and
            // every shown document loses its highlight.
            using (var dbContext = new DokumentenmanagementEntities())
            {
                foreach (Geraete geraet in selektierteGeraete)
                {
                    var geraetDoks = dbContext.GeraeteDokumente.Where(c => c.GeraetGUID == geraet.GeraetGUID).ToList();
                    dokGUIDs.AddRange(geraetDoks.Select(c => c.DokumentGUID));
                    // Duplicates are removed after each device, so a document on several devices
                    // is listed once.
                    dokGUIDs = dokGUIDs.Distinct().ToList();
                }
            }

            foreach (var doks in Documents)
            {
                if (dokGUIDs.Contains(doks.DokumentGUID))
                    doks.Highlighted = true;
                else
                    doks.Highlighted = false;
            }
        }

        #region Events

        #region Document Events

        private void btnDeleteDokument_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Deletion works on ticked documents, not on the single selected one.
                var Documents = DokumenteViewerVM.Documents;
                List<VerzeichnisseDokumente> doks = null;

                if (Documents != null)
                {
                    doks = Documents.Where(c => c.IstSelektiert).Select(c => c.Model).ToList();
                }

                if (doks.Count == 0)
                {
                    Message.Instance.ShowMsg("Bitte haken Sie mindestens ein Dokument an, um die Dokumente zu löschen.", "Achtung", MsgButton.OK);

                    return;
                }

                using (var dbContext = new DokumentenmanagementEntities())
                {
                    // If any ticked document is checked out, the whole deletion stops before
                    // anything is deleted, naming the first such document.
                    foreach (var dok in doks)
                    {
                        var ausgecheckt = dbContext.DokumentCheckout.FirstOrDefault(c => c.DokumentGUID == dok.DokumentGUID);

                        if (ausgecheckt != null)
                        {
                            var msg = "Folgendes Dokument kann nicht gelöscht werden, weil es durch den Benutzer " + ausgecheckt.AusgechecktDurch + " am Rechner "
                                      + ausgecheckt.Computer + " ausgecheckt wurde:"
                                      + Environment.NewLine + Environment.NewLine
                                      + "Bezeichnung: " + (dok.Dokument == null ? "" : dok.Dokument.Bezeichnung) + Environment.NewLine
                                      + "Schlagworte: " + (dok.Dokument == null ? "" : dok.Dokument.Schlagworte);
                            Message.Instance.ShowMsg(msg, "Achtung", MsgButton.OK);

                            return;
                        }
                    }
                }

                // At most this many documents are listed in the confirmation. Example: 20 ticked
                // lists 15 numbered entries plus "und weitere 5 Dokumente ...".
                int zeigeAnzahl = 15;

                var msg2 = "Wollen Sie jetzt " + (doks.Count > 1 ? "die folgenden " + doks.Count.ToString() + " Dokumente" : "das folgende Dokument") + " löschen?" + Environment.NewLine + Environment.NewLine;
                var docs = doks.Take(zeigeAnzahl).Select((c, i) => $"{(doks.Count > 1 ? (i + 1).ToString() + "." : "   ")} Bezeichnung: {(c.Dokument == null ? "" : c.Dokument.Bezeichnung)}{Environment.NewLine}    Schlagworte: {(c.Dokument == null ? "" : c.Dokument.Schlagworte)}");
                msg2 += string.Join(Environment.NewLine, docs);

                if (doks.Count > zeigeAnzahl)
                    msg2 += Environment.NewLine + "und weitere " + (doks.Count - zeigeAnzahl).ToString() + " Dokumente ...";

                // The dialog defaults to No, so only an explicit Yes deletes.
                var result = Message.Instance.ShowMsg(msg2, "Frage", MsgButton.YesNo, MsgImage.Question, MsgResult.No);

                if (result != MsgResult.Yes)
                    return;

                foreach (var dok in doks)
                {
                    // Each entry is deleted in its own folder, then removed from both caches by
                    // entry ID.
                    DokumentDA.DeleteDokumentAt(dok.DokumentGUID, dok.VerzeichnisGUID);
                    DokumenteUngefiltert.Remove(DokumenteUngefiltert.FirstOrDefault(c => c.ID == dok.ID));
                    VorlagenUngefiltert.Remove(VorlagenUngefiltert.FirstOrDefault(c => c.ID == dok.ID));
                }

                RefreshDokumente();
                Message.Instance.ShowMsg((doks.Count > 1 ? "Dokumente" : "Dokument") + " gelöscht.", "Löschen erfolgreich", MsgButton.OK);
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Löschen der Dokumente.", MsgButton.OK);
                // Refreshing after an error shows whatever was already deleted before the failure.
                RefreshDokumente();
            }
        }

        private void ucDokumenteViewer_DokumentDoubleClicked(DokumenteVM dokument)
        {
            try
            {
                // A null document from the viewer does nothing.
                if (dokument != null)
                {
                    ShowFile(dokument.Model.Dokument);
                }
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Öffnen des Dokuments.", MsgButton.OK);
            }
        }

        private void btnOeffnen_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (DokumenteViewerVM.SelectedDocument != null)
                {
                    ShowFile(DokumenteViewerVM.SelectedDocument.Dokument);
                }
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Öffnen des Dokuments.", MsgButton.OK);
            }
        }

        private void ShowFile(Dokumente dok)
        {
            // Passes only the GUID, or null when there is no document; the starter raises
            // CodexEditorClosed later.
            DokEditStarter.EditDokument(dok?.DokumentGUID);
        }

        private void OnCodexEditorClosed(string dokumentGUID, int exitCode)
        {
            try
            {
                // exitCode 1 bedeutet laut Wiki/CodexEditor/Konfiguration/Zusatzausgaben: "Link zurück bei gespeicherte Zeichnung"
                if (exitCode == 1)
                {
                    // The callback may come from outside the UI thread, so the work is marshalled
                    // synchronously to the dispatcher.
                    Dispatcher.Invoke(() =>
                    {
                        // Only when the closed document is still selected is it reloaded and its
                        // selection raised again, so the host can refresh its preview.
                        if (dokumentGUID == DokumenteViewerVM.SelectedDocument?.DokumentGUID)
                        {
                            ReloadDokument(dokumentGUID);
                            ucDokumenteViewer_DokumentSelected(DokumenteViewerVM.SelectedDocument);
                        }
                    });
                }
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Aktualisieren der Vorschau beim Schließen des Dokuments.", MsgButton.OK);
            }
        }

        private void ucDokumenteViewer_DokumentCheckedOut(DokumenteVM dokument)
        {
            // A checkout changes DokumentCheckout rows, so the cache is dropped before the file
            // opens.
            _DokumentCheckouts = null;

            try
            {
                ShowFile(dokument.Dokument);
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Anzeigen des ausgecheckten Dokuments", MsgButton.OK);
            }
        }

        private void ucDokumenteViewer_DokumentCheckedIn(DokumenteVM dokument)
        {
            _DokumentCheckouts = null;

            // Selection is raised again only if the checked-in document is still selected, so the
            // host reloads the file under the same path.
            if (DokumenteViewerVM.SelectedDocument != null && DokumenteViewerVM.SelectedDocument.DokumentGUID == dokument.DokumentGUID)
                RaiseDokumentSelected(dokument.DokumentGUID, DokumentDA.Filename(dokument.Dokument));

            Message.Instance.ShowMsg("Dokument eingecheckt.", "Hinweis", MsgButton.OK);
        }

        private void ucDokumenteViewer_DokumentCheckoutReverted(DokumenteVM dokument)
        {
            _DokumentCheckouts = null;
            Message.Instance.ShowMsg("Dokument zurückgesetzt.", "Hinweis", MsgButton.OK);
        }

        #endregion Document Events

        #region Public Methods for Document-Noticeboard

        // Gibt die aktuell im DokumentenMagament sichtbaren Dokumente zurück
        public List<CodexSSt.Dokument> GetAktuelleDokumente(bool nurSelektierte)
        {
            // With nurSelektierte false every document currently in the viewer is returned,
            // otherwise only the ticked ones.
            return CodexSSt.CreateDokumente(DokumenteViewerVM.Documents.Where(c => !nurSelektierte || c.IstSelektiert).Select(c => c.Model).ToList(), true);
        }

        public bool SelectPrevDocument()
        {
            // Returns the viewer model's result.
            return DokumenteViewerVM.SelectPrevDocument();
        }

        public bool SelectNextDocument()
        {
            return DokumenteViewerVM.SelectNextDocument();
        }

        public bool CheckDokument(string dokumentGUID, string verzeichnisGUID, bool isChecked)
        {
            // Both GUIDs must match because the same document can appear once per folder; returns
            // false when that entry is not currently shown.
            var dok = DokumenteViewerVM.Documents.FirstOrDefault(c => c.DokumentGUID == dokumentGUID && c.VerzeichnisGUID == verzeichnisGUID);

            if (dok == null)
                return false;

            dok.IstSelektiert = isChecked;

            return true;
        }

        #endregion Public Methods for Document-Noticeboard

        private void SetDokumenteViewMode(string viewMode)
        {
            if (string.Equals(viewMode, EnumViewMode.TileView.ToString(), StringComparison.OrdinalIgnoreCase))
                DokumenteViewerVM.ViewMode = EnumViewMode.TileView;
            else
                DokumenteViewerVM.ViewMode = EnumViewMode.GridView;
        }

        #endregion Document Events

        #region Events

        private void lstGeraete_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Refiltering also reapplies the device highlight for the new device selection.
            FilterAndShow();
        }

        private void tabKategorien_SelectionChanged(object sender, RadSelectionChangedEventArgs e)
        {
            switch (tabKategorien.SelectedIndex)
            {
                case TabIndexDokumente:
                    // A null remembered category gives a null CodexID, which SelectKategorie
                    // treats as the "all" entry of that tab.
                    SelectKategorie(ZuletztSelektierteDokumentenKategorie?.CodexID, false);
                    break;

                case TabIndexVorlagen:
                    SelectKategorie(ZuletztSelektierteVorlagenKategorie?.CodexID, true);
                    break;
            }
        }

        private void DokumenteViewerVM_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only ViewMode and the viewer-loaded flag are forwarded to the host; other property
            // changes are ignored.
            if (sender is DokumenteViewerVM dokumenteViewerVM)
            {
                switch (e.PropertyName)
                {
                    case nameof(DokumenteViewerVM.ViewMode):
                        RaiseDokumenteViewModeChanged(dokumenteViewerVM.ViewMode.ToString());
                        break;

                    case nameof(DokumenteViewerVM.IsDokumenteViewerLoaded):
                        if (dokumenteViewerVM.IsDokumenteViewerLoaded)
                            RaiseDokumenteViewerLoaded();
                        break;
                }
            }
        }

        private void ucDokumenteViewer_DokumentSelected(DokumenteVM dokument)
        {
            // No document gives empty GUID and path rather than null.
            var path = dokument != null ? DokumentDA.Filename(dokument.Dokument) : "";
            var guid = dokument != null ? dokument.DokumentGUID : "";
            RaiseDokumentSelected(guid, path);
        }

        private void treeKategorien_TreeViewItem_Collapsed(object sender, RoutedEventArgs e)
        {
            // Bei längeren Doppelklicks über dem TreeViewItem (Durchschnittsdauer bei mir: 400 ms) wird der Klick für das - via Expanded - eventuell neu dargestellte
            // TreeViewItem als SingleClick interpretiert, dieses Event und dann auch noch ein DoubleClick ausgelöst.
            // Somit wird das TreeViewItem durch diesen Doppelklick zunächst wiederum expanded (und evtl. wieder sichtbar gemacht) und dann erneut collapsed.
            // Damit das nicht mehr passiert wurde PreviewMouseLeftButtonDown="treeKategorien_PreviewMouseLeftButtonDown" eingeführt.
            TreeViewItem tvi = (TreeViewItem)e.Source;

            // If the current selection lies inside the collapsed main category (its subcategory or
            // folder), the selection moves up to the main category, so no hidden item stays
            // selected.
            if (tvi.DataContext is Hauptkategorien hauptkategorien)
            {
                if (SelektierteUnterkategorie != null && SelektierteUnterkategorie.HauptkategorieGUID == hauptkategorien.HauptkategorieGUID ||
                    SelektierteOrdner != null && SelektierteOrdner.Count > 0 && SelektierteOrdner[0].HauptkategorieGUID == hauptkategorien.HauptkategorieGUID)
                {
                    Button btnHauptkategorie = tvi.FindLogicalChildren<Button>().FirstOrDefault();
                    btnHauptkategorie_Click(btnHauptkategorie,null);
                }
            }
            else if (tvi.DataContext is Unterkategorien unterkategorien)
            {
                // A folder selected below the collapsed subcategory moves the selection up to the
                // subcategory.
                if (SelektierteOrdner != null && SelektierteOrdner.Count > 0 && SelektierteOrdner[0].UnterkategorieGUID == unterkategorien.UnterkategorieGUID)
                {
                    Label lblUnterkategorie = tvi.FindLogicalChildren<Label>().FirstOrDefault();
                    lblUnterkategorie_MouseLeftButtonDown(lblUnterkategorie, null);
                }
            }
            else if (tvi.DataContext is List<Verzeichnisse>)
            {
                // For a folder item, the selection moves up only when the selected folder is one
                // of its nested subfolders, not the folder itself.
                var unterordnerGUIDs = ((List<Verzeichnisse>)tvi.DataContext).SelectMany(c => c.UnterVerzeichnisseRekursiv).Select(c => c.VerzeichnisGUID).ToList();

                if (SelektierteOrdner != null && SelektierteOrdner.Count > 0 && unterordnerGUIDs.Contains(SelektierteOrdner[0].VerzeichnisGUID))
                {
                    Label lblOrdner = tvi.FindLogicalChildren<Label>().FirstOrDefault();
                    lblOrdner_MouseLeftButtonDown(lblOrdner, null);
                }
            }
        }

        private void treeKategorien_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Swallows the second click of a double click in the trees, which the comment on the
            // Collapsed handler explains.
            if (e.ClickCount > 1)
                e.Handled = true;
        }

        private void treeKategorien_ContextMenuOpening(object sender, ContextMenuEventArgs e)
        {
            try
            {
                // Visibility and enabled states are set first, then the visible items are counted.
                HideOrdnerBearbeitung();
                DisableOrdnerBearbeitung();
                var sichtbareMenuItems = cnmTreeKategorien.FindLogicalChildren<MenuItem>().Where(c => c.Visibility == Visibility.Visible).Count();
                var unterkategorieRootEleml = SelektierteHauptkategorie != null && SelektierteHauptkategorie.ID == 0;
                // The menu is suppressed when the virtual "all" entry is selected or no menu item
                // is visible.
                e.Handled = unterkategorieRootEleml || sichtbareMenuItems == 0;
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "", MsgButton.OK);
            }
        }

        private void treeKategorien_ContextMenuItem_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                MenuItem mnu = (MenuItem)e.OriginalSource;
                // Of the merged folder group, the one belonging to the selected order (or, with no
                // order, the one without order key) is the folder acted on.
                var selektierterOrdner = SelektierteOrdner?.FirstOrDefault(c => c.AuftragKey == SelektierterAuftrag?.Key || string.IsNullOrEmpty(c.AuftragKey) && string.IsNullOrEmpty(SelektierterAuftrag?.Key));
                // Owner label for messages: "Reparatur"/"Projekt" plus order CodexID, or the
                // address group name plus the address CodexID.
                var ordnerAuftragBez = SelektierterAuftrag != null ?
                                    (SelektierterAuftrag.Reparatur ? "Reparatur" : "Projekt") + " " + SelektierterAuftrag.CodexID :
                                    Adressgruppe.Bezeichnung + " " + Adresse.CodexID;

                if (mnu == mnuitmOrdnerErstellen)
                {
                    var auftragKey = SelektierterAuftrag?.Key;
                    var hauptkategorieGUIDString = SelektierteHauptkategorie?.HauptkategorieGUID;
                    var unterkategorieGUIDString = SelektierteUnterkategorie?.UnterkategorieGUID;
                    var vordererOrdnerpfad = selektierterOrdner?.OrdnerPfad;

                    string neueOrdnerBez = Microsoft.VisualBasic.Interaction.InputBox("Ordner zu " + ordnerAuftragBez + " hinzufügen" + "\n\n\n\n" + "Ordner-Bezeichnung:", "Ordner erstellen", "Neuer Ordner");
                    neueOrdnerBez = VerzeichnisDA.CorrectOrdnerBez(neueOrdnerBez);
                    // An empty name after CorrectOrdnerBez, as when the input box is cancelled,
                    // creates nothing.
                    if (string.IsNullOrEmpty(neueOrdnerBez))
                        return;

                    // Nests under the acted-on folder's path with a backslash, or at top level
                    // when there is none.
                    string neuerOrdnerpfad = !string.IsNullOrEmpty(vordererOrdnerpfad) ? vordererOrdnerpfad + "\\" + neueOrdnerBez : neueOrdnerBez;

                    using (var dbContext = new DokumentenmanagementEntities())
                    {
                        var neuesVerzeichnis = VerzeichnisDA.SaveVerzeichnis(dbContext, CodexSSt.FirmenNr, Adresse.Key, auftragKey, hauptkategorieGUIDString, unterkategorieGUIDString, neuerOrdnerpfad);

                        // A returned directory with a non-zero ID is treated as already existing,
                        // so nothing is saved.
                        if (neuesVerzeichnis.ID != 0)
                        {
                            Message.Instance.ShowMsg("Der Ordner '" + neueOrdnerBez + "' konnte nicht erstellt werden." + "\n" +
                                                     "Dieser Ordner existiert bereits zu " + ordnerAuftragBez + ".", "Achtung", MsgButton.OK);
                            return;
                        }

                        dbContext.SaveChanges();
                    }

                    ShowDokumentKategorien();
                }

                if (mnu == mnuitmOrdnerUmbenennen && selektierterOrdner != null)
                {
                    string neueOrdnerBez = Microsoft.VisualBasic.Interaction.InputBox("Ordner von " + ordnerAuftragBez + " umbenennen" + "\n\n\n\n" + "Neue Ordner-Bezeichnung:", "Ordner umbenennen", selektierterOrdner.OrdnerBezeichnung);
                    neueOrdnerBez = VerzeichnisDA.CorrectOrdnerBez(neueOrdnerBez);
                    if (string.IsNullOrEmpty(neueOrdnerBez))
                        return;

                    // Sibling names are compared ignoring case, skipping the folder itself, so
                    // changing only the letter case is allowed.
                    if (selektierterOrdner.ElternVerzeichnis.UnterVerzeichnisse
                                        .Where(c => c.ID != selektierterOrdner.ID)
                                        .Any(c => string.Equals(c.OrdnerBezeichnung, neueOrdnerBez, StringComparison.OrdinalIgnoreCase)))
                    {
                        Message.Instance.ShowMsg("Der Ordner konnte nicht zu '" + neueOrdnerBez + "' umbenannt werden." + "\n" +
                                                 "Dieser Ordner existiert bereits zu " + ordnerAuftragBez + ".", "Achtung", MsgButton.OK);
                        return;
                    }

                    using (var dbContext = new DokumentenmanagementEntities())
                    {
                        // The rename is written through a new context by ID; only the document
                        // tree is rebuilt afterwards.
                        var verzeichnis = dbContext.Verzeichnisse.FirstOrDefault(c => c.ID == selektierterOrdner.ID);
                        verzeichnis.OrdnerBezeichnung = neueOrdnerBez;
                        dbContext.SaveChanges();
                    }

                    ShowDokumentKategorien();
                }

                if (mnu == mnuitmOrdnerLöschen && selektierterOrdner != null)
                {
                    // A false result means the folder was not deleted; the message asks to remove
                    // its documents and subfolders first.
                    if (!VerzeichnisDA.DeleteVerzeichnis(selektierterOrdner.VerzeichnisGUID))
                    {
                        Message.Instance.ShowMsg("Der Ordner '" + selektierterOrdner.OrdnerBezeichnung + "' konnte nicht zu " + ordnerAuftragBez + " gelöscht werden." + "\n" +
                                                 "Bitte löschen Sie zuerst alle Dokumente und Unterordner dieses Ordners.", "Achtung", MsgButton.OK);
                        return;
                    }

                    ShowDokumentKategorien();
                    Message.Instance.ShowMsg("Ordner '" + selektierterOrdner.OrdnerBezeichnung + "' zu " + ordnerAuftragBez + " gelöscht.", "Löschen erfolgreich", MsgButton.OK, MsgImage.Asterisk);
                }
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "", MsgButton.OK);
            }
        }

        private void cmbHauptkategorie_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            FilterAndShow();
        }

        private void cmbUnterkategorie_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            FilterAndShow();
        }

        private void txtSuchbegriffFilter_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return)
            {
                // Searching only happens on Return; typing alone does not filter.
                RaiseSuchbegriffChanged(txtSuchbegriffFilter.Text, chkVolltextsuche.IsChecked == true);
                FilterAndShow();
            }
        }

        private void chkVolltextsuche_CheckedChanged(object sender, RoutedEventArgs e)
        {
            RaiseSuchbegriffChanged(txtSuchbegriffFilter.Text, chkVolltextsuche.IsChecked == true);
            FilterAndShow();
        }

        private void raddtpDatumVon_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            FilterAndShow();
        }

        private void raddtpDatumBis_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            FilterAndShow();
        }

        private void btnDatumVonLoeschen_Click(object sender, RoutedEventArgs e)
        {
            // Clearing the date relies on the picker's SelectionChanged handler to refilter.
            raddtpDatumVon.SelectedDate = null;
        }

        private void btnDatumBisLoeschen_Click(object sender, RoutedEventArgs e)
        {
            raddtpDatumBis.SelectedDate = null;
        }

        private void txtDateiformatFilter_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return)
            {
                // The format filter also applies only on Return.
                RaiseDateiformatFilterChanged(txtDateiformatFilter.Text);
                FilterAndShow();
            }
        }

        private void btnSendMail_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var Documents = DokumenteViewerVM.Documents;

                List<DokumenteVM> doks = null;

                // Passes the ticked view models, or null when the viewer has no collection.
                if (Documents != null)
                    doks = Documents.Where(c => c.IstSelektiert).ToList();

                DokumenteKorbWndVM.DocsToMail(doks);
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim E-Mail-Versand", MsgButton.OK);
            }
        }

        private void btnPrint_Click(object sender, RoutedEventArgs e)
        {
            RaiseDruckenButtonClicked();
        }

        private void btnKonfig_Click(object sender, RoutedEventArgs e)
        {
            RaiseKonfigButtonClicked();
        }

        private void btnAdressSuche_Click(object sender, RoutedEventArgs e)
        {
            // Tracks the current step so the error dialog names where it failed.
            string aktion = "";

            try
            {
                aktion = "Anzeigen der Suchmaske";
                string adresseKey = CodexSSt.CallbackGetAdresseKeyByUserChoice(Adresse.AdressgruppeCodexID);

                // An empty key means the user cancelled the search.
                if (string.IsNullOrEmpty(adresseKey))
                    return;

                aktion = "Ermitteln der Adress-Daten";
                string errorMessage;
                CodexSSt.Adresse adresse = CodexSSt.CallbackGetAdresseByKey(CodexSSt.FirmenNr, adresseKey, out errorMessage);

                // A returned error message takes precedence over the result.
                if (!string.IsNullOrEmpty(errorMessage))
                {
                    Message.Instance.ShowMsg(errorMessage, "Achtung", MsgButton.OK);
                    return;
                }

                if (adresse == null)
                {
                    Message.Instance.ShowMsg("Die Adresse mit der Nr. " + adresseKey + " wurde nicht gefunden.", "Achtung", MsgButton.OK);
                    return;
                }

                aktion = "Neu-Aufbauen der DokumentListe";
                // Rebuilds for the new address with no orders and keeps the current format filter.
                Initialize(adresse, null, null, txtDateiformatFilter.Text);
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim " + aktion, MsgButton.OK);
            }
        }

        private void btnProjektSuche_Click(object sender, RoutedEventArgs e)
        {
            string aktion = "";

            try
            {
                aktion = "Anzeigen der Suchmaske";
                string auftragKey = CodexSSt.CallbackGetAuftragKeyByUserChoice(Adresse.Key);

                if (string.IsNullOrEmpty(auftragKey))
                    return;

                aktion = "Ermitteln der Projekt-Daten";
                string errorMessage;
                CodexSSt.Auftrag auftrag = CodexSSt.CallbackGetAuftragByKey(CodexSSt.FirmenNr, auftragKey, out errorMessage);

                if (!string.IsNullOrEmpty(errorMessage))
                {
                    Message.Instance.ShowMsg(errorMessage, "Achtung", MsgButton.OK);
                    return;
                }

                if (auftrag == null)
                {
                    Message.Instance.ShowMsg("Das Projekt mit der Nr. " + auftragKey + " wurde nicht gefunden.", "Achtung", MsgButton.OK);
                    return;
                }

                aktion = "Ermitteln der Adress-Daten";
                // The address key is the order's address group code followed by its address code.
                string adresseKey = auftrag.AdressgruppeCodexID + auftrag.AdresseCodexID;
                CodexSSt.Adresse adresse = CodexSSt.CallbackGetAdresseByKey(CodexSSt.FirmenNr, adresseKey, out errorMessage);

                if (!string.IsNullOrEmpty(errorMessage))
                {
                    Message.Instance.ShowMsg(errorMessage, "Achtung", MsgButton.OK);
                    return;
                }

                if (adresse == null)
                {
                    Message.Instance.ShowMsg("Die Adresse mit der Nr. " + adresseKey + " wurde nicht gefunden.", "Achtung", MsgButton.OK);
                    return;
                }

                aktion = "Neu-Aufbauen der DokumentListe";
                List<CodexSSt.Auftrag> auftraege = new List<CodexSSt.Auftrag> { auftrag };
                // Rebuilds for the order's address with only that order listed and selected.
                Initialize(adresse, auftraege, auftrag.Key, txtDateiformatFilter.Text);
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim " + aktion, MsgButton.OK);
            }
        }

        private void btnGeraeteListeAktualisieren_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (!INetConHelper.IsInternetConnectionAvailable())
                {
                    Message.Instance.ShowMsg("Keine Internetverbindung.", "Achtung", MsgButton.OK);
                    return;
                }

                RaiseGeraeteListeAktualisierenButtonClicked();
                using (var dbContext = new DokumentenmanagementEntities())
                {
                    var geraete = dbContext.Geraete.ToList();
                    ShowGeraete(geraete);
                }
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "", MsgButton.OK);
            }
        }

        private async void btnDokumenteVonGeraet_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (!INetConHelper.IsInternetConnectionAvailable())
                {
                    Message.Instance.ShowMsg("Keine Internetverbindung.", "Achtung", MsgButton.OK);
                    return;
                }

                try
                {
                    // Errors while reading from the devices are shown, but the documents are still
                    // reloaded afterwards.
                    await GetDokumenteFromDevice.LeseDokumente();
                }
                catch (Exception ex)
                {
                    Message.Instance.ShowErr(ex, "", MsgButton.OK);
                }

                ReloadDokumente();
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "", MsgButton.OK);
            }
        }

        private void lstGerate_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            try
            {
                // Double click and the button both show the dialog for the list's SelectedItem;
                // with none, nothing happens.
                ShowDoksAmGeraet(lstGeraete.SelectedItem as Geraete);
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "", MsgButton.OK);
            }
        }

        private void btnDokumenteAmGeraet_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                ShowDoksAmGeraet(lstGeraete.SelectedItem as Geraete);
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "", MsgButton.OK);
            }
        }

        private void ShowDoksAmGeraet(Geraete geraet)
        {
            if (geraet == null)
                return;

            List<VerzeichnisseDokumente> dbDokumente = null;

            using (var dbContext = new DokumentenmanagementEntities())
            {
                // The {0} and {1} placeholders become query parameters; only device links to
                // documents in folders of the current company are read.
                var sqlStr = "SELECT gd.* FROM GeraeteDokumente gd INNER JOIN VerzeichnisseDokumente vd ON gd.DokumentGUID = vd.DokumentGUID INNER JOIN Verzeichnisse v ON vd.VerzeichnisGUID = v.VerzeichnisGUID WHERE gd.GeraetGUID = {0} AND v.FirmenNr = {1}";
                var geraeteDok = dbContext.Database.SqlQuery<GeraeteDokumente>(sqlStr, geraet.GeraetGUID, CodexSSt.FirmenNr).ToList();
                var dokGUIDs = geraeteDok.Select(c => c.DokumentGUID).Distinct().ToList();
                // Then every folder entry of those documents is loaded for the dialog.
                dbDokumente = dbContext.VerzeichnisseDokumente.Where(c => dokGUIDs.Contains(c.DokumentGUID)).ToList();
            }

            DokumenteWnd wnd = new DokumenteWnd(dbDokumente, geraet.Bezeichnung);
            // The dialog is modal.
            wnd.ShowDialog();
        }

        private async void btnDokumenteAufGeraet_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // The button stays disabled during the upload; finally re-enables it even when an
                // exception occurs.
                btnDokumenteAufGeraet.IsEnabled = false;
                var Documents = DokumenteViewerVM.Documents;

                List<DokumenteVM> doks = null;

                if (Documents != null)
                    doks = Documents.Where(c => c.IstSelektiert).ToList();

                List<Geraete> geraete = SelektierteGeraete;
                var success = await DokumenteKorbWndVM.DocsToDokuApp(doks, geraete);
                // Highlights are refreshed so newly uploaded documents show as present on the
                // selected devices.
                HighlightDoksAmGeraet();
                btnDokumenteAufGeraet.IsEnabled = true;

                if (success)
                {
                    // Example line per device: "Name (ID: CodexID)".
                    var geraeteStr = string.Join("\n", geraete.Select(c => c.Bezeichnung + " (ID: " + c.CodexID + ")"));
                    Message.Instance.ShowMsg((doks.Count() > 1 ? "Die Dokumente wurden" : "Das Dokument wurde") + " an folgende DokuApp-Geräte übertragen:\n" + geraeteStr, "Dokument-Upload erfolgreich", MsgButton.OK, MsgImage.Asterisk);
                }
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "", MsgButton.OK);
            }
            finally
            {
                btnDokumenteAufGeraet.IsEnabled = true;
            }
        }

        private void lstitmHauptkategorienBearbeiten_PreviewMouseUp(object sender, MouseButtonEventArgs e)
        {
            // The four edit items differ only in the event raised and the template flag: false
            // here for the documents tab.
            RaiseHauptkategorienBearbeitenItemClicked(false);
        }

        private void lstitmUnterkategorienBearbeiten_PreviewMouseUp(object sender, MouseButtonEventArgs e)
        {
            RaiseUnterkategorienBearbeitenItemClicked(false);
        }

        private void lstitmVorlagenHauptkategorienBearbeiten_PreviewMouseUp(object sender, MouseButtonEventArgs e)
        {
            // Template tab items pass true.
            RaiseHauptkategorienBearbeitenItemClicked(true);
        }

        private void lstitmVorlagenUnterkategorienBearbeiten_PreviewMouseUp(object sender, MouseButtonEventArgs e)
        {
            RaiseUnterkategorienBearbeitenItemClicked(true);
        }

        #endregion Events
    }
}
