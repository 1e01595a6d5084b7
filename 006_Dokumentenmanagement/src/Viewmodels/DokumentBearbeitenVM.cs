/*
 * Backs a modal dialog with two modes, chosen by the ID of the first passed document. In add mode,
 * documents are added to a preset place made of company, address and order keys, categories and
 * folder. In edit mode, existing documents are re-filed and edited in bulk. New documents come
 * from a file dialog, Explorer or Outlook drag-and-drop, a scanner, or as empty text entries, and
 * each lands both in Dokumente for display and in ZuSpeicherndeDokumente as pending work. The grid
 * selection is mirrored into SelDoks and handed to MultiDokEditVM, whose pending edits are applied
 * or discarded through AenderungenUebernehmen before any action that changes the list or the
 * selection. Nothing reaches the database until the window closes with a non-null DialogResult:
 * OnWindowClosing then validates, saves all queued documents through one context, records the
 * results in GespeicherteDokumente and deletes temp files and, if chosen, the original source
 * files.
 */
using Dokumentenmanagement.DB;
using Dokumentenmanagement.Interfaces;
using Dokumentenmanagement.Startup;
using Dokumentenmanagement.Utils;
using Dokumentenmanagement.Viewmodels.MenuVMs;
using Dokumentenmanagement.Views;
using Microsoft.CSharp.RuntimeBinder;
using Microsoft.Win32;
using MvvmDialogs;
using OutlookMessageWrapper;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;
using ProgressViewModel = Common.VB.Classes.ProgressViewModel;

namespace Dokumentenmanagement.Viewmodels
{
    /// <summary>
    /// Implements IModalDialogViewModel so the MvvmDialogs service can show it modally and read
    /// DialogResult; null means the user has not confirmed, and any non-null value switches the
    /// closing handler into its save path.
    /// </summary>
    public class DokumentBearbeitenVM : ViewModelBase, IModalDialogViewModel
    {
        private MultiDokEditVM _multiDokEditVM;
        private bool? _dialogResult;
        private bool _windowTopmost;
        private bool _showProgress;
        private bool _isBusy;
        private bool _isViewLoaded;
        private bool _checkAllDocumentsCheckMark;
        private bool _isViewClosingDone;
        private DelegateCommand _windowClosingCommand;
        private DelegateCommand _historieAnzeigenCommand;
        private DelegateCommand _scannenCommand;
        private DelegateCommand _speichernUndSchliessenCommand;
        private DelegateCommand _dropCommand;
        private DelegateCommand _dragOverCommand;
        private DelegateCommand _hinzufuegenCommand;
        private DelegateCommand _EntfernenCommand;
        private DelegateCommand _dokumentSelectingCommand;
        private DelegateCommand _dokumentSelectedCommand;
        private DelegateCommand _uebernehmenCommand;
        /// <summary>
        /// Mirror of the grid selection, kept in sync only by OnDokumentSelectedAsync; code here
        /// that changes the selection sets IstSelektiert on the documents instead of editing this
        /// collection.
        /// </summary>
        private ObservableCollection<DokumenteVM> _selDoks = new ObservableCollection<DokumenteVM>();

        public string Title { get; set; }
        public ProgressViewModel Progress { get; set; } = new ProgressViewModel();
        public MultiDokEditVM MultiDokEditVM
        {
            get => _multiDokEditVM;
            set
            {
                if (_multiDokEditVM == value) return;
                _multiDokEditVM = value;
                RaisePropertyChanged(nameof(MultiDokEditVM));
            }
        }
        /// <summary>
        /// Template for new documents in add mode, holding the placement fields copied from the
        /// first passed document; null in edit mode, which is exactly what IsEditMode tests and
        /// what the add actions reject.
        /// </summary>
        private DokumenteVM NewDokDefault { get; }

        public ObservableCollection<DokumenteVM> SelDoks => _selDoks;
        public bool IsDokListEmtpy => Dokumente == null || Dokumente.Count == 0;
        public bool IsEditMode => NewDokDefault == null;
        public bool IsDragDropEnabled => !IsEditMode;

        public bool? DialogResult
        {
            get => _dialogResult;
            set
            {
                if (value == _dialogResult) return;
                _dialogResult = value;
                RaisePropertyChanged(nameof(DialogResult));
            }
        }
        public bool WindowTopmost
        {
            get => _windowTopmost;
            set
            {
                if (value == _windowTopmost) return;
                _windowTopmost = value;
                RaisePropertyChanged(nameof(WindowTopmost));
            }
        }
        /// <summary>
        /// Switched on by DokumenteInDBSpeichernAsync right before the save loop and not reset
        /// anywhere in this class.
        /// </summary>
        public bool ShowProgress
        {
            get => _showProgress;
            set
            {
                if (value == _showProgress) return;
                _showProgress = value;
                RaisePropertyChanged(nameof(ShowProgress));
            }
        }
        /// <summary>
        /// Set only while OnWindowClosing runs the save; while true, every further close attempt is
        /// refused.
        /// </summary>
        public bool IsBusy
        {
            get => _isBusy;
            set
            {
                if (value == _isBusy) return;
                _isBusy = value;
                RaisePropertyChanged(nameof(IsBusy));
            }
        }
        public bool IsViewLoaded
        {
            get => _isViewLoaded;
            set
            {
                if (value == _isViewLoaded) return;
                _isViewLoaded = value;
                RaisePropertyChanged(nameof(IsViewLoaded));
            }
        }
        public bool CheckAllDocumentsCheckMark
        {
            get => _checkAllDocumentsCheckMark;
            set
            {
                if (value == _checkAllDocumentsCheckMark) return;

                // Pending multi-edit changes are settled first; on Cancel the setter returns
                // before storing the value, so the property keeps its old value and no document's
                // selection changes.
                if (AenderungenUebernehmen(true) == MsgResult.Cancel) return;

                _checkAllDocumentsCheckMark = value;
                RaisePropertyChanged(nameof(CheckAllDocumentsCheckMark));

                CheckAllDocuments(_checkAllDocumentsCheckMark);
            }
        }
        /// <summary>
        /// Set once a successful save has triggered the final close, so the Closing event caused by
        /// that close passes without another save.
        /// </summary>
        public bool IsViewClosingDone
        {
            get => _isViewClosingDone;
            set
            {
                if (value == _isViewClosingDone) return;
                _isViewClosingDone = value;
                RaisePropertyChanged(nameof(IsViewClosingDone));
            }
        }


