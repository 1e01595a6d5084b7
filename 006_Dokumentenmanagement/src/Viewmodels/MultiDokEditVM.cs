/*
 * Backs an editor that changes shared metadata (main category, subcategory, folder path, title,
 * keywords and description) of one or several DokumenteVM objects at once. SetDokumente loads the
 * documents, builds one SelectionItem list per field and picks an initial entry for each. When the
 * documents disagree on a value, a placeholder entry showing PreserveText is selected, and that
 * field stays untouched. The original value of each field is captured right after its initial
 * selection, so DetectChanges (IsDirty) can compare against it and ApplyChanges writes back only
 * the fields not left on the placeholder. The two category commands rebuild dependent lists,
 * SelectOrdnerPfadCommand loads folder candidates and hands them to the injected callback, and a
 * cached preview image path is offered when exactly one file document is loaded.
 */
namespace Dokumentenmanagement.Viewmodels
{
    using Dokumentenmanagement.DB;
    using Dokumentenmanagement.Utils;
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.IO;
    using System.Linq;
    using Telerik.Windows.Controls;

    public class MultiDokEditVM : ViewModelBase
    {
        /// <summary>
        /// Display text of the placeholder entry meaning "keep each document's own value". It is
        /// also assigned directly to FilenameMitPfad and Beschreibung, and ApplyChanges and
        /// DetectChanges recognise it in Beschreibung by comparing the trimmed text.
        /// </summary>
        private const string PreserveText = "< unverändert beibehalten >";

        private List<DokumenteVM> _dokumente;
        public List<DokumenteVM> Dokumente
        {
            get => _dokumente;
            // Replacing the list sets the cached preview to null, which forces DocPreviewImgFile
            // to recompute on its next read, and raises notifications for every flag derived from
            // the list. The equality check compares references, so a new list holding the same
            // documents still triggers all of this.
            private set
            {
                if (_dokumente == value) return;
                _dokumente = value;
                RaisePropertyChanged();

                _docPreviewImgFile = null;
                RaisePropertyChanged(nameof(DocPreviewImgFile));
                RaisePropertyChanged(nameof(HasAny));
                RaisePropertyChanged(nameof(HasDocuments));
                RaisePropertyChanged(nameof(HasTemplates));
                RaisePropertyChanged(nameof(HasFiles));
                RaisePropertyChanged(nameof(HasTexts));
                RaisePropertyChanged(nameof(IsEditMode));
                RaisePropertyChanged(nameof(CanEditOrdnerPfad));
                RaisePropertyChanged(nameof(CanEditBeschreibung));
            }
        }

        /// <summary>
        /// True when at least one document already has a database ID; a document not yet stored has
        /// ID 0. SetDokumente uses this to decide whether a single file path can be shown.
        /// </summary>
        public bool IsEditMode
        {
            get
            {
                return Dokumente.Any(x => x.ID != 0);
            }
        }
        public bool HasAny
        {
            get
            {
                return Dokumente.Any();
            }
        }
        /// <summary>
        /// A document whose Verzeichnis or Hauptkategorie is null counts neither as template nor as
        /// document, because the null-conditional comparison yields false against both true and
        /// false. HasTexts and HasFiles treat such documents the same way.
        /// </summary>
        public bool HasTemplates
        {
            get
            {
                return Dokumente.Any(d => d.Verzeichnis?.Hauptkategorie?.IstVorlage == true);
            }
        }
        public bool HasDocuments
        {
            get
            {
                return Dokumente.Any(d => d.Verzeichnis?.Hauptkategorie?.IstVorlage == false);
            }
        }
        public bool HasTexts
        {
            get
            {
                return Dokumente.Any(d => d.Verzeichnis?.Hauptkategorie?.NurTextErlaubt == true);
            }
        }
        public bool HasFiles
        {
            get
            {
                return Dokumente.Any(d => d.Verzeichnis?.Hauptkategorie?.NurTextErlaubt == false);
            }
        }
        /// <summary>
        /// The folder path is editable only when the global switch allows it, documents are loaded,
        /// and neither category is left on its placeholder. Both category setters re-raise this
        /// property so the binding follows the selection.
        /// </summary>
        public bool CanEditOrdnerPfad
        {
            get
            {
                if (CodexSSt.HideOrdnerBearbeitung)
                    return false;

                if (Dokumente.Count == 0)
                    return false;

                if (HauptkategorieSelectedItem?.IsPreservationItem == true)
                    return false;

                if (UnterkategorieSelectedItem?.IsPreservationItem == true)
                    return false;

                return true;
            }
        }
        /// <summary>
        /// The description (Volltext) can be edited only for exactly one document in a text-only
        /// category; otherwise SetDokumente fills Beschreibung with PreserveText.
        /// </summary>
        public bool CanEditBeschreibung
        {
            get
            {
                return (Dokumente.Count == 1 && HasTexts);
            }
        }

