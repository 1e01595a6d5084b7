/*
 * Backs the window that shows the cart of documents checked in the parent document list, and
 * exports the checked entries in four ways: as mail attachments (optionally zipped), as copies
 * into a chosen folder, as uploads to the selected DokuApp devices, or as document GUIDs handed to
 * the CodexApp Pro upload tool. Each command is created lazily and calls an instance method. That
 * method collects the checked entries and passes them to a static Docs* method, which validates
 * the input, shows the messages and reports success. The cart itself is the Documents collection
 * of the embedded viewer view model, which is shared with the viewer's display. A successful
 * export or a saved edit sets ClearCartOnWindowClosing. OnWindowLoaded resets it, and
 * OnWindowClosing combines it with the configured close action to decide whether to empty the
 * cart. The viewer's chosen view mode is saved to and restored from settings through its
 * PropertyChanged events.
 */
using Calvario.AppLicenseCheck.Contract;
using Calvario.Configuration.Contract;
using Calvario.SplitButton;
using Dokumentenmanagement.DB;
using Dokumentenmanagement.Interfaces;
using Dokumentenmanagement.Utils;
using static Dokumentenmanagement.Utils.SendMail;
using Ookii.Dialogs.Wpf;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using System.Windows.Input;
using Syncfusion.Compression;
using Syncfusion.Compression.Zip;

namespace Dokumentenmanagement.Viewmodels
{
    /// <summary>
    /// "ViewModel" für das DokumenteKorbWindow
    /// </summary>
    public class DokumenteKorbWndVM : INotifyPropertyChanged
    {
        /// <summary>
        /// Command backing fields start as null! and are filled on first access by the ??= in each
        /// getter, so every property returns the same command instance afterwards.
        /// </summary>
        private ICommand _removeCommand = null!;
        private ICommand _clearCartCommand = null!;
        private ICommand _editDocCommand = null!;
        private ICommand _cartToMailCommand = null!;
        private ICommand _cartToPathCommand = null!;
        private ICommand _cartToDokuAppCommand = null!;

        /// <summary>
        /// Starts enabled; the two upload paths set it to false while they run and back to true in
        /// their finally blocks.
        /// </summary>
        private bool _DokUploadCanExecute = true;

        public DokumenteKorbWndVM()
        {
            // Editing inside the viewer is switched off; the viewer's Documents collection is what
            // DocsInCart exposes, so the cart and the displayed list are the same collection.
            DokumenteViewerVM = new DokumenteViewerVM {AllowDocumentEditing = false, CheckAllDocumentsCheckMark = true};
            // Subscribed in the constructor so that the viewer's load event and every later
            // view-mode change reach the handler below.
            DokumenteViewerVM.PropertyChanged += DokumenteViewerVM_PropertyChanged;

            // The first two entries share CartToCodexAppPro and differ only in the removeDocs
            // flag; the third runs the same method as CartToDokuAppCommand. Errors are caught
            // inside those methods, so the async lambdas do not throw.
            var items = new List<SplitButtonItem>
            {
                new () { Caption = "zu CodexApp Pro hochladen", Action = async () => await CartToCodexAppPro(false) },
                new () { Caption = "von CodexApp Pro entfernen", Action = async () => await CartToCodexAppPro(true) },
                new () { Caption = "an DokuApp", Action = async () => await CartToDokuApp() }
            };
            DokUploadSplitButtonVM = new SplitButtonViewModel(items);
        }

        #region Properties

        /// <summary>
        /// Soll der Inhalt der Merkliste beim Schließen des Dokumente-Korb-Fensters geleert werden?
        /// </summary>
        private bool ClearCartOnWindowClosing { get; set; }

        /// <summary>
        /// VM der übergeordneten Dokumentenliste
        /// </summary>
        public DokumentListeVM? DokumentListeVM { get; set; }

        /// <summary>
        /// VM des DokumenteViewers
        /// Enthält die Merkliste der in der Hauptanwendung angehakten Dokumente
        /// </summary>
        public DokumenteViewerVM DokumenteViewerVM { get; }