        public ObservableCollection<DokumenteVM> Dokumente { get; }
        /// <summary>
        /// Documents waiting to be written on close: every document created by the add helpers,
        /// plus each edited document once its multi-edit changes are applied. Removing a document
        /// from the dialog also drops it from here.
        /// </summary>
        private List<DokumenteVM> ZuSpeicherndeDokumente { get; }
        /// <summary>
        /// Filled after a successful save with the placement row returned for each document and the
        /// ID the document had before saving, which is 0 for documents that were new.
        /// </summary>
        public List<(VerzeichnisseDokumente doc, long dokumentenID)> GespeicherteDokumente { get; }


        public ObservableCollection<Hauptkategorien> Hauptkategorien { get; }
        public ObservableCollection<Unterkategorien> Unterkategorien { get; }


        public DokumentBearbeitenVM(IEnumerable<DokumenteVM> dokumente,
                                    IEnumerable<Hauptkategorien> hauptkategorien,
                                    IEnumerable<Unterkategorien> unterkategorien)
        {
            // All three sequences must be non-null and dokumente must hold at least one entry,
            // because the first entry decides the mode and supplies the defaults.
            if (dokumente == null)
                throw new ArgumentNullException(nameof(dokumente));
            if (hauptkategorien == null)
                throw new ArgumentNullException(nameof(hauptkategorien));
            if (unterkategorien == null)
                throw new ArgumentNullException(nameof(unterkategorien));
            if (dokumente.Count() == 0)
                throw new ArgumentException(@"Die Dokument-Liste darf nicht leer sein.", nameof(dokumente));


            // Categories are sorted by Bezeichnung once here, and these same collections are
            // shared with MultiDokEditVM.
            Hauptkategorien = new ObservableCollection<Hauptkategorien>(hauptkategorien.OrderBy(x => x.Bezeichnung));
            Unterkategorien = new ObservableCollection<Unterkategorien>(unterkategorien.OrderBy(x => x.Bezeichnung));


            // MultiEditVM
            MultiDokEditVM = new MultiDokEditVM(Hauptkategorien, Unterkategorien, OrdnerAuswaehlen);


            ZuSpeicherndeDokumente = new List<DokumenteVM>();
            GespeicherteDokumente = new List<(VerzeichnisseDokumente doc, long dokumentenID)>();


            // Only this first entry decides the mode: an ID of 0 means add mode, and then the
            // remaining entries are ignored; otherwise every entry is treated as an existing
            // document to edit.
            var dok = dokumente.First();

            // liegt kein gespeichertes Dokument vor --> einen DefaultDok wird benötigt
            if (dok.ID == 0)
            {
                // auf einem Copy von dokumente.First() arbeiten --> dokumente.First() nicht auch aktualisieren
                NewDokDefault = new DokumenteVM(new VerzeichnisseDokumente(), dok.UserName, dok.MachineName)
                {
                    ID = 0,
                    FirmenNr = dok.FirmenNr,
                    AdresseKey = dok.AdresseKey,
                    AuftragKey = dok.AuftragKey,
                    HauptkategorieGUID = dok.HauptkategorieGUID,
                    UnterkategorieGUID = dok.UnterkategorieGUID,
                    OrdnerPfad = dok.OrdnerPfad,
                };

                // Add mode starts with an empty list; documents appear only through the add
                // actions.
                Dokumente = new ObservableCollection<DokumenteVM>();

                // For a text-only main category one empty text document is shown right away but
                // taken out of the save queue again, so it is only queued once multi-edit changes
                // for it are applied.
                if (NewDokDefault.Verzeichnis.Hauptkategorie?.NurTextErlaubt == true)
                {
                    var newDok = TextDokumentHinzufuegen();
                    ZuSpeicherndeDokumente.Remove(newDok);
                }
            }
            else
            {
                // Neue Dok-Objekte erstellen.
                NewDokDefault = null;

                // Each existing document is rebuilt as a fresh DokumenteVM carrying only ID,
                // DokumentGUID and VerzeichnisGUID, so edits made in this dialog never touch the
                // caller's instances.
                var selDokumente = new List<DokumenteVM>();
                foreach (var item in dokumente)
                {
                    var selDok = new DokumenteVM(new VerzeichnisseDokumente(), item.UserName, item.MachineName)
                    {
                        ID = item.ID,
                        DokumentGUID = item.DokumentGUID,
                        VerzeichnisGUID = item.VerzeichnisGUID,
                    };
                    selDokumente.Add(selDok);
                }

                Dokumente = new ObservableCollection<DokumenteVM>(selDokumente);
            }

            // Keeps the empty-list flag current for bindings whenever documents are added or
            // removed.
            Dokumente.CollectionChanged += (s, e) =>
            {
                RaisePropertyChanged(nameof(IsDokListEmtpy));
            };

            // Marks the first document as selected so the dialog opens with one document active.
            if (Dokumente.Count > 0)
                Dokumente[0].IstSelektiert = true;


            Title = "Dokumente " + (IsEditMode ? "bearbeiten" : "hinzufügen");

            // The dialog opens on top; OrdnerAuswaehlen lowers this flag temporarily while it
            // shows its own dialog.
            WindowTopmost = true;
        }