        private int _firmenNr;
        public int FirmenNr
        {
            get => _firmenNr;
            set
            {
                if (value == _firmenNr) return;
                _firmenNr = value;
                RaisePropertyChanged();
            }
        }

        private string _adresseKey;
        public string AdresseKey
        {
            get => _adresseKey;
            set
            {
                if (value == _adresseKey) return;
                _adresseKey = value;
                RaisePropertyChanged();
            }
        }

        private string _auftragKey;
        public string AuftragKey
        {
            get => _auftragKey;
            set
            {
                if (value == _auftragKey) return;
                _auftragKey = value;
                RaisePropertyChanged();
            }
        }

        private string _filenameMitPfad;
        public string FilenameMitPfad
        {
            get => _filenameMitPfad;
            set
            {
                if (value == _filenameMitPfad) return;
                _filenameMitPfad = value;
                RaisePropertyChanged();

                // A new path also resets the cached preview to null so it is recomputed on its
                // next read.
                _docPreviewImgFile = null;
                RaisePropertyChanged(nameof(DocPreviewImgFile));
            }
        }

        /// <summary>
        /// Entry of one of the selection lists. The placeholder entry has IsPreservationItem set,
        /// DisplayMember equal to PreserveText and a null Value, so reading its Value as a GUID
        /// gives null.
        /// </summary>
        public class SelectionItem<T>
        {
            public bool IsPreservationItem { get; set; }
            public string DisplayMember { get; set; }
            public T Value { get; set; }
        }

        private ObservableCollection<SelectionItem<string>> _ordnerPfadSelectionItems;
        public ObservableCollection<SelectionItem<string>> OrdnerPfadSelectionItems
        {
            get => _ordnerPfadSelectionItems;
            set
            {
                if (value == _ordnerPfadSelectionItems) return;
                _ordnerPfadSelectionItems = value;
                RaisePropertyChanged();
            }
        }

        private SelectionItem<string> _ordnerPfadSelectedItem;
        public SelectionItem<string> OrdnerPfadSelectedItem
        {
            get => _ordnerPfadSelectedItem;
            set
            {
                if (value == _ordnerPfadSelectedItem) return;
                _ordnerPfadSelectedItem = value;
                RaisePropertyChanged();

                // Choosing a real entry copies its value into OrdnerPfad, while choosing the
                // placeholder or null leaves OrdnerPfad as it was. For this reason ApplyChanges
                // and DetectChanges check the selected item and not OrdnerPfad alone.
                if (_ordnerPfadSelectedItem != null && !_ordnerPfadSelectedItem.IsPreservationItem)
                {
                    OrdnerPfad = _ordnerPfadSelectedItem.Value;
                }
            }
        }

        /// <summary>
        /// This field and the other Original fields hold the value each field had right after
        /// SetDokumente; DetectChanges compares the current values against them.
        /// </summary>
        private string _ordnerPfadOriginal;
        private string _ordnerPfad;
        public string OrdnerPfad
        {
            get => _ordnerPfad;
            set
            {
                if (value == _ordnerPfad) return;
                _ordnerPfad = value;
                RaisePropertyChanged();
            }
        }

