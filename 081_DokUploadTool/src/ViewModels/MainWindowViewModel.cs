/*
 * Backs the main window. On construction it loads the company's employees who have not left as of
 * today, sorted by Name1, and in removal mode narrows them to those the documents are assigned to
 * in the DMS. The user's selection then drives either an upload, which assigns every document to
 * the selected employees, or a removal, which takes the documents away from them. Each DMS call is
 * followed by a LastError check, and only the first collected error is shown. Done is set
 * afterwards so App can map it to an exit code.
 */
using System.Collections.ObjectModel;
using System.Windows;
using Calvario.Configuration;
using Calvario.Configuration.Contract;
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using DokUploadTool.Data.Models.VelvelorGlobal;
using DokUploadTool.Data.Repositories.VelvelorGlobal;
using DokUploadTool.Helpers;
using DokUploadTool.Settings;
using Dokumentenmanagement.API;
using Syncfusion.Data.Extensions;

namespace DokUploadTool.ViewModels
{
    internal partial class MainWindowViewModel : ObservableObject, ICloseWindow
    {
        private readonly MitarbeiterRepository _mitarbRepo;
        private readonly IDokumentenmanagement _dokuMan;
        private readonly AppConfig _appConfig;
        private readonly ISettings? _dmsGlobalSettings;

        [ObservableProperty] private ObservableCollection<Velvelor_Mitarbeiter> _mitarbeiters = new();
        [ObservableProperty] private ObservableCollection<object> _selectedItems = new();
        /// <summary>
        /// Rebuilt on each read from SelectedItems, skipping entries that are not employees.
        /// </summary>
        public List<Velvelor_Mitarbeiter> SelectedMitarbeiters => SelectedItems.OfType<Velvelor_Mitarbeiter>().ToList();
        private List<string>? _mitarbeiterGUIDsFromDoks;
        /// <summary>
        /// Employees the documents are assigned to in the DMS, read once; an empty GUID stands for all.
        /// </summary>
        public List<string> MitarbeiterGUIDsFromDoks => _mitarbeiterGUIDsFromDoks ??= DokumentGUIDs.SelectMany(_dokuMan.GetMitarbeiterGUIDsByDokumentGUID).ToList();

        /// <summary>
        /// Set true after an upload or removal attempt, even when some DMS calls reported errors.
        /// </summary>
        [ObservableProperty] public bool _done = false;

        public AppMode AppMode => _appConfig.AppMode;
        public int FirmenNr => _appConfig.FirmenNr;
        public List<string> DokumentGUIDs => _appConfig.DokumentGUIDs;

        public string MainWindowTitle => AppMode == AppMode.DocumentRemoval ?"Dokumente entfernen" : "Dokumente hochladen";
        public bool IsRemoveButtonVisible => AppMode == AppMode.DocumentRemoval;
        public bool IsUploadButtonVisible => AppMode == AppMode.DocumentUpload;

        public Action? CloseWindow { get; set; }
        public bool CanCloseWindow { get; set; } = true;

        public MainWindowViewModel( 
            MitarbeiterRepository mitarbRepo,
            IDokumentenmanagement dokuMan,
            AppConfig appConfig,
            ISettings? dmsGlobalSettings )
        {
            _mitarbRepo = mitarbRepo;
            _dokuMan = dokuMan;
            _appConfig = appConfig;
            _dmsGlobalSettings = dmsGlobalSettings;
            // Loading in the constructor means the database and DMS are queried as soon as the
            // view model is resolved.
            LoadMitarbeiters();
        }

        private void LoadMitarbeiters()
        {
            var mitarbeiters = _mitarbRepo.GetListNichtAusgetreteneMitarbeiter(
                DateTime.Today,
                FirmenNr,
                q => q.OrderBy(x => x.Name1));

            if (AppMode == AppMode.DocumentRemoval)
            {
                // A document assigned to all employees makes every employee relevant, so the list
                // stays unfiltered. E.g. GUIDs ["", g1] keep everyone, while [g1, g2] keep only
                // those two.
                if (!MitarbeiterGUIDsFromDoks.Any(string.IsNullOrEmpty))
                {
                    mitarbeiters = mitarbeiters.Where(x => MitarbeiterGUIDsFromDoks.Contains(x.MitarbeiterGUID)).ToList();
                }
            }

            mitarbeiters.ForEach(Mitarbeiters.Add);

            // The flag preselects all loaded employees only in upload mode.
            _dmsGlobalSettings!.TryReadSetting<bool>("CodexAppProAlleMitarbeiterAuswaehlen", out var alleMitarbAuswaehlen);
            if (AppMode == AppMode.DocumentUpload & alleMitarbAuswaehlen)
                Mitarbeiters.ForEach(SelectedItems.Add);
        }