        public DelegateCommand WindowClosingCommand
        {
            get
            {
                // Created on first access and reused; the async lambda lets the command await the
                // save without blocking the UI thread.
                return _windowClosingCommand ??= new DelegateCommand(async (obj) => await OnWindowClosing(obj));
            }
        }
        /// <summary>
        /// Runs for every Closing event. Because the command's lambda returns to the window at its
        /// first await, e.Cancel must be set before any await to take effect. After a successful
        /// save, the actual close is triggered by setting DialogResult to true, and the resulting
        /// Closing event returns at once through IsViewClosingDone.
        /// </summary>
        private async Task OnWindowClosing(object obj)
        {
            CancelEventArgs e;

            try
            {
                e = (CancelEventArgs)obj;


                if (IsViewClosingDone)
                    return;



                if (IsBusy)
                {
                    Message.Instance.ShowMsg("Bitte warten Sie, bis der Vorgang abgeschlossen ist.");
                    e.Cancel = true;
                    return;
                }

                // A null DialogResult means the window is being closed without confirmation, so
                // nothing is applied or saved and the close goes ahead.
                if (DialogResult == null)
                    return;

                // Cancel here keeps the window open; No discards pending edits and Yes adds the
                // edited documents to the queue checked below.
                if (AenderungenUebernehmen(true) == MsgResult.Cancel)
                {
                    e.Cancel = true;
                    return;
                }


                // With an empty queue the close simply proceeds. Otherwise this close is cancelled
                // and the save runs; Task.Yield lets the Closing handler return with Cancel
                // already set before validation and message boxes start.
                if (ZuSpeicherndeDokumente.Count > 0)
                {
                    IsBusy = true;

                    e.Cancel = true;

                    await Task.Yield();
                    // On a validation failure the window stays open and DialogResult goes back to
                    // null, so a later close without confirmation does not save.
                    if (!await DokumenteInDBSpeichernAsync(ZuSpeicherndeDokumente))
                    {
                        IsBusy = false;
                        DialogResult = null;
                        return;
                    }

                    IsBusy = false;

                    // Marking closing as done before assigning DialogResult lets the close caused
                    // by that assignment pass the first check unhindered.
                    IsViewClosingDone = true;
                    DialogResult = true;
                }
            }
            catch (Exception ex)
            {
                // Any error resets the busy flag and the confirmation, so a further close attempt
                // does not try to save again.
                Message.Instance.ShowErr(ex);

                IsBusy = false;
                DialogResult = null;
            }
        }


        public DelegateCommand HistorieAnzeigenCommand
        {
            get
            {
                return _historieAnzeigenCommand ??= new DelegateCommand(OnHistorieAnzeigen);
            }
        }
        /// <summary>
        /// Shows the change log of exactly one selected document: one line per DokumentAenderungen
        /// row with the same DokumentGUID, formatted as changer and change time separated by a
        /// semicolon. With no rows the message is empty.
        /// </summary>
        private void OnHistorieAnzeigen(object obj)
        {
            try
            {
                if (SelDoks.Count == 0)
                {
                    Message.Instance.ShowMsg("Bitte selektieren Sie ein Dokument.");
                    return;
                }

                if (SelDoks.Count > 1)
                {
                    Message.Instance.ShowMsg("Bitte selektieren Sie nur ein einziges Dokument.");
                    return;
                }

                var selDok = SelDoks[0];
                var history = "";

                using (var context = new DokumentenmanagementEntities())
                {
                    foreach (var item in context.DokumentAenderungen.Where(x => x.DokumentGUID == selDok.DokumentGUID))
                    {
                        history += item.GeaendertDurch + @"; " + item.GeaendertAm.ToString() + Environment.NewLine;
                    }
                }

                Message.Instance.ShowMsg(history, "Durchgeführte Änderungen");
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Anzeigen der Dokument-Historie");
            }
        }


        public DelegateCommand ScannenCommand
        {
            get
            {
                return _scannenCommand ??= new DelegateCommand(OnScannen);
            }
        }
        /// <summary>
        /// Adds a scanned PDF as a new document. Pending edits are settled and the add-mode checks
        /// run before the scanner is touched; afterwards the new document becomes the only selected
        /// one.
        /// </summary>
        private void OnScannen(object obj)
        {
            try
            {
                if (AenderungenUebernehmen(true) == MsgResult.Cancel)
                    return;


                // nun überprüfen, ob Datei zugeordnet werden darf
                if (!DateiZuordnungPruefen())
                    return;


                var filenameTemp = CreatePDFFromScanner();
                if (filenameTemp == null)
                    return;


                // The display name is "Scan" followed by today's short date string in the current
                // culture, while the file itself keeps its GUID name in the temp folder.
                var filenameNew = "Scan" + DateTime.Today.ToShortDateString() + ".pdf";
                var newDok = DateiDokumentHinzufuegen(filenameTemp, filenameNew);


                // Image-Selection
                ClearDokSelection();
                newDok.IstSelektiert = true;
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Zugriff auf den Scanner.");
            }
        }
        /// <summary>
        /// Returns the path of a PDF built from all scanned images, named with a new GUID inside
        /// the temp folder, or null after telling the user that nothing was scanned. Because the
        /// file lies in the temp folder, GetIsTempFile later marks it for deletion after saving.
        /// </summary>
        private string CreatePDFFromScanner()
        {
            // TemporärenDateiPfad "festlegen"
            if (!Directory.Exists(CodexSSt.TempVerzeichnis))
                Directory.CreateDirectory(CodexSSt.TempVerzeichnis);


            // auswählen Scanner, scannen und speichern
            var images = Scan.DoScan(CodexSSt.TempVerzeichnis);
            if (images != null && images.Count > 0)
            {
                // image zu PDF konvertieren
                var filenameTemp = CodexSSt.TempVerzeichnis + "\\" + Guid.NewGuid().ToString() + ".pdf";
                Scan.ConvertImageToPdf(images, filenameTemp);

                return filenameTemp;
            }
            else
            {
                Message.Instance.ShowMsg("Es konnte nichts gescannt werden. Überprüfen Sie, ob der Scanner an ist und ob das zu scannende Dokument im Scanner liegt.");
            }

            return null;
        }


        public DelegateCommand SpeichernUndSchliessenCommand
        {
            get
            {
                return _speichernUndSchliessenCommand ??= new DelegateCommand(OnSpeichernUndSchliessen);
            }
        }
        /// <summary>
        /// Applies pending multi-edit changes without asking, then sets DialogResult to false;
        /// being non-null, that value sends the close that follows through the save path of
        /// OnWindowClosing, which replaces it with true on success.
        /// </summary>
        private void OnSpeichernUndSchliessen(object obj)
        {
            try
            {
                AenderungenUebernehmen(false);

                DialogResult = false;
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Übernehmen der Änderungen.");
            }
        }