        private List<Hauptkategorien> AlleHauptkategorien { get; }
        private List<Hauptkategorien> Hauptkategorien
        {
            get
            {
                // Categories are offered only when all loaded documents share one kind: text
                // documents, file documents or file templates. Any mix, for example one text
                // document and one file document (HasTexts and HasFiles both true), matches none
                // of the three cases and yields an empty list, so the list holds at most the
                // placeholder. Text-only templates and documents without a category also end in
                // the empty list.
                var onlyTextDocuments = HasDocuments && !HasTemplates && HasTexts && !HasFiles;
                var onlyTemplates = !HasDocuments && HasTemplates && !HasTexts && HasFiles;
                var onlyFileDocuments = HasDocuments && !HasTemplates && !HasTexts && HasFiles;

                if (onlyTextDocuments)
                {
                    return
                        AlleHauptkategorien
                            .Where(x => !x.IstVorlage && x.NurTextErlaubt)
                            .ToList();
                }

                if (onlyFileDocuments)
                {
                    return
                        AlleHauptkategorien
                            .Where(x => !x.IstVorlage && !x.NurTextErlaubt)
                            .ToList();
                }

                if (onlyTemplates)
                {
                    return
                        AlleHauptkategorien
                            .Where(x => x.IstVorlage && !x.NurTextErlaubt)
                            .ToList();
                }

                return new List<Hauptkategorien>();
            }
        }

        private ObservableCollection<SelectionItem<string>> _hauptkategorieSelectionItems;
        public ObservableCollection<SelectionItem<string>> HauptkategorieSelectionItems
        {
            get => _hauptkategorieSelectionItems;
            set
            {
                if (value == _hauptkategorieSelectionItems) return;
                _hauptkategorieSelectionItems = value;
                RaisePropertyChanged();
            }
        }

        private SelectionItem<string> _hauptkategorieSelectedItem;
        public SelectionItem<string> HauptkategorieSelectedItem
        {
            get => _hauptkategorieSelectedItem;
            set
            {
                if (value == _hauptkategorieSelectedItem) return;
                _hauptkategorieSelectedItem = value;
                RaisePropertyChanged();
                // CanEditOrdnerPfad depends on whether the placeholder is selected. Changing the
                // selection alone does not rebuild the subcategories;
                // HauptkategorieSelectedCommand does that.
                RaisePropertyChanged(nameof(CanEditOrdnerPfad));
            }
        }
        private string _hauptkategorieGUIDOriginal;
        public string HauptkategorieGUID
        {
            // Null when nothing is selected or when the placeholder is selected.
            get => HauptkategorieSelectedItem?.Value;
        }

        private List<Unterkategorien> AlleUnterkategorien { get; }
        private List<Unterkategorien> Unterkategorien
        {
            get
            {
                // Filters by the currently selected main category, so it must be read only after
                // HauptkategorieSelectedItem is set. With the placeholder selected,
                // HauptkategorieGUID is null and only subcategories whose HauptkategorieGUID is
                // null match.
                return
                    AlleUnterkategorien
                        .Where(x => x.HauptkategorieGUID == HauptkategorieGUID)
                        .ToList();
            }
        }
        private ObservableCollection<SelectionItem<string>> _unterkategorieSelectionItems;
        public ObservableCollection<SelectionItem<string>> UnterkategorieSelectionItems
        {
            get => _unterkategorieSelectionItems;
            set
            {
                if (value == _unterkategorieSelectionItems) return;
                _unterkategorieSelectionItems = value;
                RaisePropertyChanged();
            }
        }

        private SelectionItem<string> _unterkategorieSelectedItem;
        public SelectionItem<string> UnterkategorieSelectedItem
        {
            get => _unterkategorieSelectedItem;
            set
            {
                if (value == _unterkategorieSelectedItem) return;
                _unterkategorieSelectedItem = value;
                RaisePropertyChanged();
                RaisePropertyChanged(nameof(CanEditOrdnerPfad));
            }
        }
        private string _unterkategorieGUIDOriginal;
        public string UnterkategorieGUID
        {
            get => UnterkategorieSelectedItem?.Value;
        }

        private ObservableCollection<SelectionItem<string>> _bezeichnungSelectionItems;
        public ObservableCollection<SelectionItem<string>> BezeichnungSelectionItems
        {
            get => _bezeichnungSelectionItems;
            set
            {
                if (value == _bezeichnungSelectionItems) return;
                _bezeichnungSelectionItems = value;
                RaisePropertyChanged();
            }
        }