        /// <summary>
        /// VM des SplitButtons für den Dokument-Upload
        /// </summary>
        public SplitButtonViewModel DokUploadSplitButtonVM { get; set; }

        /// <summary>
        /// Die aktuell im Einkaufswagen befindlichen Dokumente
        /// </summary>
        public ObservableCollection<DokumenteVM> DocsInCart => DokumenteViewerVM.Documents!;

        /// <summary>
        /// Ist die CodexApp Pro freigeschaltet / lizensiert?
        /// </summary>
        public bool CodexAppProLizenziert
        {
            get
            {
                // These are the same app codes that DocsToCodexAppPro checks before uploading.
                var appCodes = new List<string>{"O", "F"};
                // Task.Run plus GetAwaiter().GetResult() waits synchronously for the async license
                // check; the check runs again on every read, because the result is not stored.
                var result = Task.Run(() => CodexSSt.CodexAppProLizenzPruefungAsync(appCodes)).GetAwaiter().GetResult();
                return result.Licensed;
            }
        }
        #endregion

        /// <summary>
        /// aktualisiert die Ansicht des DokumenteViewers
        /// </summary>
        public void RefreshDocsInCart()
        {
            // Refreshing the collection view only makes sense once Documents is set; it re-applies
            // the view to the current cart contents.
            if (DokumenteViewerVM.Documents != null)
                DokumenteViewerVM.DocumentsQCV.Refresh();
        }

        private void SetDokumenteViewMode(string viewMode)
        {
            // The comparison ignores case, so "tileview" selects TileView; any other string,
            // including null, selects GridView.
            if (string.Equals(viewMode, EnumViewMode.TileView.ToString(), StringComparison.OrdinalIgnoreCase))
                DokumenteViewerVM.ViewMode = EnumViewMode.TileView;
            else 
                DokumenteViewerVM.ViewMode = EnumViewMode.GridView;
        }

        /// <summary>
        /// EventHandler für PropertyChanged-Event des DokumenteViewerVM
        /// </summary>
        private void DokumenteViewerVM_PropertyChanged(object? sender, PropertyChangedEventArgs e)
        {
            // Only events raised by a DokumenteViewerVM are handled; anything else is ignored.
            if (sender is not DokumenteViewerVM dokumenteViewerVM)
                return;
            switch (e.PropertyName)
            {
                // Each view-mode change is written in user-local scope under the same key that is
                // read back when the viewer loads.
                case "ViewMode":
                    var viewMode = dokumenteViewerVM.ViewMode.ToString();
                    CodexSSt.CodexConfigSettings.WriteSetting("MerklistenDokumentenAnsicht", viewMode, UserScope.UserLocal);
                    break;

                case "IsDokumenteViewerLoaded":
                    // The view mode is restored only when the flag becomes true, not when it goes
                    // back to false.
                    if (dokumenteViewerVM.IsDokumenteViewerLoaded)
                    {
                        // setze ausgewählten Ansicht-Modus auf den Wert aus dem Token
                        CodexSSt.CodexConfigSettings.TryReadSetting("MerklistenDokumentenAnsicht", out string? viewModeStr);
                        // Whatever string the settings read yields, including null, is passed on;
                        // SetDokumenteViewMode maps anything that is not TileView to GridView.
                        SetDokumenteViewMode(viewModeStr);
                    }
                    break;
            }
        }

        #region Entfernen
        public ICommand RemoveCommand
        {
            get => _removeCommand ??= new Command(() => Remove(), () => true);
        }

        public void Remove()
        {
            try
            {
                // ToList takes a snapshot before removing, because removing from the
                // ObservableCollection while enumerating the lazy Where query would invalidate the
                // enumerator.
                var sel = DocsInCart.Where(c => c.IstSelektiert).ToList();
                // After ToList the list is never null, so in practice only the empty case, meaning
                // nothing checked, triggers the hint.
                if (sel == null || sel.Count() == 0)
                {
                    Message.Instance.ShowMsg("Bitte haken Sie mindestens ein Dokument an.", "Achtung");
                    return;
                }
                foreach (var doc in sel)
                {                    
                    DocsInCart.Remove(doc);
                }
                // The parent list is told that ShoppingCartSize changed so that bindings to the
                // cart count re-read it.
                DokumentListeVM?.OnPropertyChanged(nameof(DokumentListeVM.ShoppingCartSize));
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Entfernen der Dokumente");
            }
        }
        #endregion