        /// <summary>
        /// Validates the whole list before any database work; on failure it selects the first
        /// invalid document, shows its message and returns false. Otherwise it saves all given
        /// documents, cleans up source files and returns true.
        /// </summary>
        private async Task<bool> DokumenteInDBSpeichernAsync(List<DokumenteVM> dokumente)
        {
            // Überprüfen
            var dokQuels = DokumenteValidieren(dokumente);
            if (dokQuels.Count > 0)
            {
                // Error-Row selektieren
                ClearDokSelection();
                dokQuels[0].item.IstSelektiert = true;

                Message.Instance.ShowMsg(dokQuels[0].msg);
                return false;
            }


            // Originaldateien merken
            var originalFiles = dokumente
                .Where(x => (x.ID == 0) && (GetIsTempFile(x.FilenameMitPfad) || (!(x.Verzeichnis.Hauptkategorie?.NurTextErlaubt == true) && !string.IsNullOrEmpty(x.FilenameMitPfad))))
                .Select(x => x.FilenameMitPfad)
                .ToList();


            // soll Original-Datei im Erfolgsfall gelöscht werden?
            var dokumenteLoeschen = false;
            // The question only matters when at least one file lies outside the temp folder, since
            // temp files are deleted regardless. Depending on the setting, the user is asked with
            // No as default, or the setting alone decides.
            if (originalFiles.Any(x => !GetIsTempFile(x)))
            {
                if (CodexSSt.DokumentHinzufuegeAktion == Utils.DokumentHinzufuegeAktion.Fragen)
                {
                    var msg = (originalFiles.Count > 1 ? "Sollen die Dokumente" : "Soll das Dokument") + " anschließend im Ausgangsordner gelöscht werden?";
                    dokumenteLoeschen = Message.Instance.ShowMsg(msg, "Frage",
                        buttons: MsgButton.YesNo,
                        image: MsgImage.Question,
                        defResult: MsgResult.No) == MsgResult.Yes;
                }
                else
                {
                    dokumenteLoeschen = CodexSSt.DokumentHinzufuegeAktion == Utils.DokumentHinzufuegeAktion.Loeschen;
                }
            }


            // Dokumente speichern
            ShowProgress = true;
            // Step count equals the document count. SaveDocumentsAsync reports the index before
            // each document and the count at the end, so with 3 documents the texts are "Dokument
            // 1 von 3", "Dokument 2 von 3", "Dokument 3 von 3" and finally "Fertig.".
            Progress.StepsCount = dokumente.Count;
            var progress = new Progress<int>(i =>
            {
                Progress.CurrentStep = i;
                Progress.ProgressMsg1 = i < Progress.StepsCount
                    ? string.Format("Dokument {0} von {1} wird gespeichert...", i + 1, Progress.StepsCount)
                    : "Fertig.";
            });



            var saveResult = await SaveDocumentsAsync(dokumente, progress);
            GespeicherteDokumente.AddRange(saveResult);


            // Original-Dateien löschen
            var errFilenames = new List<string>();

            // Deletion runs only after the whole batch is saved. Temp files are always removed and
            // originals only when dokumenteLoeschen is set; a failing temp deletion is ignored,
            // while a failing original deletion is reported.
            foreach (var filePath in originalFiles)
            {
                try
                {
                    if (File.Exists(filePath))
                    {
                        var isTempFile = GetIsTempFile(filePath);
                        if (dokumenteLoeschen || isTempFile)
                        {
                            File.Delete(filePath);
                        }
                    }
                }
                catch (Exception)
                {
                    if (!GetIsTempFile(filePath))
                        errFilenames.Add(filePath);
                }
            }

            if (errFilenames.Count > 0)
            {
                // At most 15 paths are listed; with 20 failures the message shows 15 paths and
                // then "und weitere 5 Dokumente ...".
                var anz = 15;
                var msg = "Die folgenden Dokumente konnten nicht gelöscht werden:" + Environment.NewLine + Environment.NewLine;
                msg += string.Join(Environment.NewLine, errFilenames.Take(anz));
                if (errFilenames.Count > anz)
                    msg += Environment.NewLine + "und weitere " + (errFilenames.Count - anz).ToString() + " Dokumente ...";

                Message.Instance.ShowMsg(msg);
            }
            return true;
        }
        /// <summary>
        /// Writes all documents through one DokumentenmanagementEntities context and calls
        /// SaveChanges once after the loop. Returns each resulting placement row paired with the
        /// document's ID from before the save.
        /// </summary>
        private async Task<List<(VerzeichnisseDokumente d, long oldId)>> SaveDocumentsAsync(IEnumerable<DokumenteVM> documents, IProgress<int> progress = null)
        {
            var savedDocuments = new List<(VerzeichnisseDokumente d, long oldId)>();
            var erstelltAm = DateTime.Now;

            using (var context = new DokumentenmanagementEntities())
            {


                for (int i = 0; i < documents.Count(); i++)
                {
                    progress?.Report(i);


                    var dok = documents.ElementAt(i);


                    // Creation data taken from a mail, such as sender name and sent date, is kept.
                    // Otherwise the logged-in user and one timestamp taken before the loop, shared
                    // by the whole batch, are filled in. DatenQuelle is always overwritten.
                    dok.ErstelltAm = dok.ErstelltAm ?? erstelltAm;
                    dok.ErstelltDurch = dok.ErstelltDurch ?? CodexSSt.AngemeldeterUser;
                    dok.DatenQuelle = CodexSSt.AppName;


                    // A file path is passed only for new documents outside text-only categories;
                    // existing documents and text entries are saved with an empty path.
                    var newDok = dok.ID == 0;
                    var nurTextErlaubt = dok.Verzeichnis.Hauptkategorie?.NurTextErlaubt == true;
                    var dateipfad = (newDok && !nurTextErlaubt) ? dok.FilenameMitPfad : "";


                    // The save call runs on a thread-pool thread so the UI stays responsive;
                    // documents are still processed one after another because each call is
                    // awaited.
                    await Task.Run(() =>
                    {
                        DokumentDA.SaveDokument(context,
                                                dok.Dokument,
                                                CodexSSt.AngemeldeterUser,
                                                nurTextErlaubt,
                                                CodexSSt.OCRTextErkennung,
                                                dateipfad);
                    });

                    // The GUID set by the save is copied back before placement, because
                    // PlaceDokument and MoveDokument are called with it.
                    dok.DokumentGUID = dok.Dokument.DokumentGUID;


                    VerzeichnisseDokumente pos = null;
                    // New documents get a placement from the chosen keys, categories and folder;
                    // existing ones are moved from their current VerzeichnisGUID to those values.
                    if (newDok)
                    {
                        pos = DokumentDA.PlaceDokument(context,
                                                        dok.DokumentGUID,
                                                        dok.FirmenNr,
                                                        dok.AdresseKey,
                                                        dok.AuftragKey,
                                                        dok.HauptkategorieGUID,
                                                        dok.UnterkategorieGUID,
                                                        dok.OrdnerPfad);
                    }
                    else
                    {
                        pos = DokumentDA.MoveDokument(context,
                                                        dok.DokumentGUID,
                                                        dok.VerzeichnisGUID,
                                                        dok.FirmenNr,
                                                        dok.AdresseKey,
                                                        dok.AuftragKey,
                                                        dok.HauptkategorieGUID,
                                                        dok.UnterkategorieGUID,
                                                        dok.OrdnerPfad);
                    }

                    savedDocuments.Add((pos, dok.ID));
                }

                // The final report with the full count switches the progress text to "Fertig.".
                progress?.Report(documents.Count());


                // finally save context
                context.SaveChanges();
            }


            return savedDocuments;
        }