        private SelectionItem<string> _bezeichnungSelectedItem;
        public SelectionItem<string> BezeichnungSelectedItem
        {
            get => _bezeichnungSelectedItem;
            set
            {
                if (value == _bezeichnungSelectedItem) return;
                _bezeichnungSelectedItem = value;
                RaisePropertyChanged();

                // As with the folder path, the placeholder or a null selection leaves Bezeichnung
                // unchanged.
                if (_bezeichnungSelectedItem != null && !_bezeichnungSelectedItem.IsPreservationItem)
                {
                    Bezeichnung = _bezeichnungSelectedItem.Value;
                }
            }
        }

        private string _bezeichnungOriginal;
        private string _bezeichnung;
        public string Bezeichnung
        {
            get => _bezeichnung;
            set
            {
                if (value == _bezeichnung) return;
                _bezeichnung = value;
                RaisePropertyChanged();
            }
        }

        private ObservableCollection<SelectionItem<string>> _schlagworteSelectionItems;
        public ObservableCollection<SelectionItem<string>> SchlagworteSelectionItems
        {
            get => _schlagworteSelectionItems;
            set
            {
                if (value == _schlagworteSelectionItems) return;
                _schlagworteSelectionItems = value;
                RaisePropertyChanged();
            }
        }

        private SelectionItem<string> _schlagworteSelectedItem;
        public SelectionItem<string> SchlagworteSelectedItem
        {
            get => _schlagworteSelectedItem;
            set
            {
                if (value == _schlagworteSelectedItem) return;
                _schlagworteSelectedItem = value;
                RaisePropertyChanged();

                // The placeholder or a null selection leaves Schlagworte unchanged.
                if (_schlagworteSelectedItem != null && !_schlagworteSelectedItem.IsPreservationItem)
                {
                    Schlagworte = _schlagworteSelectedItem.Value;
                }
            }
        }

        private string _schlagworteOriginal;
        private string _schlagworte;
        public string Schlagworte
        {
            get => _schlagworte;
            set
            {
                if (value == _schlagworte) return;
                _schlagworte = value;
                RaisePropertyChanged();
            }
        }

        private string _beschreibungOriginal;
        private string _beschreibung;
        public string Beschreibung
        {
            get => _beschreibung;
            set
            {
                if (value == _beschreibung) return;
                _beschreibung = value;
                RaisePropertyChanged();
            }
        }

        private string _docPreviewImgFile;
        public string DocPreviewImgFile
        {
            get
            {
                // The value is computed on demand. Null means not yet computed and an empty string
                // means no preview. Only a single document in a file category gets a preview, and
                // the result is cached until the Dokumente or FilenameMitPfad setter resets the
                // field to null.
                if (_docPreviewImgFile == null)
                {
                    if (Dokumente.Count == 1 && HasFiles)
                        _docPreviewImgFile = CreateDocPreviewImgFile(Dokumente[0]);
                    else
                        _docPreviewImgFile = "";
                }

                return _docPreviewImgFile;
            }
            set
            {
                if (value == _docPreviewImgFile) return;
                _docPreviewImgFile = value;
                RaisePropertyChanged();
            }
        }

        public MultiDokEditVM(IEnumerable<Hauptkategorien> alleHauptkategorien,
                              IEnumerable<Unterkategorien> alleUnterkategorien,
                              OrdnerAuswaehlenDelegate callbackOrdnerAuswaehlen)
        {
            // Dokumente starts as an empty list so the flag properties never read null. Both
            // category sequences are copied into lists once, and the filtered views are recomputed
            // from these lists on each read.
            Dokumente = new List<DokumenteVM>();
            AlleUnterkategorien = alleUnterkategorien.ToList();
            AlleHauptkategorien = alleHauptkategorien.ToList();

            CallbackOrdnerAuswaehlen = callbackOrdnerAuswaehlen;
        }