        [RelayCommand]
        public void OnCancel()
        {
            // Closes without setting Done, so the exit code stays 0.
            CloseWindow?.Invoke();
        }

        [RelayCommand]
        public void OnSelectNone()
        {
            SelectedItems.Clear();
        }

        [RelayCommand]
        public void OnSelectAll()
        {
            // Cleared first so that a repeated select-all does not add duplicates.
            SelectedItems.Clear();
            Mitarbeiters.ForEach(mitarbeiter => SelectedItems.Add(mitarbeiter));
        }

        [RelayCommand]
        public void OnRemove()
        {
            if (SelectedMitarbeiters.Count == 0)
                MessageBox.Show("Bitte wählen Sie mindestens einen Mitarbeiter aus.", "Kein Mitarbeiter ausgewählt", MessageBoxButton.OK, MessageBoxImage.Information);
            else
            {
                RemoveDoks();
                Done = true;
                CloseWindow?.Invoke();
            }
        }

        [RelayCommand]
        public void OnUpload()
        {
            if (SelectedMitarbeiters.Count == 0)
                MessageBox.Show("Bitte wählen Sie mindestens einen Mitarbeiter aus.", "Kein Mitarbeiter ausgewählt", MessageBoxButton.OK, MessageBoxImage.Information);
            else
            {
                UploadDoks();
                Done = true;
                CloseWindow?.Invoke();
            }
        }

        private void UploadDoks()
        {
            var errors = new List<string>();
            foreach (var dokGuid in DokumentGUIDs)
            {
                // The same comma-joined list is assigned to every document, e.g. "g1,g2" for two
                // selected employees. LastError is checked after each call.
                var mitarbZuordnung = string.Join(",", SelectedMitarbeiters.Select(x => x.MitarbeiterGUID));
                _dokuMan.DokumentUploadenZuCodexAppPro(dokGuid, mitarbZuordnung);
                if (!string.IsNullOrEmpty(_dokuMan.LastError))
                {
                    errors.Add(_dokuMan.LastError);
                }
            }
            // Only the first error text is shown. The heading depends on whether more than one
            // document was processed.
            if (errors.Count > 0)
                MessageBox.Show((DokumentGUIDs.Count > 1 ? "Es konnten nicht alle Dokumente hochgeladen werden." : "Das Dokument konnte nicht hochgeladen werden.") + "\n\n" + errors[0], "Fehler beim Dokument-Upload", MessageBoxButton.OK, MessageBoxImage.Error);
        }

        private void RemoveDoks()
        {
            var errors = new List<string>();
            foreach (var dokGuid in DokumentGUIDs)
            {
                var mitarbeiterGUIDsByDokument = _dokuMan.GetMitarbeiterGUIDsByDokumentGUID(dokGuid);
                // An empty GUID means the document is assigned to everyone. Instead of removing
                // individual employees, the document is removed for all and then reassigned to the
                // rest.
                if (mitarbeiterGUIDsByDokument.Any(string.IsNullOrEmpty))
                {
                    _dokuMan.DokumentEntfernenVonCodexAppProFuerAlle(dokGuid);
                    if (!string.IsNullOrEmpty(_dokuMan.LastError))
                    {
                        errors.Add(_dokuMan.LastError);
                        // Skips the reassignment, so the document stays removed for all.
                        continue;
                    }
                    // E.g. with A, B and C loaded and B selected, the document is uploaded again
                    // for A and C. Employees not in the loaded list do not get it back.
                    var mitarbZuordnung = string.Join(",", Mitarbeiters.Except(SelectedMitarbeiters).Select(x => x.MitarbeiterGUID));
                    _dokuMan.DokumentUploadenZuCodexAppPro(dokGuid, mitarbZuordnung);
                    if (!string.IsNullOrEmpty(_dokuMan.LastError))
                    {
                        errors.Add(_dokuMan.LastError);
                    }
                }
                else
                {
                    // Otherwise only the selected employees' comma-joined GUIDs are removed from
                    // the document.
                    var mitarbZuordnung = string.Join(",", SelectedMitarbeiters.Select(x => x.MitarbeiterGUID));
                    _dokuMan.DokumentEntfernenVonCodexAppPro(dokGuid, mitarbZuordnung);
                    if (!string.IsNullOrEmpty(_dokuMan.LastError))
                    {
                        errors.Add(_dokuMan.LastError);
                    }
                }
            }
            if (errors.Count > 0)
                MessageBox.Show((DokumentGUIDs.Count > 1 ? "Es konnten nicht alle Dokumente entfernt werden." : "Das Dokument konnte nicht entfernt werden.") + "\n\n" + errors[0], "Fehler beim Entfernen", MessageBoxButton.OK, MessageBoxImage.Error);
        }
    }
}