        public DelegateCommand DropCommand
        {
            get
            {
                return _dropCommand ??= new DelegateCommand(OnDrop);
            }
        }
        /// <summary>
        /// Accepts Explorer files or Outlook content. After the window is activated, pending edits
        /// are settled and the add-mode checks run; every document created by the drop becomes
        /// selected.
        /// </summary>
        private void OnDrop(object obj)
        {
            try
            {
                var evArgs = (DragEventArgs)obj;


                // Focus auf Fenster setzen,
                // Fenster liegt von dem Moment an, an dem Dateien aus dem Explorer auf einen OpenFileDialog gezogen werden, immer im Hintergrund
                MvvmDialogService.Instance.Activate(this);


                // Aenderungen im Memory sichern
                if (AenderungenUebernehmen(true) == MsgResult.Cancel)
                    return;

                // nun überprüfen, ob Datei zugeordnet werden darf
                if (!DateiZuordnungPruefen())
                    return;


                DokumenteVM newDok = null;
                var selDokumente = new List<DokumenteVM>();


                #region Explorer Dateien
                // Explorer (1 oder mehrere Dateien/Ordner)
                if (evArgs.Data.GetDataPresent(DataFormats.FileDrop))
                {
                    // A path that is not an existing file throws in DateiDokumentHinzufuegen and
                    // ends the loop; files added before it stay in the list, and the catch below
                    // reports the error.
                    var filenames = (string[])evArgs.Data.GetData(DataFormats.FileDrop);
                    foreach (var filename in filenames)
                    {
                        newDok = DateiDokumentHinzufuegen(filename);
                        selDokumente.Add(newDok);
                    }
                }
                #endregion


                #region Outlook-Dragging
                else
                {

                    // Other drops are read through OutlookDataObject, which supplies the
                    // virtual-file formats used below.
                    var dataObj = new OutlookDataObject(evArgs.Data);


                    // Outlook (1 oder mehrere Nachrichten)
                    if (evArgs.Data.GetDataPresent("FileGroupDescriptorW") && evArgs.Data.GetDataPresent("FileContents"))
                    {
                        // FileGroupDescriptorW supplies the names and FileContents the data of the
                        // dragged items; they are paired by index, and extra entries in the longer
                        // array are ignored.
                        string[] filenames = (string[])dataObj.GetData("FileGroupDescriptorW");
                        MemoryStream[] filestreams = (MemoryStream[])dataObj.GetData("FileContents");

                        if (filenames != null && filestreams != null)
                        {
                            for (int fileIndex = 0; fileIndex < Math.Min(filenames.Length, filestreams.Length); fileIndex++)
                            {
                                var filename = filenames[fileIndex];
                                var filestream = filestreams[fileIndex];

                                // TemporärenDateiPfad "festlegen"
                                if (!Directory.Exists(CodexSSt.TempVerzeichnis))
                                    Directory.CreateDirectory(CodexSSt.TempVerzeichnis);

                                // direkt in temp.-Ordner abspeichern
                                var filenameTemp = Path.Combine(CodexSSt.TempVerzeichnis, filename);
                                // The data is written into the temp folder, so the file later
                                // counts as a temp file and is deleted after saving.
                                var filenameTempUnique = FileHelper.CreateUniqueFilePath(filenameTemp);

                                // speichern im Temp-Verz.
                                using (var fileStream = File.Create(filenameTempUnique))
                                {
                                    filestream.WriteTo(fileStream);
                                }



                                // Msg --> load/import .msg-file
                                if (string.Equals(Path.GetExtension(filenameTempUnique), ".msg", StringComparison.OrdinalIgnoreCase))
                                {
                                    // A dragged .msg is added as it is, keeping the dragged name
                                    // as display name.
                                    newDok = DateiDokumentHinzufuegen(filenameTempUnique, filename);
                                    selDokumente.Add(newDok);
                                    continue;
                                }



                                #region Msg

                                // keine .msg-Datei --> selektierte Mail aus Outlook speichern
                                var filenameMail = "";
                                // For any other dragged item, Outlook is reached through its COM
                                // class id, and the first item of its current selection is saved
                                // as a .msg named after its subject; Outlook collections start at
                                // index 1.
                                var outlookApp = (Microsoft.Office.Interop.Outlook.Application)Activator.CreateInstance(Type.GetTypeFromCLSID(new Guid("0006F03A-0000-0000-C000-000000000046")));
                                if (outlookApp.ActiveExplorer().Selection.Count > 0)
                                {
                                    var item = outlookApp.ActiveExplorer().Selection[1];
                                    dynamic mailItem = OutlookMessageItemFactory.GetMessageItem(item);


                                    using (mailItem)
                                    {
                                        if (mailItem != null)
                                        {
                                            // save it --> non-outlook app (e.g. reader), can read it
                                            filenameMail = FileHelper.CreateUniqueFilePath(Path.Combine(CodexSSt.TempVerzeichnis, $"{FileHelper.ReplaceInvalidFileNameChars(mailItem.Subject, "_")}.msg"));
                                            mailItem.SaveAs(filenameMail);
                                        }
                                    }
                                }

                                // If that mail file exists, the document is created from it so
                                // that sender, subject and date fill the fields, then its path and
                                // name are pointed at the dragged file. Otherwise the dragged file
                                // is added without mail data.
                                if (File.Exists(filenameMail))
                                {
                                    newDok = DateiDokumentHinzufuegen(filenameMail);
                                    newDok.FilenameMitPfad = filenameTempUnique;
                                    newDok.Filename = filename;
                                }
                                else
                                {
                                    newDok = DateiDokumentHinzufuegen(filenameTempUnique, filename);
                                }

                                selDokumente.Add(newDok);

                                #endregion

                            }
                        }
                    }


                }

                #endregion



                // Clear Selection
                // and priority selection to first new dok
                if (selDokumente.Count > 0)
                {
                    ClearDokSelection();
                    selDokumente.ForEach(x => x.IstSelektiert = true);
                }

            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex);
            }
        }
        public DelegateCommand DragOverCommand
        {
            get
            {
                return _dragOverCommand ??= new DelegateCommand(OnDragOver);
            }
        }
        /// <summary>
        /// Always offers a copy effect and marks the event handled, whatever is being dragged;
        /// checks happen only on drop.
        /// </summary>
        private void OnDragOver(object obj)
        {
            var evArgs = (DragEventArgs)obj;

            evArgs.Effects = DragDropEffects.Copy;
            evArgs.Handled = true;
        }