        public void SetDokumente(IEnumerable<DokumenteVM> dokumente)
        {
            // Order matters here. The main category must be selected before the subcategory list
            // is built, because Unterkategorien filters by HauptkategorieGUID. Each Original field
            // is read right after its selected item is set, because that setter may copy the
            // item's value into the field.
            Dokumente = dokumente.ToList();

            // The context keys come from the first document that has one. OnSelectOrdnerPfad
            // passes them to the folder loaders.
            FirmenNr = Dokumente.FirstOrDefault(x => x.FirmenNr != 0)?.FirmenNr ?? 0;
            AdresseKey = Dokumente.FirstOrDefault(x => !string.IsNullOrEmpty(x.AdresseKey))?.AdresseKey;
            AuftragKey = Dokumente.FirstOrDefault(x => !string.IsNullOrEmpty(x.AuftragKey))?.AuftragKey;

            // The file path is shown only for a single new document. When editing stored documents
            // or handling several documents, the placeholder text is shown instead.
            FilenameMitPfad = (IsEditMode == false && Dokumente.Count == 1)
                            ? Dokumente[0].FilenameMitPfad
                            : PreserveText;

            //Hauptkategorie
            HauptkategorieSelectionItems = BuildSelectionItems(Hauptkategorien, h => h.Bezeichnung, h => h.HauptkategorieGUID);
            // Selects the common GUID when all documents agree and the placeholder otherwise. If
            // the common GUID is not among the offered categories, for example because
            // Hauptkategorien returned an empty list, the result is null.
            HauptkategorieSelectedItem = FindInitialSelectedItem(HauptkategorieSelectionItems, d => d.HauptkategorieGUID);
            _hauptkategorieGUIDOriginal = HauptkategorieGUID;

            //Unterkategorie
            UnterkategorieSelectionItems = BuildSelectionItems(Unterkategorien, u => u.Bezeichnung, u => u.UnterkategorieGUID);
            UnterkategorieSelectedItem = FindInitialSelectedItem(UnterkategorieSelectionItems, d => d.UnterkategorieGUID);
            _unterkategorieGUIDOriginal = UnterkategorieGUID;

            //OrdnerPfad (nur 1 dok möglich)
            var ordnerPfadDistinct = Dokumente.GroupBy(d => d.OrdnerPfad ?? "").Count();
            // Folder suggestions come from the first document only when all documents share one
            // path, with null and empty counting as the same path. Example: paths A, A and null
            // form two groups, so Take(0) yields nothing. The list then holds only the
            // placeholder, and FindInitialSelectedItem picks it because the values differ.
            var onlyFirst = Dokumente.Take(ordnerPfadDistinct == 1 ? 1 : 0);

            OrdnerPfadSelectionItems = BuildSelectionItems(onlyFirst.ToList(), d => d.OrdnerPfad, d => d.OrdnerPfad ?? "");
            OrdnerPfadSelectedItem = FindInitialSelectedItem(OrdnerPfadSelectionItems, d => d.OrdnerPfad ?? "");
            // When the placeholder is selected, its setter does not touch OrdnerPfad. The recorded
            // original is then whatever OrdnerPfad held before this call.
            _ordnerPfadOriginal = OrdnerPfad;

            //Bezeichnung
            BezeichnungSelectionItems = BuildSelectionItems(Dokumente.ToList(), d => d.Bezeichnung, d => d.Bezeichnung ?? "");
            // The entry values use ?? "" to match the key that FindInitialSelectedItem groups by,
            // so documents with a null title still find their entry.
            BezeichnungSelectedItem = FindInitialSelectedItem(BezeichnungSelectionItems, d => d.Bezeichnung ?? "");
            _bezeichnungOriginal = Bezeichnung;

            //Schlagwort
            SchlagworteSelectionItems = BuildSelectionItems(Dokumente.ToList(), d => d.Schlagworte, d => d.Schlagworte ?? "");
            SchlagworteSelectedItem = FindInitialSelectedItem(SchlagworteSelectionItems, d => d.Schlagworte ?? "");
            _schlagworteOriginal = Schlagworte;

            //Beschreibung
            Beschreibung = (CanEditBeschreibung)
                        ? Dokumente[0].Volltext
                        : PreserveText;
            // This original may be the placeholder text. DetectChanges and ApplyChanges skip
            // Beschreibung while it still reads PreserveText.
            _beschreibungOriginal = Beschreibung;
        }
        public void ResetDokumente()
        {
            // Rebuilds every list and selection from the documents' current values and discards
            // edits not yet applied. ToList inside SetDokumente creates a new list, so the
            // Dokumente setter fires again and drops the cached preview.
            SetDokumente(Dokumente);
        }

