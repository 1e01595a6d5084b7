/*
 * Two view models for a document list. DokumenteViewerVM holds a collection of DokumenteVM items
 * and wraps it in a Telerik QueryableCollectionView that it builds on first use. From that view's
 * current sort, filter and grouping it derives the order used for paging in blocks of 25, for
 * select-all and for next/previous navigation. Each DokumenteVM wraps one VerzeichnisseDokumente
 * model and passes reads and writes through to that model's Dokument and Verzeichnis objects,
 * which it caches. It raises change notifications for the properties that derive from them. It
 * also works out whether a checkout record belongs to the current user and machine, both given to
 * its constructor.
 */
using Dokumentenmanagement.DB;
using Dokumentenmanagement.Utils;
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using Telerik.Windows.Controls;

namespace Dokumentenmanagement.Viewmodels
{
    /// <summary>
    /// One instance drives both the grid and the tile presentation. Selection, view mode, edit
    /// permission and paging state live here, and every derived list is rebuilt on each read from
    /// the view's current order.
    /// </summary>
    public class DokumenteViewerVM : ViewModelBase
    {
        /// <summary>
        /// Each constant is the string passed to OnPropertyChanged for the property of the same
        /// name, so it must stay equal to that property's name.
        /// </summary>
        public const string AllowDocumentEditingPropertyName = "AllowDocumentEditing";
        public const string CheckAllDocumentsCheckMarkPropertyName = "CheckAllDocumentsCheckMark";
        public const string DocumentsOfPagePropertyName = "DocumentsOfPage";
        public const string DocumentsPropertyName = "Documents";
        public const string DocumentsQCVPropertyName = "DocumentsQCV";
        public const string IsDokumenteViewerLoadedPropertyName = "IsDokumenteViewerLoaded";
        public const string IsPagingActivePropertyName = "IsPagingActive";
        public const string PageIndexPropertyName = "PageIndex";
        public const string PagingSectionPropertyName = "PagingSection";
        public const string SelectedDocumentPropertyName = "SelectedDocument";
        public const string ShowContextMenuPropertyName = "ShowContextMenu";
        public const string ShowGridViewPropertyName = "ShowGridView";
        public const string ShowTileViewPropertyName = "ShowTileView";
        public const string ViewModePropertyName = "ViewMode";
        /// <summary>
        /// Page size used by DocumentsOfPage, IsPagingActive, the PageIndex clamp and
        /// PagingSection.
        /// </summary>
        private const int NumDocumentsPerPage = 25;
        private bool _AllowDocumentEditing;
        private bool _CheckAllDocumentsCheckMark;
        /// <summary>
        /// Starts as an empty collection, so DocumentsQCV has something to wrap before Documents is
        /// ever assigned.
        /// </summary>
        private ObservableCollection<DokumenteVM> _Documents = new ObservableCollection<DokumenteVM>();
        /// <summary>
        /// Built lazily by the DocumentsQCV getter and set back to null by the Documents setter.
        /// </summary>
        private Telerik.Windows.Data.QueryableCollectionView _DocumentsQCV;
        private bool _IsDokumenteViewerLoaded;
        /// <summary>
        /// Zero-based page number. The PageIndex setter keeps it between 0 and the last page.
        /// </summary>
        private int _PageIndex;
        private DokumenteVM _SelectedDocument;
        /// <summary>
        /// Defaults to GridView, so ShowGridView reads true and ShowTileView false at start.
        /// </summary>
        private EnumViewMode _ViewMode = EnumViewMode.GridView;

        public bool AllowDocumentEditing
        {
            get
            { return _AllowDocumentEditing; }
            set
            {
                // No equality check: both notifications are raised on every assignment.
                // ShowContextMenu is raised too because it depends on this flag.
                _AllowDocumentEditing = value;
                OnPropertyChanged(AllowDocumentEditingPropertyName);
                OnPropertyChanged(ShowContextMenuPropertyName);
            }
        }

        public bool CheckAllDocumentsCheckMark
        {
            get
            { return _CheckAllDocumentsCheckMark; }
            set
            {
                _CheckAllDocumentsCheckMark = value;
                OnPropertyChanged(CheckAllDocumentsCheckMarkPropertyName);

                // Pushes the new value onto every document the view currently yields, even when
                // the check mark did not change.
                CheckAllDocuments(CheckAllDocumentsCheckMark);
            }
        }