        #region Leeren
        public ICommand ClearCartCommand
        {
            get => _clearCartCommand ??= new Command(() => ClearCart(), () => true);
        }

        public void ClearCart()
        {
            try
            {
                // An empty cart returns early, without notifying the parent.
                if (DocsInCart == null || DocsInCart.Count() == 0)
                    return;
                DocsInCart.Clear();
                DokumentListeVM?.OnPropertyChanged(nameof(DokumentListeVM.ShoppingCartSize));
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Entfernen aller Dokumente");
            }
        }

        public bool GetUserPermissionToClearCart()
        {
            // Nachfragen shows a Yes/No dialog that defaults to No, and only Yes returns true;
            // Leeren returns true without asking; any other setting returns false.
            var fragen = CodexSSt.MerklistenSchliessAktion == MerklistenSchliessAktion.Nachfragen;
            var result =
                fragen ?
                Message.Instance.ShowMsg("Soll die Merkliste nun geleert werden?", "Frage", MsgButton.YesNo, MsgImage.Question, MsgResult.No) == MsgResult.Yes :
                CodexSSt.MerklistenSchliessAktion == MerklistenSchliessAktion.Leeren ? true : false;
            return result;
        }
        #endregion

        #region Bearbeiten
        public ICommand EditDocCommand
        {
            get => _editDocCommand ??= new Command(() => EditDoc(), () => true);
        }

        public void EditDoc()
        {
            try
            {
                // Only checked entries are handed to the parent's edit window.
                var sel = DocsInCart.Where(c => c.IstSelektiert).ToList();
                if (sel == null || sel.Count == 0)
                {
                    Message.Instance.ShowMsg("Bitte haken Sie mindestens ein Dokument an.", "Achtung");
                    return;
                }

                // im übergeordneten Fenster öffnen
                bool dokSaved = DokumentListeVM?.OpenDokumentBearbeitenWnd(sel) ?? false;
                // When the parent is missing, the result is false; only a reported save marks the
                // cart for clearing when the window closes.
                if (dokSaved)
                    ClearCartOnWindowClosing = true;
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Bearbeiten der Dokumente");
            }
        }
        #endregion

        #region zum E-Mail-Fenster hinzufügen

        public ICommand CartToMailCommand
        {
            get => _cartToMailCommand ??= new Command(() => CartToMail(), () => true);
        }

        /// <summary>
        /// sendet die Dokumente per E-Mail
        /// </summary>
        private void CartToMail()
        {
            try
            {
                // Only checked entries are sent; an empty list is caught in DocsToMail, which
                // shows the hint there.
                var sel = DocsInCart.Where(c => c.IstSelektiert).ToList();
                if (DocsToMail(sel))
                    ClearCartOnWindowClosing = true;
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim E-Mail-Versand");
            }
        }
        #endregion

        #region send e-mail