        public DelegateCommand HauptkategorieSelectedCommand
        {
            get
            {
                return _hauptkategorieSelectedCommand ?? (_hauptkategorieSelectedCommand = new DelegateCommand(OnHauptkategorieSelected));
            }
        }
        private DelegateCommand _hauptkategorieSelectedCommand;
        private void OnHauptkategorieSelected(object obj)
        {
            // Unterkategorien updaten
            UnterkategorieSelectionItems = BuildSelectionItems(Unterkategorien, x => x.Bezeichnung, x => x.UnterkategorieGUID);

            // Ordnervorschlag löschen
            OrdnerPfadSelectionItems = BuildSelectionItems(new List<string>(), x => x, x => x);

            // Keeping the main category also keeps the dependent fields, so their placeholders are
            // selected.
            if (HauptkategorieSelectedItem != null && HauptkategorieSelectedItem.IsPreservationItem)
            {
                UnterkategorieSelectedItem = UnterkategorieSelectionItems.FirstOrDefault(x => x.IsPreservationItem);
                OrdnerPfadSelectedItem = OrdnerPfadSelectionItems.FirstOrDefault(x => x.IsPreservationItem);
            }
            else
            {
                // PreserveItem entfernen, falls vorhanden
                var preserveItem = UnterkategorieSelectionItems.FirstOrDefault(x => x.IsPreservationItem);
                // A concrete main category needs concrete dependent values, so the placeholder
                // entries are removed; Remove does nothing when no placeholder exists. Until the
                // user picks again, the null selections make ApplyChanges write a null
                // UnterkategorieGUID and the current OrdnerPfad text, which clearing
                // OrdnerPfadSelectedItem does not change.
                UnterkategorieSelectionItems.Remove(preserveItem);
                UnterkategorieSelectedItem = null;

                // PreserveItem entfernen, falls vorhanden
                var preserveItem2 = OrdnerPfadSelectionItems.FirstOrDefault(x => x.IsPreservationItem);
                OrdnerPfadSelectionItems.Remove(preserveItem2);
                OrdnerPfadSelectedItem = null;
            }
        }

        public DelegateCommand UnterkategorieSelectedCommand
        {
            get
            {
                return _unterkategorieSelectedCommand ?? (_unterkategorieSelectedCommand = new DelegateCommand(OnUnterkategorieSelected));
            }
        }
        private DelegateCommand _unterkategorieSelectedCommand;
        private void OnUnterkategorieSelected(object obj)
        {
            // Ordnervorschlag löschen
            OrdnerPfadSelectionItems = BuildSelectionItems(new List<string>(), x => x, x => x);

            // Same rule as for the main category. A kept subcategory keeps the folder path;
            // otherwise the folder placeholder is removed and the selection is cleared.
            if (UnterkategorieSelectedItem != null && UnterkategorieSelectedItem.IsPreservationItem)
            {
                OrdnerPfadSelectedItem = OrdnerPfadSelectionItems.FirstOrDefault(x => x.IsPreservationItem);
            }
            else
            {
                // PreserveItem entfernen, falls vorhanden
                var preserveItem = OrdnerPfadSelectionItems.FirstOrDefault(x => x.IsPreservationItem);
                OrdnerPfadSelectionItems.Remove(preserveItem);
                OrdnerPfadSelectedItem = null;
            }
        }

        /// <summary>
        /// Receives the candidate folders and returns the chosen one; a null return leaves
        /// OrdnerPfad unchanged.
        /// </summary>
        public delegate Verzeichnisse OrdnerAuswaehlenDelegate(IEnumerable<Verzeichnisse> ordner);
        private OrdnerAuswaehlenDelegate CallbackOrdnerAuswaehlen { get; }