        public ObservableCollection<DokumenteVM> Documents
        {
            get
            { return _Documents; }
            set
            {
                _Documents = value;
                // Drops the cached view so the next DocumentsQCV read wraps the new collection;
                // otherwise the view would keep enumerating the old one.
                _DocumentsQCV = null;
                OnPropertyChanged(DocumentsPropertyName);
                OnPropertyChanged(DocumentsQCVPropertyName);
            }
        }

        /// <summary>
        /// Skips whole pages of the current order and takes at most one page. Example: with 60
        /// documents and PageIndex 2 it skips 50 and returns documents 51 to 60, which is 10 items.
        /// A new list is built on every read.
        /// </summary>
        public System.Collections.Generic.List<DokumenteVM> DocumentsOfPage
        {
            get
            { return DocumentsSorted.Skip(NumDocumentsPerPage * PageIndex).Take(NumDocumentsPerPage).ToList(); }
        }

        public Telerik.Windows.Data.QueryableCollectionView DocumentsQCV
        {
            get
            {
                // Created on first access, so assigning Documents followed by any read of this
                // property yields a view over the new collection.
                if (_DocumentsQCV == null)
                {
                    _DocumentsQCV = new Telerik.Windows.Data.QueryableCollectionView(_Documents);
                }
                return _DocumentsQCV;
            }
        }

        /// <summary>
        /// Calls Refresh before reading, so the result reflects the sort, filter and grouping
        /// currently set on the view. Each read refreshes the view and copies it into a new list,
        /// so repeated reads in one operation redo that work.
        /// </summary>
        private System.Collections.Generic.List<DokumenteVM> DocumentsSorted
        {
            get
            {
                DocumentsQCV.Refresh();

                // When grouped, the groups are flattened in group order, so the items come out in
                // the grouped display order rather than the view's ungrouped order.
                if (DocumentsQCV.Groups != null && DocumentsQCV.Groups.Count > 0)
                    return DocumentsQCV.Groups.OfType<Telerik.Windows.Data.QueryableCollectionViewGroup>().ToList().SelectMany(g => g.Items.OfType<DokumenteVM>()).ToList();
                else
                    return DocumentsQCV.OfType<DokumenteVM>().ToList();
            }
        }

        public bool IsDokumenteViewerLoaded
        {
            get
            { return _IsDokumenteViewerLoaded; }
            set
            {
                // Returns early on an unchanged value so no redundant notification is raised.
                if (value == _IsDokumenteViewerLoaded) { return; }
                _IsDokumenteViewerLoaded = value;
                OnPropertyChanged(IsDokumenteViewerLoadedPropertyName);
            }
        }

        public bool IsPagingActive
        {
            // True only when there is more than one page. Exactly 25 documents give false, and 26
            // give true.
            get
            { return DocumentsSorted.Count > NumDocumentsPerPage; }
        }

        public int PageIndex
        {
            get
            { return _PageIndex; }
            set
            {
                // The upper bound is the last page index, (count - 1) / 25 in integer division.
                // Example: with 60 documents it is 59 / 25 = 2, so a requested 5 becomes 2 and a
                // requested -3 becomes 0. With 0 documents, -1 / 25 truncates to 0.
                var numDocuments = DocumentsSorted.Count;

                var pageIndex = value;
                if (pageIndex < 0) { pageIndex = 0; }
                else if (pageIndex > (numDocuments - 1) / NumDocumentsPerPage) { pageIndex = (int)((numDocuments - 1) / NumDocumentsPerPage); }

                _PageIndex = pageIndex;
                // Also raises PagingSection and DocumentsOfPage, since both are computed from
                // PageIndex and are not stored.
                OnPropertyChanged(PageIndexPropertyName);
                OnPropertyChanged(PagingSectionPropertyName);
                OnPropertyChanged(DocumentsOfPagePropertyName);
            }
        }