        /// <summary>
        /// sendet die Dokumente per E-Mail
        /// </summary>
        public static bool DocsToMail(List<DokumenteVM> docs)
        {
            try
            {
                // The COM ProgID lookup comes before the empty-selection check, so without that
                // registration the user sees the install message even when nothing is checked.
                var outlookType = Type.GetTypeFromProgID("Outlook.Application");
                if (outlookType == null)
                {
                    Message.Instance.ShowMsg("Kein Outlook installiert.", "Achtung");
                    return false;
                }

                if (docs == null || docs.Count() == 0)
                {
                    Message.Instance.ShowMsg("Bitte haken Sie mindestens ein Dokument an.", "Achtung");
                    return false;
                }

                var lisAttachments = new List<MailAttachment>();
                // Zipping is offered only above five documents: with 6 checked, choosing option
                // index 0 ("Ja") creates one zip attachment; with 5 or fewer, or with "Nein", each
                // document becomes its own attachment.
                if (docs.Count > 5 && Message.Instance.ShowOpt("Mehr als 5 Dokumente ausgewählt. Sollen diese Dateien gezipt werden?", "Hinweis", ["Ja", "Nein"]) == 0)
                {
                    // The zip is written to a temp file; the attachment's display name is built
                    // separately from the current time in ddMMyyyyHHmm format.
                    var tmpFilenameZip = CreateZip(docs);
                    var zipAttachment = new MailAttachment
                    {
                        SourceFilePath = tmpFilenameZip,
                        FileName = "Dokumente" + DateTime.Now.ToString("ddMMyyyyHHmm") + ".zip",
                        ErstelltAm = DateTime.Now
                    };
                    lisAttachments.Add(zipAttachment);
                }
                else
                    foreach (var dok in docs)
                    {
                        // Each attachment points at the stored file path from DokumentDA.Filename
                        // and carries SaveFilename as its display name and the document's creation
                        // time.
                        var filePath = DokumentDA.Filename(dok.Dokument, false, true, true);
                        var mailObj = new MailAttachment
                        {
                            SourceFilePath = filePath,
                            FileName = dok.SaveFilename,
                            ErstelltAm = dok.ErstelltAm
                        };
                        lisAttachments.Add(mailObj);
                    }
                // Returns true once SendEMail returns without throwing; any exception on the way
                // is shown and turns into false.
                SendMail.SendEMail(lisAttachments);
                return true;
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim E-Mail-Versand");
                return false;
            }
        }

        /// <summary>
        /// erstellt ein Zip-File mit den Dokumenten und gibt den Dateipfad des Zip-Files zurück
        /// </summary>
        /// <param name="docs"></param>
        /// <returns></returns>
        private static string CreateZip(List<DokumenteVM> docs)
        {
            var archive = new ZipArchive();
            // Best compression is applied to every entry added below.
            archive.DefaultCompressionLevel = CompressionLevel.Best;
            // The documents are sorted by creation time, so the order decides which of two
            // documents with the same SaveFilename receives its name first.
            var orderedDocs = docs.OrderBy(c => c.ErstelltAm).ToList();
            var lisFilenames = new List<string>();
            foreach (var doc in orderedDocs)
            {
                var filePath = DokumentDA.Filename(doc.Dokument, false, true, true);
                // Source files that do not exist are skipped without a message, so the archive can
                // hold fewer entries than documents were passed.
                if (File.Exists(filePath))
                {
                    // lisFilenames holds the names already used in this archive, which
                    // CreateUniqueFileName receives to avoid duplicate entry names.
                    var outputFilename = FileHelper.CreateUniqueFileName(doc.SaveFilename, lisFilenames);
                    lisFilenames.Add(outputFilename);
                    // FileShare.ReadWrite allows the file to be read even while another process
                    // has it open for writing.
                    using var fileStream = System.IO.File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
                    MemoryStream memoryStream = new MemoryStream();
                    // The file content is copied into memory, and that stream becomes the archive
                    // entry.
                    fileStream.CopyTo(memoryStream);
                    archive.AddItem(outputFilename, memoryStream, true, default(FileAttributes));
                }
            }

            // The temp path has a fixed name, so any earlier zip there is deleted and replaced on
            // each call.
            var zipFilePath = Path.Combine(Path.GetTempPath(), "Dokumente.zip");
            if (File.Exists(zipFilePath))
                File.Delete(zipFilePath);
            archive.Save(zipFilePath);
            archive.Close();
            return zipFilePath;
        }
        #endregion

        #region zum  Verzeichnis exportieren

        public ICommand CartToPathCommand
        {
            get => _cartToPathCommand ??= new Command(() => CartToPath(), () => true);
        }

        /// <summary>
        /// exportiert die ausgewählten Dokumente in das gewünschte Verzeichnis
        /// </summary>
        private void CartToPath()
        {
            try
            {
                // Only checked entries are exported; a true result marks the cart for clearing
                // when the window closes.
                var sel = DocsInCart.Where(c => c.IstSelektiert).ToList();
                if (DocsToPath(sel))
                    ClearCartOnWindowClosing = true;
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Speichern in ein Verzeichnis");
            }
        }