        /// <summary>
        /// Callback handed to MultiDokEditVM for picking a folder. Topmost is switched off while
        /// the modal OrdnerAuswaehlenVM dialog is open and restored afterwards, so the folder
        /// dialog can appear above this window. Folder editing is offered unless
        /// HideOrdnerBearbeitung is set. Returns the selected folder only when that dialog was
        /// confirmed; cancel or error gives null.
        /// </summary>
        private Verzeichnisse OrdnerAuswaehlen(IEnumerable<Verzeichnisse> ordner)
        {
            try
            {
                var oldTopMost = this.WindowTopmost;
                if (oldTopMost)
                    this.WindowTopmost = false;


                var ordnerAnzeigenVM = new OrdnerAuswaehlenVM(ordner, !CodexSSt.HideOrdnerBearbeitung);
                MvvmDialogService.Instance.ShowDialog(this, ordnerAnzeigenVM);


                if (oldTopMost)
                    this.WindowTopmost = true;


                if (ordnerAnzeigenVM.DialogResult == true)
                    return ordnerAnzeigenVM.SelektierterOrdner;
                else
                    return null;
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler bei der Ordner-Auswahl.");
                return null;
            }

        }


        public DelegateCommand HinzufuegenCommand
        {
            get
            {
                return _hinzufuegenCommand ?? (_hinzufuegenCommand = new DelegateCommand(OnHinzufuegen));
            }
        }
        /// <summary>
        /// Works in add mode only and reports an error when NewDokDefault is null. A text-only
        /// category adds one empty text document without a dialog. Otherwise the add checks run and
        /// each file picked in a multi-select dialog is added, with FileNames and SafeFileNames
        /// paired by index.
        /// </summary>
        private void OnHinzufuegen(object obj)
        {
            try
            {
                if (NewDokDefault == null)
                    throw new InvalidOperationException("\"NewDokDefault\" darf nicht NULL sein.");

                // Aenderungen im Memory sichern
                if (AenderungenUebernehmen(true) == MsgResult.Cancel)
                    return;


                DokumenteVM demoDok = null;
                var selDokumente = new List<DokumenteVM>();


                if (NewDokDefault.Verzeichnis.Hauptkategorie?.NurTextErlaubt == true)
                {
                    demoDok = TextDokumentHinzufuegen();
                    selDokumente.Add(demoDok);
                }
                else
                {
                    // nun überprüfen, ob Datei zugeordnet werden darf
                    if (!DateiZuordnungPruefen())
                        return;

                    var openFileDlg = new OpenFileDialog();
                    openFileDlg.Filter = "Alle Files (*.*)|*.*";
                    openFileDlg.FilterIndex = 1;
                    openFileDlg.Multiselect = true;

                    if (openFileDlg.ShowDialog() == true)
                    {
                        for (int i = 0; i < openFileDlg.FileNames.Count(); i++)
                        {
                            demoDok = DateiDokumentHinzufuegen(openFileDlg.FileNames[i], openFileDlg.SafeFileNames[i]);
                            selDokumente.Add(demoDok);
                        }
                    }
                }

                // Clear Selection
                // and priority selection to first new dok
                if (selDokumente.Count > 0)
                {
                    ClearDokSelection();
                    selDokumente.ForEach(x => x.IstSelektiert = true);
                }
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Hinzufügen der Dokumente");
            }
        }