        public string PagingSection
        {
            get
            {
                // One-based display range. Example: PageIndex 2 with 60 documents gives start 51
                // and end 75, which is capped to 60, so the text reads "Dokumente-Bereich 51 bis
                // 60 (insgesamt: 60)".
                var numSectionStart = NumDocumentsPerPage * PageIndex + 1;
                var numDocuments = DocumentsSorted.Count;
                var numSectionEnd = numSectionStart + NumDocumentsPerPage - 1;
                if (numSectionEnd > numDocuments) { numSectionEnd = numDocuments; }

                return " Dokumente-Bereich " + numSectionStart.ToString() + " bis " + numSectionEnd.ToString() + " (insgesamt: " + (numDocuments).ToString() + ")";
            }
        }

        public DokumenteVM SelectedDocument
        {
            get
            { return _SelectedDocument; }
            set
            {
                // Assigned and notified without an equality check. ShowContextMenu is raised
                // because it depends on the selection.
                _SelectedDocument = value;
                OnPropertyChanged(SelectedDocumentPropertyName);
                OnPropertyChanged(ShowContextMenuPropertyName);
            }
        }

        public bool ShowContextMenu
        {
            // Both AllowDocumentEditing and SelectedDocument raise this name from their setters,
            // so bindings stay in step with either input.
            get
            { return AllowDocumentEditing && SelectedDocument != null; }
        }

        public bool ShowGridView
        {
            get
            { return ViewMode == EnumViewMode.GridView; }
            set
            {
                // Assigning false does nothing. The mode changes only when the other flag is set
                // to true, so the pair behaves like two radio buttons.
                if (value) { ViewMode = EnumViewMode.GridView; }
            }
        }

        public bool ShowTileView
        {
            get
            { return ViewMode == EnumViewMode.TileView; }
            set
            {
                if (value) { ViewMode = EnumViewMode.TileView; }
            }
        }

        public EnumViewMode ViewMode
        {
            get
            { return _ViewMode; }
            set
            {
                // Returns early on an unchanged value. Otherwise it raises ShowGridView and
                // ShowTileView as well, because both are derived from the mode.
                if (value == _ViewMode) { return; }
                _ViewMode = value;
                OnPropertyChanged(ViewModePropertyName);
                OnPropertyChanged(ShowGridViewPropertyName);
                OnPropertyChanged(ShowTileViewPropertyName);
            }
        }

        public void CheckAllDocuments(bool checkMark)
        {
            // Works on the list returned by DocumentsSorted, so documents the view does not yield
            // keep their IstSelektiert value.
            DocumentsSorted.ForEach(c => c.IstSelektiert = checkMark);
        }

        public bool SelectNextDocument()
        {
            var docs = DocumentsSorted;
            // IndexOf returns -1 when nothing is selected or the selection is not in the current
            // view order.
            var indexAkt = SelectedDocument != null ? docs.IndexOf(SelectedDocument) : -1;
            // Without a usable position it starts at the first document. Otherwise it moves one
            // step on. Example: with 3 documents and index 2 selected, the new index is 3, which
            // is out of range, so the method returns false and leaves the selection as it is.
            var indexNew = indexAkt >= 0 ? indexAkt + 1 : 0;
            var docNew = (indexNew >= 0 && indexNew < docs.Count) ? docs[indexNew] : null;
            if (docNew == null) { return false; }
            SelectedDocument = docNew;
            return true;
        }

        public bool SelectPrevDocument()
        {
            var docs = DocumentsSorted;
            var indexAkt = SelectedDocument != null ? docs.IndexOf(SelectedDocument) : -1;
            // Without a usable position it also picks the first document, not the last. From index
            // 0 the new index is -1, so the method returns false and keeps the selection.
            var indexNew = indexAkt >= 0 ? indexAkt - 1 : 0;
            var docNew = (indexNew >= 0 && indexNew < docs.Count) ? docs[indexNew] : null;
            if (docNew == null) { return false; }
            SelectedDocument = docNew;
            return true;
        }
    }

