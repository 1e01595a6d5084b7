/*
 * View model for a modal dialog that lets the user pick one Outlook folder and stores its EntryID
 * under the setting "LieferantenRechnung_OutlookFolderID". When the window loads, it checks that
 * Outlook is installed, reads all folders on a worker thread sorted by FolderPath, and preselects
 * the stored folder. Confirm saves the selected folder's EntryID and sets DialogResult to true.
 * Cancel sets it to false. IsBusy is true while loading and makes Confirm do nothing.
 */
using Calvario.Configuration.Contract;
using Microsoft.Office.Interop.Outlook;
using MvvmDialogs;
using NLog;
using ProfiBuchen.Utils;
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using System.Windows.Forms;
using Exception = System.Exception;

namespace ProfiBuchen
{
    internal class OutlookOrdnerVM : INotifyPropertyChanged, IModalDialogViewModel
    {
        private static readonly Logger Logger = LogManager.GetCurrentClassLogger();
        private readonly OutlookHelper _outlookHelper;
        private readonly ISettings _opSettings;

        #region Commands

        public RelayCommand WindowLoadedCommand { get; set; }
        public RelayCommand CancelCommand { get; set; }
        public RelayCommand ConfirmCommand { get; set; }

        #endregion Commands

        #region Fields

        /// <summary>
        /// Stays null until the user confirms or cancels.
        /// </summary>
        private bool? _dialogResult;
        private bool _isBusy;
        /// <summary>
        /// Index into Folders in their sorted order. -1 means no selection.
        /// </summary>
        private int _selectedIndex;

        #endregion Fields

        #region Properties

        public bool? DialogResult
        {
            get { return _dialogResult; }
            private set
            {
                _dialogResult = value;
                OnPropertyChanged(nameof(DialogResult));
            }
        }

        public ObservableCollection<Folder> Folders { get; set; } = new ObservableCollection<Folder>();

        public bool IsBusy
        {
            get { return _isBusy; }
            set
            {
                _isBusy = value;
                OnPropertyChanged(nameof(IsBusy));
            }
        }

        public int SelectedIndex
        {
            get { return _selectedIndex; }
            set
            {
                _selectedIndex = value;
                OnPropertyChanged(nameof(SelectedIndex));
            }
        }

        #endregion Properties

        #region Constructor

        public OutlookOrdnerVM(OutlookHelper outlookHelper, ISettings opSettings)
        {
            _outlookHelper = outlookHelper;
            _opSettings = opSettings;

            // RelayCommand gets an async lambda, so Execute returns at the first await.
            // OnWindowLoadedAsync catches its own exceptions.
            WindowLoadedCommand = new RelayCommand(async o => await OnWindowLoadedAsync(), o => true);
            CancelCommand = new RelayCommand(o => OnCancel(), o => true);
            ConfirmCommand = new RelayCommand(o => OnConfirm(), o => true);
        }

        #endregion Constructor

        #region Methods

        private async Task LoadFoldersAsync()
        {
            // GetAllFolders runs on a thread-pool thread. The code after the await continues on
            // the caller's context, where Folders, a bound collection, is changed.
            var folders = await Task.Run(() => _outlookHelper.GetAllFolders());

            // Clearing first keeps a reload from adding the same folders twice.
            Folders.Clear();
            foreach (var folder in folders.OrderBy(x => x.FolderPath))
            {
                Folders.Add(folder);
            }
        }

        private async Task OnWindowLoadedAsync()
        {
            IsBusy = true;
            // Records the current step so the error box names it, for example "Fehler beim
            // Einlesen der Outlook-Ordner."
            string aktion = "";

            try
            {
                string outlookFolderID;

                aktion = "Prüfen, ob Outlook installiert ist";
                if (!_outlookHelper.IsOutlookInstalled)
                {
                    System.Windows.Forms.MessageBox.Show("Outlook ist nicht installiert.", "Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }

                aktion = "Einlesen der Outlook-Ordner";
                await LoadFoldersAsync();

                aktion = "Laden der Ordner-Auswahl";
                _opSettings.TryReadSetting("LieferantenRechnung_OutlookFolderID", out outlookFolderID);

                // A null or empty stored ID leaves SelectedIndex as it was.
                if (!string.IsNullOrEmpty(outlookFolderID))
                {
                    aktion = "Selektieren des Ordners";
                    var selectedFolder = Folders.FirstOrDefault(x => x.EntryID == outlookFolderID);
                    // If no folder has the stored EntryID, FirstOrDefault returns null and IndexOf
                    // gives -1, which clears the selection.
                    SelectedIndex = Folders.IndexOf(selectedFolder);
                }
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show($"Fehler beim {aktion}.\n{ex.Message}", "Outook-Ordner laden", MessageBoxButtons.OK, MessageBoxIcon.Error);
                Logger.Error(ex, System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }

            // Reached both after success and after a caught error.
            IsBusy = false;
        }

        private void OnConfirm()
        {
            if (IsBusy) return;

            // -1 means no folder is selected, so nothing is saved and the dialog stays open.
            if (SelectedIndex < 0)
            {
                MessageBox.Show("Bitte wählen Sie einen Outlook-Ordner aus.", "Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }

            try
            {
                var entryID = Folders[SelectedIndex].EntryID;
                _opSettings.WriteSetting("LieferantenRechnung_OutlookFolderID", entryID, UserScope.ForUserInApp);
            }
            catch (Exception ex)
            {
                MessageBox.Show($"Fehler beim Speichern der Ordner-Auswahl.\n{ex.Message}", "Outook-Ordner laden", MessageBoxButtons.OK, MessageBoxIcon.Error);
                Logger.Error(ex, MethodInfo.GetCurrentMethod().Name);
            }

            // Set even when saving failed, so after the error box the dialog still reports true.
            DialogResult = true;
        }

        private void OnCancel()
        {
            DialogResult = false;
        }

        #endregion Methods

        #region OnPropertyChanged

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged([CallerMemberName] string name = null)
        {
            try
            {
                // Exceptions thrown by subscribers are logged here and never reach the property
                // setter.
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodInfo.GetCurrentMethod().Name);
            }
        }

        #endregion OnPropertyChanged
    }
}