        /// <summary>
        /// Creates a document from an existing file, registers it both for display and for saving,
        /// and returns it. filename is an optional display name: null falls back to the file name
        /// of the path, while an empty or blank value is rejected.
        /// </summary>
        private DokumenteVM DateiDokumentHinzufuegen(string filenameMitPfad, string filename = null)
        {
            if (string.IsNullOrWhiteSpace(filenameMitPfad))
                throw new ArgumentException("\"filenameMitPfad\" darf nicht NULL oder ein Leerraumzeichen sein.", nameof(filenameMitPfad));
            if (filename != null && string.IsNullOrWhiteSpace(filename))
                throw new ArgumentException("\"filename\" darf nicht ein Leerraumzeichen sein.", nameof(filename));

            if (!File.Exists(filenameMitPfad))
                throw new FileNotFoundException("Das Dokument existiert nicht.", filenameMitPfad);


            // Outlook-Message
            string subject = null;
            string sender = null;
            string senderName = null;
            DateTime? sentOn = null;
            // A .msg file is opened read-only to prefill fields: the sender address becomes
            // Bezeichnung, the subject becomes Schlagworte, and the sender's display name, or the
            // address when it is blank, becomes the creator. The sent date, or else the received
            // date, becomes the creation date; a date equal to 4501-01-01 is not used.
            if (string.Equals(Path.GetExtension(filenameMitPfad), ".msg", StringComparison.OrdinalIgnoreCase))
            {
                using (var mail = new MsgReader.Outlook.Storage.Message(filenameMitPfad, FileAccess.Read))
                {
                    subject = mail.Subject ?? "";

                    if (mail.Sender != null)
                    {
                        sender = mail.Sender.Email ?? "";
                        senderName = mail.Sender.DisplayName;
                        if (string.IsNullOrEmpty(senderName))
                            senderName = mail.Sender.Email ?? "";
                    }

                    if (mail.SentOn.HasValue && mail.SentOn.Value != new DateTime(4501, 01, 01))
                    {
                        sentOn = mail.SentOn.Value.LocalDateTime;
                    }
                    else if (mail.ReceivedOn.HasValue && mail.ReceivedOn.Value != new DateTime(4501, 01, 01))
                    {
                        sentOn = mail.ReceivedOn.Value.LocalDateTime;
                    }
                }
            }

            // For non-mail files, sender and subject stay null and become empty strings, while
            // creator and date stay null so SaveDocumentsAsync fills in the user and the save
            // time.
            var newDok = CreateCopyOfNewDokDefault();
            newDok.FilenameMitPfad = filenameMitPfad;
            newDok.Filename = filename ?? Path.GetFileName(filenameMitPfad);
            newDok.Bezeichnung = sender ?? "";
            newDok.Schlagworte = subject ?? "";
            newDok.ErstelltDurch = senderName;
            newDok.ErstelltAm = sentOn;

            Dokumente.Add(newDok);
            ZuSpeicherndeDokumente.Add(newDok);


            return newDok;
        }
        /// <summary>
        /// Adds an empty document based on the defaults for text-only categories; unlike file
        /// documents it carries no path.
        /// </summary>
        private DokumenteVM TextDokumentHinzufuegen()
        {
            var newDok = CreateCopyOfNewDokDefault();

            Dokumente.Add(newDok);
            ZuSpeicherndeDokumente.Add(newDok);


            return newDok;
        }
        /// <summary>
        /// Each new document gets the current user and machine and copies only the placement fields
        /// from NewDokDefault, so every document can be re-filed on its own.
        /// </summary>
        private DokumenteVM CreateCopyOfNewDokDefault()
        {
            if (NewDokDefault == null)
                throw new InvalidOperationException("\"NewDokDefault\" darf nicht NULL sein.");


            // auf einem Copy von NewDokDefault arbeiten
            var newDok = new DokumenteVM(new VerzeichnisseDokumente(), CodexSSt.AngemeldeterUser, Environment.MachineName)
            {
                FirmenNr = NewDokDefault.FirmenNr,
                AdresseKey = NewDokDefault.AdresseKey,
                AuftragKey = NewDokDefault.AuftragKey,
                HauptkategorieGUID = NewDokDefault.HauptkategorieGUID,
                UnterkategorieGUID = NewDokDefault.UnterkategorieGUID,
                OrdnerPfad = NewDokDefault.OrdnerPfad
            };

            return newDok;
        }


        public DelegateCommand EntfernenCommand
        {
            get
            {
                return _EntfernenCommand ??= new DelegateCommand(OnEntfernen);
            }
        }
        /// <summary>
        /// Removes the selected documents from the dialog and the save queue; nothing is deleted in
        /// the database here. Afterwards the document at the old index of SelDoks' first entry is
        /// selected, clamped to the list: with 5 documents and indices 3 and 4 removed, index 3
        /// becomes 2.
        /// </summary>
        private void OnEntfernen(object obj)
        {
            try
            {
                if (SelDoks.Count == 0)
                {
                    Message.Instance.ShowMsg("Bitte selektieren Sie mindestens ein Dokument.");
                    return;
                }


                // immer versuchen, das gleiche Image zu selektieren.
                var indexOfDokToSelect = Dokumente.IndexOf(SelDoks[0]);


                var selDokToRemove = SelDoks.ToList();
                foreach (var item in selDokToRemove)
                {
                    Dokumente.Remove(item);
                    ZuSpeicherndeDokumente.Remove(item);
                }

                ClearDokSelection();


                // falls images überbleiben..
                if (Dokumente.Count > 0)
                {
                    // wenn kleinerer index
                    if (indexOfDokToSelect > Dokumente.Count - 1)
                        indexOfDokToSelect = Dokumente.Count - 1;

                    // Guards against -1 from IndexOf when that document was not in the list.
                    indexOfDokToSelect = Math.Max(0, indexOfDokToSelect);
                    Dokumente[indexOfDokToSelect].IstSelektiert = true;
                }
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler bei Entfernen der Dokumente");
            }
        }


        /// <summary>
        /// Collects one entry per invalid document, joining its messages with a blank line; valid
        /// documents add nothing, so an empty result means all passed. A new document without a
        /// file is only reported when a main category is set and allows files, since a missing
        /// category is already reported by the first check.
        /// </summary>
        private List<(DokumenteVM item, string msg)> DokumenteValidieren(IEnumerable<DokumenteVM> doks)
        {
            var errItems = new List<(DokumenteVM, string)>();

            foreach (var item in doks)
            {
                var errMsgs = new List<string>();

                if (item.Verzeichnis.Hauptkategorie == null)
                {
                    errMsgs.Add("Bitte wählen Sie eine Hauptkategorie aus.");
                }

                if (item.ID == 0)
                {
                    if (string.IsNullOrEmpty(item.FilenameMitPfad))
                    {
                        var hauptkat = item.Verzeichnis.Hauptkategorie;
                        if (hauptkat != null && !hauptkat.NurTextErlaubt)
                        {
                            errMsgs.Add("Bei der gewählten Hauptkategorie muss ein Dokument mitgespeichert werden.\nBitte wählen Sie vor dem Speichern ein Dokument.");
                        }
                    }
                }

                if (errMsgs.Count > 0)
                {
                    var errLines = string.Join("\n\n", errMsgs);
                    errItems.Add((item, errLines));
                }
            }

            return errItems;
        }
        /// <summary>
        /// Gate for every path that adds a file: allowed only in add mode with a main category that
        /// accepts files; otherwise the user is told why and false is returned.
        /// </summary>
        private bool DateiZuordnungPruefen()
        {
            // ohne NewDokDefault ist ein Image-File bereits zugeordnet
            // --> Multi-Edit
            if (NewDokDefault == null)
            {
                Message.Instance.ShowMsg("Es wurde bereits ein Dokument zugeordnet.");
                return false;
            }

            if (NewDokDefault.Verzeichnis.Hauptkategorie == null)
            {
                Message.Instance.ShowMsg("Ohne Hauptkategorie können keine Dokumente zugeordnet werden.");
                return false;
            }

            if (NewDokDefault.Verzeichnis.Hauptkategorie.NurTextErlaubt)
            {
                Message.Instance.ShowMsg("Dokumtenten der Hauptkategorie '" + NewDokDefault.Verzeichnis.Hauptkategorie?.Bezeichnung + "' können keine Dokumente zugeordnet werden.");
                return false;
            }

            return true;
        }
        /// <summary>
        /// The appended backslash keeps a sibling folder whose name merely begins with the temp
        /// folder's name from counting as temp; null or empty paths are never temp.
        /// </summary>
        private bool GetIsTempFile(string filePath)
        {
            return !string.IsNullOrEmpty(filePath) && filePath.StartsWith(CodexSSt.TempVerzeichnis + "\\");
        }