    /// <summary>
    /// Wraps one VerzeichnisseDokumente model. Most properties read and write the model's Dokument
    /// or Verzeichnis object, and each setter raises its own notification plus those of the
    /// properties derived from it.
    /// </summary>
    public class DokumenteVM : ViewModelBase
    {
        public const string AdresseKeyPropertyName = "AdresseKey";
        public const string AuftragKeyPropertyName = "AuftragKey";
        public const string AusgechecktDurchPropertyName = "AusgechecktDurch";
        public const string BearbStatusPropertyName = "BearbStatus";
        public const string BezeichnungPropertyName = "Bezeichnung";
        public const string DatenQuellePropertyName = "DatenQuelle";
        public const string DisplayFilenamePropertyName = "DisplayFilename";
        public const string DokumentPropertyName = "Dokument";
        public const string DokumentCheckoutPropertyName = "DokumentCheckout";
        public const string DokumentGUIDPropertyName = "DokumentGUID";
        public const string ElternVerzeichnisGUIDPropertyName = "ElternVerzeichnisGUID";
        public const string ErstelltAmPropertyName = "ErstelltAm";
        public const string ErstelltDurchPropertyName = "ErstelltDurch";
        public const string FilenameMitPfadKorrigiertPropertyName = "FilenameMitPfadKorrigiert";
        public const string FilenameMitPfadPropertyName = "FilenameMitPfad";
        public const string FilenamePropertyName = "Filename";
        public const string FirmenNrPropertyName = "FirmenNr";
        public const string HatVolltextPropertyName = "HatVolltext";
        public const string HauptkategorieGUIDPropertyName = "HauptkategorieGUID";
        public const string HighlightedPropertyName = "Highlighted";
        public const string IDPropertyName = "ID";
        public const string InDBGespeichertPropertyName = "InDBGespeichert";
        public const string IsBitmapSourcePropertyName = "IsBitmapSource";
        public const string IstDokumentExternAusgechecktPropertyName = "IstDokumentExternAusgecheckt";
        public const string IstDokumentLokalAusgechecktPropertyName = "IstDokumentLokalAusgecheckt";
        public const string IstSelektiertPropertyName = "IstSelektiert";
        public const string OrdnerBezeichnungPropertyName = "OrdnerBezeichnung";
        public const string OrdnerPfadPropertyName = "OrdnerPfad";
        public const string SchlagwortePropertyName = "Schlagworte";
        public const string UnterkategorieGUIDPropertyName = "UnterkategorieGUID";
        public const string VerzeichnisPropertyName = "Verzeichnis";
        public const string VerzeichnisGUIDPropertyName = "VerzeichnisGUID";
        public const string VerzeichnisIDPropertyName = "VerzeichnisID";
        public const string VolltextPropertyName = "Volltext";

        // FIELDS
        private static string[] _BitmapSourceFileExtensions = new string[] { "BMP", "DIB", "GIF", "JPG", "JPEG", "JPE", "JFIF", "PNG", "TIFF", "TIF" };
        /// <summary>
        /// Filled on first read of Dokument and cleared by the DokumentGUID setter.
        /// </summary>
        private Dokumente _Dokument;
        /// <summary>
        /// Null means no checkout is known. It is assigned only through the DokumentCheckout
        /// setter, which rejects a record for another GUID.
        /// </summary>
        private DokumentCheckout _DokumentCheckout;
        private bool _Highlighted;
        private bool _IstSelektiert;
        /// <summary>
        /// Compared with the checkout's Computer to tell a local checkout from an external one.
        /// </summary>
        private string _MachineName;
        private VerzeichnisseDokumente _model;
        /// <summary>
        /// Cache for OrdnerPfad. Null makes the next read take the value from Verzeichnis again.
        /// </summary>
        private string _OrdnerPfad;
        /// <summary>
        /// Compared with the checkout's AusgechecktDurch in both checkout flags.
        /// </summary>
        private string _UserName;
        /// <summary>
        /// Filled on first read of Verzeichnis and cleared by the VerzeichnisGUID setter.
        /// </summary>
        private Verzeichnisse _Verzeichnis;

        // CONSTRUCTORS
        public DokumenteVM(VerzeichnisseDokumente model, string userName, string machineName)
        {
            // Only the model is required. userName and machineName are stored as given, and a null
            // name matches only a null field in the string.Equals checks.
            if (model == null)
            { throw new ArgumentNullException("model"); }

            _model = model;
            _UserName = userName;
            _MachineName = machineName;
        }