        public DelegateCommand SelectOrdnerPfadCommand
        {
            get
            {
                return _SelectOrdnerPfadCommand ?? (_SelectOrdnerPfadCommand = new DelegateCommand(OnSelectOrdnerPfad));
            }
        }
        private DelegateCommand _SelectOrdnerPfadCommand;
        private void OnSelectOrdnerPfad(object obj)
        {
            List<Verzeichnisse> ordnerListe;

            // A selected subcategory takes precedence. Otherwise the main category's folders are
            // loaded, and HauptkategorieGUID may then be null if the placeholder is selected.
            if (!string.IsNullOrEmpty(UnterkategorieGUID))
            {
                ordnerListe = VerzeichnisDA.LoadUnterkategorienOrdner(FirmenNr, UnterkategorieGUID, AdresseKey, AuftragKey, false);
            }
            else
            {
                ordnerListe = VerzeichnisDA.LoadHauptkategorienOrdner(FirmenNr, HauptkategorieGUID, AdresseKey, AuftragKey, false);
            }

            // CallbackOrdnerAuswaehlen is invoked null-conditionally, so without a callback
            // nothing happens.
            var ausgewaehltes = CallbackOrdnerAuswaehlen?.Invoke(ordnerListe);
            if (ausgewaehltes != null)
            {
                // The placeholder must be cleared first. While it is still selected, ApplyChanges
                // and DetectChanges would ignore the new OrdnerPfad.
                if (OrdnerPfadSelectedItem?.IsPreservationItem == true)
                    OrdnerPfadSelectedItem = null;
                OrdnerPfad = ausgewaehltes.OrdnerPfad;
            }
        }

        /// <summary>
        /// Recomputed on every read; nothing is cached.
        /// </summary>
        public bool IsDirty => DetectChanges();

        public void ApplyChanges()
        {
            // Writes each field to every document unless that field's placeholder is selected. A
            // null selection counts as a concrete choice, so for example an unselected subcategory
            // writes a null UnterkategorieGUID to all documents.
            foreach (var dok in Dokumente)
            {
                if (HauptkategorieSelectedItem is null || !HauptkategorieSelectedItem.IsPreservationItem)
                    dok.HauptkategorieGUID = HauptkategorieGUID;

                if (UnterkategorieSelectedItem is null || !UnterkategorieSelectedItem.IsPreservationItem)
                    dok.UnterkategorieGUID = UnterkategorieGUID;

                if (OrdnerPfadSelectedItem is null || !OrdnerPfadSelectedItem.IsPreservationItem)
                    dok.OrdnerPfad = OrdnerPfad;

                if (BezeichnungSelectedItem is null || !BezeichnungSelectedItem.IsPreservationItem)
                    dok.Bezeichnung = Bezeichnung;

                if (SchlagworteSelectedItem is null || !SchlagworteSelectedItem.IsPreservationItem)
                    dok.Schlagworte = Schlagworte;

                // Beschreibung is compared with the placeholder after trimming. It is written only
                // to documents in a text-only category, so file documents in the same batch keep
                // their Volltext.
                if (Beschreibung?.Trim() != PreserveText)
                {
                    if (dok.Verzeichnis.Hauptkategorie?.NurTextErlaubt == true)
                        dok.Volltext = Beschreibung;
                }
            }
        }

        private bool DetectChanges()
        {
            // Mirrors ApplyChanges field by field. A field counts as changed only if it would be
            // written and differs from the value captured in SetDokumente, and the method returns
            // at the first difference.
            if (HauptkategorieSelectedItem is null || !HauptkategorieSelectedItem.IsPreservationItem)
            {
                if (HauptkategorieGUID != _hauptkategorieGUIDOriginal)
                    return true;
            }

            if (UnterkategorieSelectedItem is null || !UnterkategorieSelectedItem.IsPreservationItem)
            {
                if (UnterkategorieGUID != _unterkategorieGUIDOriginal)
                    return true;
            }

            if (OrdnerPfadSelectedItem is null || !OrdnerPfadSelectedItem.IsPreservationItem)
            {
                if (OrdnerPfad != _ordnerPfadOriginal)
                    return true;
            }

            if (BezeichnungSelectedItem is null || !BezeichnungSelectedItem.IsPreservationItem)
            {
                if (Bezeichnung != _bezeichnungOriginal)
                    return true;
            }

            if (SchlagworteSelectedItem is null || !SchlagworteSelectedItem.IsPreservationItem)
            {
                if (Schlagworte != _schlagworteOriginal)
                    return true;
            }

            if (Beschreibung?.Trim() != PreserveText)
            {
                if (Beschreibung != _beschreibungOriginal)
                    return true;
            }

            return false;
        }