        /// <summary>
        /// exportiert die ausgewählten Dokumente in das gewünschte Verzeichnis
        /// </summary>
        public static bool DocsToPath(List<DokumenteVM> docs)
        {
            try
            {
                // An empty selection shows the hint and returns false before any dialog opens.
                if (docs == null || docs.Count() == 0)
                {
                    Message.Instance.ShowMsg("Bitte haken Sie mindestens ein Dokument an.", "Achtung");
                    return false;
                }

                // zuletzt verwendetes Verzeichnis aus den Einstellungen holen
                CodexSSt.CodexConfigSettings.TryReadSetting("MerklistenExportVerzeichnis", out string? exportPath);
                // The folder dialog uses its description as the title and lets the user create a
                // new folder.
                VistaFolderBrowserDialog folderDlg = new VistaFolderBrowserDialog();
                folderDlg.Description = "Ordner auswählen: Bitte wählen Sie das Verzeichnis, in das die Dokumente gespeichert werden sollen";
                folderDlg.UseDescriptionForTitle = true;
                folderDlg.ShowNewFolderButton = true;
                // The last export folder is preselected only if it still exists; a backslash is
                // appended to the path.
                if (Directory.Exists(exportPath))
                    folderDlg.SelectedPath = exportPath + @"\";

                bool? result = folderDlg.ShowDialog();
                // A null or false dialog result (cancel) returns false, and neither the setting
                // nor any file is written.
                if (result != true)
                    return false;

                // The chosen folder is then stored in user scope, unlike the user-local view mode,
                // and the existing file names in it are collected as a starting list.
                exportPath = folderDlg.SelectedPath;

                // Merker setzen / Einstellungstoken schreiben
                CodexSSt.CodexConfigSettings.WriteSetting("MerklistenExportVerzeichnis", exportPath, UserScope.User);

                // Dokumente im Export-Verzeichnis zu speichern
                var orderedDocs = docs.OrderBy(c => c.ErstelltAm).ToList();
                // vorhandene Dateien im Export-Verzeichnis holen
                var lisFilenames = System.IO.Directory.GetFiles(exportPath).Select(c => Path.GetFileName(c)).ToList();
                // Because the folder's existing names seed lisFilenames, new copies get names that
                // avoid those files; sorting by creation time decides which duplicate gets the
                // plain name.
                foreach (var doc in orderedDocs)
                {
                    var filePathSource = DokumentDA.Filename(doc.Dokument, false, true, true);
                    if (File.Exists(filePathSource))
                    {
                        var filename = FileHelper.CreateUniqueFileName(doc.SaveFilename, lisFilenames);
                        lisFilenames.Add(filename);
                        var filePathDest = Path.Combine(exportPath, filename);
                        // With overwrite false, Copy throws if the target exists; any throw stops
                        // the loop, leaves already copied files in place and returns false through
                        // the catch.
                        System.IO.File.Copy(filePathSource, filePathDest, false);
                    }
                }

                // Meldung anzeigen
                var  msgResult = Message.Instance.ShowMsg(
                    $"Die Dokumente wurden im Verzeichnis gespeichert.\n\n" +
                    "Möchten Sie nun das Verzeichnis im Explorer öffnen?",
                    "Verzeichnis im Explorer öffnen?", MsgButton.YesNo,MsgImage.Question, MsgResult.Yes);
                // The folder path is wrapped in quotes so that paths with spaces reach explorer as
                // a single argument.
                if (msgResult == MsgResult.Yes)
                    Process.Start("explorer", @"""" + exportPath + @"""");
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Speichern in ein Verzeichnis");
                return false;
            }
            // Reached only after the copy loop and the message box finish without an exception.
            return true;
        }
        #endregion

        #region  zu WindacsDokuApp hochladen

        public ICommand CartToDokuAppCommand
        {
            get => _cartToDokuAppCommand ??= new Command( async () => await CartToDokuApp(), () => true);
        }

        public bool DokUploadCanExecute
        {
            get => _DokUploadCanExecute;
            set
            {
                // Assigning the current value does nothing, so PropertyChanged fires only on real
                // changes.
                if (value == _DokUploadCanExecute)
                    return;
                _DokUploadCanExecute = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// lädt die ausgewählten Dokumente auf die ausgewählten DokuApp-Geräte hoch
        /// </summary>
        private async Task CartToDokuApp()
        {
            try
            {
                // The upload button stays disabled for the whole call; the finally block
                // re-enables it even after an exception.
                DokUploadCanExecute = false;
                var doks = DocsInCart.Where(c => c.IstSelektiert).ToList();
                // This is null when no parent list is set; DocsToDokuApp then shows the device
                // hint and returns false.
                var geraete = DokumentListeVM?.SelektierteGeraete;

                // DocsToDokuApp removes invalid entries from doks itself, so doks.Count afterwards
                // counts only the documents that were uploaded.
                var doksExported = await DocsToDokuApp(doks, geraete);
                // Called whatever the upload result was, so the parent updates its device
                // highlighting in every case.
                DokumentListeVM?.HighlightDoksAmGeraet();
                // Re-enabled before the success message box so the button is usable while the
                // dialog is open; the finally block sets it again.
                DokUploadCanExecute = true;

                if (doksExported)
                {
                    ClearCartOnWindowClosing = true;
                    // Each device appears on its own line as "Bezeichnung (ID: CodexID)".
                    var gerStr = string.Join("\n", geraete.Select(c => c.Bezeichnung + " (ID: " + c.CodexID + ")"));
                    // The singular or plural wording follows the count left after invalid
                    // documents were removed; for example 3 checked with 1 rejected gives 2 and
                    // the plural form.
                    var msgQ = (doks.Count > 1) ? "Die Dokumente wurden" : "Das Dokument wurde";
                    Message.Instance.ShowMsg(msgQ + " an folgende DokuApp-Geräte übertragen:\n" + gerStr,
                        "Dokument-Upload erfolgreich", MsgButton.OK, MsgImage.Asterisk);
                }
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Hochladen der Dokumente");
            }
            finally
            {
                DokUploadCanExecute = true;
            }
        }

        /// <summary>
        /// stellt die Dokumente auf den angegebenen DokuApp-Geräten bereit
        /// </summary>
        public static async Task<bool> DocsToDokuApp(List<DokumenteVM> docs, List<Geraete>? geraete)
        {
            try
            {
                // The checks run in this order: connection, then devices, then documents, so only
                // the first failing condition is reported.
                if (!INetConHelper.IsInternetConnectionAvailable())
                {
                    Message.Instance.ShowMsg("Keine Internetverbindung.", "Achtung");
                    return false;
                }

                if (geraete == null || geraete.Count == 0)
                {
                    Message.Instance.ShowMsg("Bitte wählen Sie mindestens ein Gerät aus, um die Dokumente zu den Geräten hinzuzufügen.", "Achtung");
                    return false;
                }

                if (docs == null || docs.Count == 0)
                {
                    Message.Instance.ShowMsg("Bitte haken Sie mindestens ein Dokument an.", "Achtung");
                    return false;
                }

                // Upload-Bedingungen prüfen und ungültige Dokumente aussortieren
                var lisUngueltigeDokumente = new List<(VerzeichnisseDokumente Eintrag, string Grund)>();
                foreach (var doc in docs)
                {
                    // Documents that fail the upload conditions are collected together with the
                    // reason returned by DokUploadBedPruefen.
                    if (!CodexSSt.DokUploadBedPruefen(doc.DokumentGUID, out string grund))
                        lisUngueltigeDokumente.Add((doc.Model, grund));
                }
                // Invalid entries are removed by reference equality of their Model, so the
                // caller's list is changed as well.
                docs.RemoveAll(dok => lisUngueltigeDokumente.Any(c => ReferenceEquals(c.Eintrag, dok.Model)));

                if (lisUngueltigeDokumente.Count > 0)
                {
                    var msgKopf = "Die folgenden Dokumente können nicht zur DokuApp hochgeladen werden:";
                    var msgListe = string.Join(Environment.NewLine, lisUngueltigeDokumente.Select(c => c.Eintrag.Dokument.Filename + " (Grund: " + c.Grund + ")"));
                    var msgRest = docs.Count > 0 ? $"Klicken Sie OK, um die restlichen {docs.Count} Dokumente hochzuladen." : "";
                    var msgButton = docs.Count > 0 ? MsgButton.OKCancel : MsgButton.OK;
                    // Example: 3 documents, 1 invalid, gives OK/Cancel for the remaining 2, and
                    // Cancel returns false; if all are invalid, only OK is offered and the method
                    // returns false either way.
                    if (Message.Instance.ShowMsg(msgKopf + "\n\n" + msgListe + "\n\n" + msgRest, "Hinweis", msgButton) != MsgResult.OK || docs.Count == 0)
                        return false;
                }

                // All categories are loaded once and reused for every document in the loop.
                var alleKategorien = CodexSSt.GetAlleKategorien(false);
                foreach (var dok in docs)
                {
                    // Templates are mapped to a category by name, while other documents take the
                    // category GUIDs stored in their directory entry.
                    var istVorlage = dok.Verzeichnis.Hauptkategorie.IstVorlage;
                    string? hkGUID;
                    string? ukGUID;
                    if (istVorlage)
                    {
                        // Kategorie der Vorlage anhand ihrer Bezeichnung ermitteln
                        var katBez = dok.Verzeichnis.Unterkategorie != null ? dok.Verzeichnis.Unterkategorie.Bezeichnung : dok.Verzeichnis.Hauptkategorie.Bezeichnung;
                        // Names are matched case-insensitively, using the subcategory name when
                        // there is one and the main category name otherwise; only exactly one
                        // match is used, and zero or several matches go to the fallback.
                        var treffer = alleKategorien.Where(c => string.Equals(c.Bezeichnung, katBez, StringComparison.OrdinalIgnoreCase)).ToList();
                        CodexSSt.Kategorie? kategorie = treffer.Count == 1 ? treffer[0] : null;
                        if (kategorie != null)
                        {
                            if (kategorie.IstUnterkategorie)
                            {
                                // For a subcategory, the main category is found through
                                // ElternKategorieCodexID; if none is found, First throws and the
                                // whole upload ends in the catch with false.
                                hkGUID = alleKategorien.First(c => c.CodexID == kategorie.ElternKategorieCodexID).KategorieGUID;
                                ukGUID = kategorie.KategorieGUID;
                            }
                            else
                            {
                                hkGUID = kategorie.KategorieGUID;
                                ukGUID = null;
                            }
                        }
                        else
                        {
                            // The fallback category is looked up by the fixed CodexID "I60"; First
                            // throws if no category has that ID.
                            hkGUID = alleKategorien.First(c => c.CodexID == "I60").KategorieGUID;
                            ukGUID = null;
                        }
                    }
                    else
                    {
                        // Non-template documents take both GUIDs directly from their directory
                        // entry; the subcategory GUID may be null.
                        hkGUID = dok.Verzeichnis.HauptkategorieGUID;
                        ukGUID = dok.Verzeichnis.UnterkategorieGUID;
                    }

                    // Each document goes to each device one after another; if a call throws
                    // part-way, earlier uploads remain done and the method returns false.
                    foreach (var geraet in geraete)
                        await PutDokumentToDevice.DokumentBereitstellen(istVorlage, dok.Verzeichnis.FirmenNr, dok.Dokument, geraet.CodexID, dok.Verzeichnis.AdresseKey, dok.Verzeichnis.AuftragKey, hkGUID, ukGUID, dok.Verzeichnis.OrdnerPfad);
                }
                return true;
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Hochladen der Dokumente");
                return false;
            }
        }
        #endregion

        #region zu CodexApp Pro hochladen
        
        /// <summary>
        /// lädt die Dokumente zu CodexApp Pro hoch (per WindacsDokUploadTool)
        /// </summary>
        private async Task CartToCodexAppPro(bool removeDocs)
        {
            try
            {
                DokUploadCanExecute = false;
                // Only checked entries are passed on; the same method handles both upload and
                // removal, depending on removeDocs.
                var docs = DocsInCart.Where(c => c.IstSelektiert).ToList();
                await DocsToCodexAppPro(docs, removeDocs);
            }
            catch (Exception ex)
            {
                Message.Instance.ShowErr(ex, "Fehler beim Hochladen der Dokumente");
            }
            finally
            {
                DokUploadCanExecute = true;
            }
        }

        /// <summary>
        /// lädt die Dokumente zu CodexApp Pro hoch (über WindacsDokUploadTool)
        /// </summary>
        public static async Task DocsToCodexAppPro(List<DokumenteVM> docs, bool removeDocs)
        {
            try
            {
                // internet check
                if (!INetConHelper.IsInternetConnectionAvailable())
                {
                    Message.Instance.ShowMsg("Keine Internetverbindung.", "Achtung");
                    return;
                }

                // check codex-app-pro-license
                var lizenzierteAppCodes = new List<string>() { "O", "F" };
                // Unlike the CodexAppProLizenziert property, the check is awaited here, and when
                // the app is not licensed the result's own message is shown.
                var checkResult = await CodexSSt.CodexAppProLizenzPruefungAsync(lizenzierteAppCodes);
                if (!checkResult.Licensed)
                {
                    Message.Instance.ShowMsg(checkResult.Message, "CodexApp Pro Lizenzprüfung");
                    return;
                }

                // The selection is checked only after the connection and license checks have
                // passed.
                if (docs.Count == 0)
                {
                    Message.Instance.ShowMsg("Bitte haken Sie mindestens ein Dokument an.", "Achtung");
                    return;
                }
                // Distinct ensures that a document appearing twice in the list is passed to the
                // tool only once.
                var dokGuids = docs.Select(c => c.DokumentGUID).Distinct().ToList();

                // starte WindacsDokUploadTool
                var toolStarter = new DokUploadToolStarter();
                // The tool receives the company number, the server path, the GUIDs and the
                // removeDocs flag, which decides between uploading and removing.
                await toolStarter.RunDokUploadToolAsync(CodexSSt.FirmenNr, CodexSSt.VelvelorServerPfad, dokGuids, removeDocs);                
            }
            catch (Exception ex)
            {
                // Errors are shown with an empty caption and not rethrown, so CartToCodexAppPro's
                // own catch does not see them.
                Message.Instance.ShowErr(ex, "");
            }
        }

        #endregion

        /// <summary>
        /// wird bei der Initialisierung des zugeh. Windows ausgeführt
        /// </summary>
        public void OnWindowLoaded()
        {
            // Reset each time the window loads, so the flag reflects only the exports and edits
            // made while this window is open.
            ClearCartOnWindowClosing = false;
        }

        /// <summary>
        /// wird bei Schließung des zugeh. Windows ausgeführt
        /// </summary>
        public void OnWindowClosing(CancelEventArgs e)
        {
            // Evaluated left to right, so the user is asked only when the cart is not empty and an
            // export or saved edit has happened.
            if (DocsInCart.Count > 0 && ClearCartOnWindowClosing && GetUserPermissionToClearCart())
                ClearCart();
            // The window is unregistered from the parent in every case, whether or not the cart
            // was cleared.
            DokumentListeVM?.UnregisterDokumenteKorbWnd();
        }

        /// <summary>
        /// wird ausgeführt, wenn ein Dokument im Viewer geändert wurde, also beim Schließen des Bearbeiten-Fensters (nicht aber bei Änderung einer Bezeichnung!)
        /// </summary>
        public void OnDokumenteViewerDokumentModified(DokumenteVM dokument)
        {
            // The null-conditional chain yields null for a missing document, and a null or empty
            // GUID skips the reload.
            var dokGuid = dokument?.Dokument?.DokumentGUID;
            if (!string.IsNullOrEmpty(dokGuid))
                DokumentListeVM?.ReloadDokument(dokGuid);
        }

        public event PropertyChangedEventHandler? PropertyChanged;
        /// <summary>
        /// CallerMemberName fills in the caller's name, so calling this from the
        /// DokUploadCanExecute setter raises "DokUploadCanExecute".
        /// </summary>
        public void OnPropertyChanged([CallerMemberName] string? propertyName = null) =>
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
    }
}