        // PROPERTIES
        public string UserName { get { return _UserName; } }

        public string MachineName { get { return _MachineName; } }

        #region >>> Properties from Model <<<

        /// <summary>
        /// Reads and writes go through Verzeichnis, which can be an object created by this class
        /// instead of the model's own.
        /// </summary>
        public string AdresseKey
        {
            get { return Verzeichnis.AdresseKey; }
            set
            {
                if (value == Verzeichnis.AdresseKey) { return; }
                Verzeichnis.AdresseKey = value;
                OnPropertyChanged(AdresseKeyPropertyName);
            }
        }

        public string AuftragKey
        {
            get { return Verzeichnis.AuftragKey; }
            set
            {
                if (value == Verzeichnis.AuftragKey) { return; }
                Verzeichnis.AuftragKey = value;
                OnPropertyChanged(AuftragKeyPropertyName);
                // DisplayFilename is also raised, because the order key is used as a prefix of
                // text-document names.
                OnPropertyChanged(DisplayFilenamePropertyName);
            }
        }

        public string AusgechecktDurch
        {
            get
            {
                // Formatted as user@computer from the checkout record. Without a checkout the
                // result is an empty string.
                if (_DokumentCheckout != null) { return _DokumentCheckout.AusgechecktDurch + "@" + _DokumentCheckout.Computer; }
                else { return ""; }
            }
        }

        public string BearbStatus
        {
            get { return Dokument.BearbStatus; }
            set
            {
                if (value == Dokument.BearbStatus) { return; }
                Dokument.BearbStatus = value;
                OnPropertyChanged(BearbStatusPropertyName);
            }
        }

        public string Bezeichnung
        {
            get { return Dokument.Bezeichnung; }
            set
            {
                if (value == Dokument.Bezeichnung) { return; }
                Dokument.Bezeichnung = value;
                OnPropertyChanged(BezeichnungPropertyName);
            }
        }

        public string DatenQuelle
        {
            get { return Dokument.DatenQuelle; }
            set
            {
                if (value == Dokument.DatenQuelle) { return; }
                Dokument.DatenQuelle = value;
                OnPropertyChanged(DatenQuellePropertyName);
            }
        }

        public string DisplayFilename
        {
            get
            {
                // The text branch applies only when Hauptkategorie.NurTextErlaubt is set or its
                // CodexID is "I00".
                if (Verzeichnis.Hauptkategorie != null)
                {
                    if (Verzeichnis.Hauptkategorie.NurTextErlaubt || Verzeichnis.Hauptkategorie.CodexID == "I00")
                    {
                        // Text-Dokument
                        var textInhalt = !string.IsNullOrEmpty(Dokument.Bezeichnung) && Verzeichnis.Unterkategorie?.CodexID != "I03" ? Dokument.Bezeichnung : Verzeichnis.Unterkategorie != null ? Verzeichnis.Unterkategorie.Bezeichnung : Verzeichnis.Hauptkategorie.CodexID != "I00" ? Verzeichnis.Hauptkategorie.Bezeichnung : "";
                        // The text is chosen in this order: Dokument.Bezeichnung if it is
                        // non-empty and the Unterkategorie CodexID is not "I03"; else the
                        // Unterkategorie's Bezeichnung if there is one; else the Hauptkategorie's
                        // Bezeichnung unless its CodexID is "I00"; else an empty string, which
                        // falls through to the file name.
                        if (!string.IsNullOrEmpty(textInhalt))
                        {
                            // Drops the first character of AuftragKey. Example: AuftragKey "A4711"
                            // and text "Notiz" give "4711 Notiz", and an empty key gives just
                            // "Notiz" with no leading space.
                            var auftragsnummer = !string.IsNullOrEmpty(Verzeichnis.AuftragKey) ? Verzeichnis.AuftragKey.Substring(1) : "";

                            return auftragsnummer + (!string.IsNullOrEmpty(auftragsnummer) ? " " : "") + textInhalt;
                        }
                    }
                }

                // Used when there is no Hauptkategorie, when the category is not a text category,
                // or when no text was found.
                return Dokument.Filename;
            }
        }