        private SelectionItem<TValue> FindInitialSelectedItem<TValue>(IEnumerable<SelectionItem<TValue>> selectionItems, Func<DokumenteVM, TValue> valueSelector) where TValue : class
        {
            SelectionItem<TValue> items = null;

            // Groups the documents by the field's value and keeps one document per distinct value.
            // Exactly one distinct value selects the matching real entry; zero or several values
            // select the placeholder. Example: titles Rechnung, Rechnung and Angebot give two
            // groups, so the placeholder is chosen. With no documents the list has no placeholder,
            // so the result is null.
            var distinctDokumente =
                Dokumente
                    .GroupBy(valueSelector)
                    .Select(g => g.First())
                    .ToList();

            if (distinctDokumente.Count == 1)
            {
                TValue searchedValue = valueSelector(distinctDokumente.First());
                // Equals is the static object method, so a null value on either side is compared
                // without throwing.
                items =
                    selectionItems
                        .FirstOrDefault(
                            x => Equals(x.Value, searchedValue)
                                 && !x.IsPreservationItem);
            }
            else
            {
                items =
                    selectionItems
                        .FirstOrDefault(x => x.IsPreservationItem);
            }

            return items;
        }

        private ObservableCollection<SelectionItem<TValue>> BuildSelectionItems<TSource, TValue>(IEnumerable<TSource> sourceItems,
                                                                                                 Func<TSource, string> displayMemberSelector,
                                                                                                 Func<TSource, TValue> valueSelector) where TValue : class
        {
            // Projects each source item to an entry, keeps the first entry per distinct Value and
            // sorts by display text. Example: titles Rechnung, Angebot and Rechnung for three
            // documents give the placeholder followed by Angebot and Rechnung.
            var selectionItems =
                sourceItems
                    .Select(x => new SelectionItem<TValue>
                    {
                        DisplayMember = displayMemberSelector(x),
                        Value = valueSelector(x)
                    })
                    .GroupBy(x => x.Value)
                    .Select(g => g.First())
                    .OrderBy(x => x.DisplayMember)
                    .ToList();

            var anzahlDokumente = Dokumente.Count();

            // The decision depends on the number of loaded documents, not on the source size, so
            // an empty source still gets the placeholder when several documents are loaded.
            // Inserting after sorting keeps the placeholder first.
            if (anzahlDokumente > 1) //Multiple Dokumente
            {
                selectionItems
                    .Insert(0, new SelectionItem<TValue> { DisplayMember = PreserveText, Value = null, IsPreservationItem = true });
            }

            return new ObservableCollection<SelectionItem<TValue>>(selectionItems);
        }

        private string CreateDocPreviewImgFile(DokumenteVM dok)
        {
            // Text-only documents have no file to preview.
            if (dok.Verzeichnis.Hauptkategorie?.NurTextErlaubt == true)
                return "";

            // An unsaved document (ID 0) is read from its local path. A stored document gets its
            // path from DokumentDA.Filename.
            string docFilename = dok.ID == 0
                               ? dok.FilenameMitPfad
                               : DokumentDA.Filename(dok.Dokument, false, true, true);

            if (!File.Exists(docFilename))
                return "";

            // Image files are shown directly without conversion.
            if (FileHelper.IsImageFile(docFilename))
                return docFilename;

            if (string.Equals(Path.GetExtension(docFilename), ".pdf", StringComparison.OrdinalIgnoreCase))
            {
                List<string> jpgErg = null;
                try
                {
                    // The PDF is rendered to JPEG files in the temporary directory and the first
                    // resulting file is used. A conversion error is logged as a warning, and the
                    // method then falls through to the empty string, which means no preview.
                    jpgErg = PdfToJpgConverter.Convert(docFilename, CodexSSt.TempVerzeichnis, 1, 1, 0);
                }
                catch (Exception ex)
                {
                    Logging.DmsLogger.Instance.WriteEntry(string.Format("{0}: Fehler beim Erstellen der Dokumentvorschau\n{1}", nameof(CreateDocPreviewImgFile), ex), System.Diagnostics.TraceEventType.Warning);
                }

                if (jpgErg != null && jpgErg.Count > 0)
                    return jpgErg[0];
            }

            // Other file types, and PDFs that produced no image, get no preview.
            return "";
        }
    }
}