        public DelegateCommand DokumentSelectingCommand
        {
            get
            {
                return _dokumentSelectingCommand ?? (_dokumentSelectingCommand = new DelegateCommand(OnDokumentSelecting));
            }
        }
        /// <summary>
        /// Runs before the grid changes its selection. If the user cancels the pending-changes
        /// question, removed rows are flagged selected again, added rows unflagged, and the change
        /// is cancelled, so the edit panel keeps its documents.
        /// </summary>
        private void OnDokumentSelecting(object obj)
        {
            try
            {
                var selEventArgs = (SelectionChangingEventArgs)obj;

                if (AenderungenUebernehmen(true) == MsgResult.Cancel)
                {
                    foreach (DokumenteVM item in selEventArgs.RemovedItems) { if (!item.IstSelektiert) item.IstSelektiert = true; }
                    foreach (DokumenteVM item in selEventArgs.AddedItems) { if (item.IstSelektiert) item.IstSelektiert = false; }

                    selEventArgs.Cancel = true;
                }
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex);
            }
        }


        public DelegateCommand DokumentSelectedCommand
        {
            get
            {
                return _dokumentSelectedCommand ?? (_dokumentSelectedCommand = new DelegateCommand(async (obj) => await OnDokumentSelectedAsync(obj)));
            }
        }
        /// <summary>
        /// Runs after the selection changed. SelDoks is updated from the removed and added rows;
        /// after Task.Yield lets the event return, the current selection is handed to
        /// MultiDokEditVM.
        /// </summary>
        private async Task OnDokumentSelectedAsync(object obj)
        {
            try
            {
                var selEventArgs = (SelectionChangeEventArgs)obj;

                foreach (DokumenteVM item in selEventArgs.RemovedItems)
                    SelDoks.Remove(item);

                foreach (DokumenteVM item in selEventArgs.AddedItems)
                    SelDoks.Add(item);

                await Task.Yield();
                MultiDokEditVM.SetDokumente(SelDoks);
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex);
            }
        }

        private void ClearDokSelection()
        {
            CheckAllDocuments(false);
        }
        /// <summary>
        /// Selection works through each document's IstSelektiert flag; ClearDokSelection is this
        /// call with false.
        /// </summary>
        private void CheckAllDocuments(bool checkMark)
        {
            Dokumente.ToList().ForEach(x => x.IstSelektiert = checkMark);
        }


        public DelegateCommand UebernehmenCommand
        {
            get
            {
                return _uebernehmenCommand ??= new DelegateCommand(OnUebernehmen);
            }
        }
        /// <summary>
        /// Applies pending multi-edit changes without asking and leaves the dialog open; they reach
        /// the database only when the dialog closes with a confirmation.
        /// </summary>
        private void OnUebernehmen(object obj)
        {
            try
            {
                AenderungenUebernehmen(false);
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Übernehmen der Änderungen.");
            }
        }

        /// <summary>
        /// Central gate for pending multi-edit changes. Without MultiDokEditVM or without unsaved
        /// changes it returns No, which callers treat as go ahead. With nachfragen the user chooses
        /// Yes, No or Cancel; otherwise Yes is assumed. Yes applies the changes and queues each
        /// edited document once, No only calls ResetDokumente, and Cancel changes nothing so the
        /// caller can abort.
        /// </summary>
        private MsgResult AenderungenUebernehmen(bool nachfragen)
        {
            if (MultiDokEditVM == null || !MultiDokEditVM.IsDirty)
                return MsgResult.No;

            MsgResult ret;
            if (nachfragen)
            {
                ret = AskUserToApplyChanges();
            }
            else
            {
                ret = MsgResult.Yes;
            }

            switch (ret)
            {
                case MsgResult.Yes:

                    MultiDokEditVM.ApplyChanges();


                    // geänderte Dokumente in die Liste der zu speichernden Dokumente aufnehmen, sofern noch nicht enthalten
                    foreach (var item in MultiDokEditVM.Dokumente)
                    {
                        // The Contains check stops a document from being queued twice when it is
                        // edited repeatedly or was already added as new.
                        if (!ZuSpeicherndeDokumente.Contains(item))
                            ZuSpeicherndeDokumente.Add(item);
                    }

                    MultiDokEditVM.ResetDokumente();
                    break;
                case MsgResult.No:
                    MultiDokEditVM.ResetDokumente();
                    break;
            }

            return ret;
        }
        /// <summary>
        /// Yes is the default button, so confirming the message keeps the changes.
        /// </summary>
        private MsgResult AskUserToApplyChanges()
        {
            var msg = "Sie haben Änderungen an den Dokument-Eigenschaften vorgenommen.\n\nWollen Sie die Änderungen übernehmen?";
            return Message.Instance.ShowMsg(msg, buttons: MsgButton.YesNoCancel, image: MsgImage.Question, defResult: MsgResult.Yes);
        }
    }
}