        public string SaveFilename
        {
            // Text documents are chosen by Dokument.IstNurTextDokument and get DisplayFilename
            // plus ".txt". Other documents use the stored Filename. In both cases the name passes
            // through FileHelper.ReplaceInvalidFileNameChars with "_" as the replacement.
            get { return FileHelper.ReplaceInvalidFileNameChars(Dokument.IstNurTextDokument ? DisplayFilename + ".txt" : Dokument.Filename, "_"); }
        }

        public Dokumente Dokument
        {
            // When the model has no Dokument, a new empty Dokumente is cached here but not
            // assigned to the model, so writes through this view model stay on that local object.
            get { return _Dokument ?? (_Dokument = _model.Dokument ?? new Dokumente()); }
        }

        public DokumentCheckout DokumentCheckout
        {
            get { return _DokumentCheckout; }
            set
            {
                // A null value is accepted and clears the checkout. A record whose DokumentGUID
                // differs from this document's GUID is rejected before anything changes.
                if (value != null && !string.Equals(value.DokumentGUID, Dokument.DokumentGUID))
                {
                    throw new InvalidOperationException("DokumentCheckout.DokumentGUID <> Dokument.DokumentGUID");
                }

                _DokumentCheckout = value;
                // Both checkout flags and AusgechecktDurch are raised, because all three are
                // computed from this record.
                OnPropertyChanged(DokumentCheckoutPropertyName);
                OnPropertyChanged(IstDokumentLokalAusgechecktPropertyName);
                OnPropertyChanged(IstDokumentExternAusgechecktPropertyName);
                OnPropertyChanged(AusgechecktDurchPropertyName);
            }
        }

        public string DokumentGUID
        {
            get { return _model.DokumentGUID; }
            set
            {
                if (value == _model.DokumentGUID) { return; }
                // Both caches are emptied so that Dokument does not keep the object for the old
                // GUID. Until _model.Dokument is assigned again, the next read creates a new empty
                // Dokumente.
                _Dokument = null;
                _model.Dokument = null;
                _model.DokumentGUID = value;
                OnPropertyChanged(DokumentGUIDPropertyName);
                OnPropertyChanged(DokumentPropertyName);
            }
        }

        public string ElternVerzeichnisGUID
        {
            get { return Verzeichnis.ElternVerzeichnisGUID; }
            set
            {
                if (value == Verzeichnis.ElternVerzeichnisGUID) { return; }
                // The cached parent object is dropped before the GUID changes, so Verzeichnis no
                // longer holds the parent for the old GUID.
                Verzeichnis.ElternVerzeichnis = null;
                Verzeichnis.ElternVerzeichnisGUID = value;
                OnPropertyChanged(ElternVerzeichnisGUIDPropertyName);
                OnPropertyChanged(VerzeichnisPropertyName);
                // Clears the path cache so it is read again. This raises OrdnerPfad only if a path
                // was cached.
                OrdnerPfad = null;
            }
        }

        public DateTime? ErstelltAm
        {
            get { return Dokument.ErstelltAm; }
            set
            {
                // DateTime? equality is lifted: two nulls are equal, and null differs from any
                // date.
                if (value == Dokument.ErstelltAm) { return; }
                Dokument.ErstelltAm = value;
                OnPropertyChanged(ErstelltAmPropertyName);
            }
        }

        public string ErstelltDurch
        {
            get { return Dokument.ErstelltDurch; }
            set
            {
                if (value == Dokument.ErstelltDurch) { return; }
                Dokument.ErstelltDurch = value;
                OnPropertyChanged(ErstelltDurchPropertyName);
            }
        }

        public string Filename
        {
            get { return Dokument.Filename; }
            set
            {
                if (value == Dokument.Filename) { return; }
                Dokument.Filename = value;
                OnPropertyChanged(FilenamePropertyName);
                // IsBitmapSource and DisplayFilename are raised as well, because both are computed
                // from the file name.
                OnPropertyChanged(IsBitmapSourcePropertyName);
                OnPropertyChanged(DisplayFilenamePropertyName);
            }
        }

        public string FilenameMitPfad
        {
            get { return Dokument.FilenameMitPfad; }
            set
            {
                if (value == Dokument.FilenameMitPfad) { return; }
                Dokument.FilenameMitPfad = value;
                OnPropertyChanged(FilenameMitPfadPropertyName);
                // The corrected path is read straight from Dokument, so this setter is where its
                // change gets announced.
                OnPropertyChanged(FilenameMitPfadKorrigiertPropertyName);
            }
        }

        public string FilenameMitPfadKorrigiert
        {
            get { return Dokument.FilenameMitPfadKorrigiert; }
        }

        public int FirmenNr
        {
            get { return Verzeichnis.FirmenNr; }
            set
            {
                if (value == Verzeichnis.FirmenNr) { return; }
                Verzeichnis.FirmenNr = value;
                OnPropertyChanged(FirmenNrPropertyName);
            }
        }

        public bool HatVolltext
        {
            // A Volltext that is only whitespace counts as no full text. The Volltext setter
            // raises this property.
            get { return !string.IsNullOrWhiteSpace(Volltext); }
        }

        public string HauptkategorieGUID
        {
            get { return Verzeichnis.HauptkategorieGUID; }
            set
            {
                if (value == Verzeichnis.HauptkategorieGUID) { return; }
                // The loaded Hauptkategorie object is cleared so that it is not kept for the old
                // GUID.
                Verzeichnis.Hauptkategorie = null;
                Verzeichnis.HauptkategorieGUID = value;
                OnPropertyChanged(HauptkategorieGUIDPropertyName);
                OnPropertyChanged(VerzeichnisPropertyName);
            }
        }

        public bool Highlighted
        {
            get { return _Highlighted; }
            set
            {
                if (value == _Highlighted) { return; }
                _Highlighted = value;
                OnPropertyChanged(HighlightedPropertyName);
            }
        }

        public long ID
        {
            get { return _model.ID; }
            set
            {
                if (value == _model.ID) { return; }
                _model.ID = value;
                OnPropertyChanged(IDPropertyName);
            }
        }

        public bool InDBGespeichert
        {
            get { return Dokument.InDBGespeichert; }
            set
            {
                if (value == Dokument.InDBGespeichert) { return; }
                Dokument.InDBGespeichert = value;
                OnPropertyChanged(InDBGespeichertPropertyName);
            }
        }

        public bool IsBitmapSource
        {
            get
            {
                // check for null or empty...
                if (string.IsNullOrEmpty(Filename)) { return false; }

                // get extension...
                return _BitmapSourceFileExtensions.Contains(Path.GetExtension(Filename).TrimStart('.'), StringComparer.OrdinalIgnoreCase);
            }
        }

        public bool IstDokumentExternAusgecheckt
        {
            get
            {
                // True only for a checkout of this document's non-empty GUID that is not held by
                // the same user on the same machine. A checkout by the same user on another
                // computer counts as external.
                if (_DokumentCheckout == null) { return false; }

                if (string.IsNullOrEmpty(Dokument.DokumentGUID)) { return false; }
                if (!string.Equals(_DokumentCheckout.DokumentGUID, Dokument.DokumentGUID)) { return false; }

                if (string.Equals(_DokumentCheckout.Computer, _MachineName)
                    & string.Equals(_DokumentCheckout.AusgechecktDurch, _UserName))
                { return false; }

                return true;
            }
        }

        public bool IstDokumentLokalAusgecheckt
        {
            get
            {
                // True only when the GUIDs match and both the user and the computer match. For a
                // matching checkout exactly one of the two flags is true, and without one both are
                // false.
                if (_DokumentCheckout == null) { return false; }

                if (string.IsNullOrEmpty(Dokument.DokumentGUID)) { return false; }
                if (!string.Equals(_DokumentCheckout.DokumentGUID, Dokument.DokumentGUID)) { return false; }

                if (!string.Equals(_DokumentCheckout.AusgechecktDurch, _UserName)) { return false; }

                if (!string.Equals(_DokumentCheckout.Computer, _MachineName)) { return false; }

                return true;
            }
        }

        public bool IstSelektiert
        {
            get { return _IstSelektiert; }
            set
            {
                if (value == _IstSelektiert) { return; }
                _IstSelektiert = value;
                OnPropertyChanged(IstSelektiertPropertyName);
            }
        }

        /// <summary>
        /// Gives access to the wrapped model, whose Dokument and Verzeichnis may differ from the
        /// cached objects here when those were created empty.
        /// </summary>
        public VerzeichnisseDokumente Model
        {
            get { return _model; }
        }

        public string OrdnerBezeichnung
        {
            get { return Verzeichnis.OrdnerBezeichnung; }
            set
            {
                if (value == Verzeichnis.OrdnerBezeichnung) { return; }
                // What is stored is the result of VerzeichnisDA.CorrectOrdnerBez, so it can differ
                // from the assigned value. The equality check compares the raw input with the
                // stored value.
                Verzeichnis.OrdnerBezeichnung = VerzeichnisDA.CorrectOrdnerBez(value);
                OnPropertyChanged(OrdnerBezeichnungPropertyName);
                // Clears the path cache so the next read takes the path from Verzeichnis again.
                OrdnerPfad = null;
            }
        }

        public string OrdnerPfad
        {
            get
            {
                // Reads Verzeichnis.OrdnerPfad once and keeps it. If that value is null, every
                // read asks Verzeichnis again.
                return _OrdnerPfad
                    ?? (_OrdnerPfad = Verzeichnis.OrdnerPfad);
            }
            set
            {
                // Returns early on an unchanged value. Assigning null when no path is cached
                // raises nothing.
                if (value == _OrdnerPfad) { return; }

                _OrdnerPfad = value;
                OnPropertyChanged(OrdnerPfadPropertyName);
            }
        }

        public string Schlagworte
        {
            get { return Dokument.Schlagworte; }
            set
            {
                if (value == Dokument.Schlagworte) { return; }
                Dokument.Schlagworte = value;
                OnPropertyChanged(SchlagwortePropertyName);
            }
        }

        public string UnterkategorieGUID
        {
            get { return Verzeichnis.UnterkategorieGUID; }
            set
            {
                if (value == Verzeichnis.UnterkategorieGUID) { return; }
                // The loaded Unterkategorie object is cleared so that it is not kept for the old
                // GUID.
                Verzeichnis.Unterkategorie = null;
                Verzeichnis.UnterkategorieGUID = value;
                OnPropertyChanged(UnterkategorieGUIDPropertyName);
                OnPropertyChanged(VerzeichnisPropertyName);
            }
        }

        public Verzeichnisse Verzeichnis
        {
            // When the model has no Verzeichnis, a new empty Verzeichnisse is cached here but not
            // assigned to the model.
            get { return _Verzeichnis ?? (_Verzeichnis = _model.Verzeichnis ?? new Verzeichnisse()); }
        }

        public string VerzeichnisGUID
        {
            get { return _model.VerzeichnisGUID; }
            set
            {
                if (value == _model.VerzeichnisGUID) { return; }
                // Both caches are cleared so that the folder for the new GUID is loaded. The
                // cached OrdnerPfad is reset as well.
                _Verzeichnis = null;
                _model.Verzeichnis = null;
                _model.VerzeichnisGUID = value;
                OnPropertyChanged(VerzeichnisGUIDPropertyName);
                OnPropertyChanged(VerzeichnisPropertyName);
                // Raises OrdnerPfad only if a path was cached before the reset.
                OrdnerPfad = null;
            }
        }

        public long VerzeichnisID
        {
            get { return Verzeichnis.ID; }
            set
            {
                if (value == Verzeichnis.ID) { return; }
                // Writes to the ID of the cached Verzeichnis object, not to the model's own ID,
                // which the ID property handles.
                Verzeichnis.ID = value;
                OnPropertyChanged(VerzeichnisIDPropertyName);
            }
        }

        public string Volltext
        {
            get { return Dokument.Volltext; }
            set
            {
                if (value == Dokument.Volltext) { return; }
                Dokument.Volltext = value;
                OnPropertyChanged(VolltextPropertyName);
                // HatVolltext is raised as well, because it is computed from Volltext.
                OnPropertyChanged(HatVolltextPropertyName);
            }
        }

        #endregion >>> Properties from Model <<<
    }
}
