/*
 * Backs the main page by exposing the folder tree, the delimiter list and the look-back weeks for
 * binding, and by turning clicks into calls on a settings service and a mail detection service.
 * Each delimiter change follows the same order: save to settings, have the detection service
 * refresh, then rebuild the bound list from the model. Folder checkbox clicks gather the selected
 * entry IDs across the whole tree and save them. The start/stop button flips the service's running
 * flag and updates its label to match.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using Microsoft.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using WinMailPro.Models;
using WinMailPro.Service;
using WinMailPro.ViewModel;

namespace WinMailPro
{
    public partial class MainPageViewModel : ObservableObject
    {
        private readonly MainPageModel _model;
        private ILogger<MainPageViewModel> _iLogger;
        private SettingsService _settingsService;

        /// <summary>
        /// The list is replaced as a whole rather than edited in place, so the generated property
        /// raises a change and bindings refresh.
        /// </summary>
        [ObservableProperty]
        private List<DelimiterViewModel> _delimiters = new();

        [ObservableProperty]
        private  List<FolderNodeViewModel> _folderNodeViewModels = new();

        [ObservableProperty]
        private List<int> _lookBackPeriodInWeeks = new();

        [ObservableProperty]
        private DelimiterViewModel _selectedDelimiter;

        [ObservableProperty]
        private int _selectedLookBackWeeks;

        [ObservableProperty]
        private bool _isDropdownOpen = false;

        [ObservableProperty]
        private string _autoInvoiceControllerText = "";

        [ObservableProperty]
        private bool _startDetectionAutomatically = false;
        [ObservableProperty]
        private bool _startMinimized = false;
        
        [ObservableProperty]
        private string _customDelimiterInput = "";
        public ICommand ICCheckBoxMailBox { get; }
        public ICommand ICButtonToggleEmailDetection { get; }
        public ICommand ICButtonAddCustomDelimiter { get; }
        public ICommand ICOnClickDeleteDelimiter { get; }
        public ICommand ICOnClickDelimiterCheckBox { get; }
        public ICommand ICOnClickStartDetectionAutomatically { get; }
        public ICommand OnClickStartAsTrayIcon { get; }

        

        /// <summary>
        /// The running flag, the look-back weeks and the delimiter lists are all read and written
        /// through this service.
        /// </summary>
        private MailDetectionService _mailDetectionService;

        public MainPageViewModel(MainPageModel model, ILogger<MainPageViewModel> iLogger, SettingsService settingsService, MailDetectionService mailDetectionService)
        {
            _model = model;
            _iLogger = iLogger;
            _settingsService = settingsService;
            _mailDetectionService = mailDetectionService;

            FolderNodeViewModels = _model.GetFolderNodeViewModels();

            // These are fixed choices of one to five weeks, and the first one is selected below.
            LookBackPeriodInWeeks = [1, 2, 3, 4, 5];
            Delimiters = _model.GetAllDelimitersVMs();

            // This picks the first delimiter marked selected, else the first in the list, so the
            // model must return at least one delimiter.
            SelectedDelimiter = Delimiters.FirstOrDefault(x => x.IsSelected) ?? Delimiters[0];


            // This runs after the service field is assigned, because the label is derived from the
            // service's running flag.
            SetMailDetectButtonText();

            // Setting 1 changes the value from its default of 0, so the generated change hook
            // pushes 1 to the detection service at startup.
            SelectedLookBackWeeks = LookBackPeriodInWeeks[0];

            ICCheckBoxMailBox = new RelayCommand(OnClickCheckbox);
            ICButtonToggleEmailDetection = new AsyncRelayCommand(OnClickEmailDetectionControllerAsync, () => true);
            ICButtonAddCustomDelimiter = new RelayCommand(OnClickAddCustomDelimiter);
            ICOnClickDeleteDelimiter = new RelayCommand<DelimiterViewModel>(OnCLickDeleteDelimiter);
            ICOnClickDelimiterCheckBox = new RelayCommand(OnClickDelimiterCheckbox);
        }

        // The loop reads the look-back weeks on its next pass.
        partial void OnSelectedLookBackWeeksChanged(int value) => _mailDetectionService.LookBackWeeksSelected = value;

        private void OnClickDelimiterCheckbox()
        {
            // The full set of checked delimiters is saved each time, not just the one clicked, and
            // then the service reloads them.
            var selectedDelimiters = Delimiters.Where(delimiter => delimiter.IsSelected).Select(delimiter => delimiter.Delimiter).ToList();
            _settingsService.SaveSelectedDelimiters(selectedDelimiters);
            _mailDetectionService.RefreshAllSelectedDelimiters();
        }

        private void OnCLickDeleteDelimiter(DelimiterViewModel delimiterVM)
        {
            // The service's delimiter list is edited and saved, and the service reloads it before
            // the model rebuilds the view models.
            var newDelimiterList = _mailDetectionService.AllDelimiters;
            newDelimiterList.Remove(delimiterVM.Delimiter);

            _settingsService.SaveAllDelimiters(newDelimiterList);
            _mailDetectionService.RefreshAllDelimiters();
            Delimiters = _model.GetAllDelimitersVMs();

            // The selection is saved again from the rebuilt list, so the saved selection matches
            // the delimiters that remain.
            OnClickDelimiterCheckbox();
        }
        private async Task OnClickEmailDetectionControllerAsync()
        {
            try
            {
                // The flag is set before the label update because SetMailDetectButtonText reads
                // it. Stopping only clears the flag and starts or awaits nothing.
                if (_mailDetectionService.EmailDetectionRunning)
                {
                    _mailDetectionService.EmailDetectionRunning = false;

                    SetMailDetectButtonText();
                }
                else
                {
                    _mailDetectionService.EmailDetectionRunning = true;

                    SetMailDetectButtonText();

                    _mailDetectionService.StartEmailDetectionLoop();
                }
            }
            catch (Exception ex)
            {
                // Errors are logged, not rethrown, so if the loop fails to start, the flag stays
                // true and the label keeps the running text.
                _iLogger.LogError(ex, "Fehler beim Starten der Email-Erfassung");
            }
        }

        private void OnClickAddCustomDelimiter()
        {
            var newDelimiterList = _mailDetectionService.AllDelimiters;
            newDelimiterList.Add(CustomDelimiterInput);
            _settingsService.SaveAllDelimiters(newDelimiterList);
            _mailDetectionService.RefreshAllDelimiters();
            Delimiters = _model.GetAllDelimitersVMs();

            // The rebuilt list comes from the model, so the new entry is checked here, and every
            // entry equal to the input gets checked.
            foreach (var delimiter in Delimiters)
            {
                if(delimiter.Delimiter == CustomDelimiterInput)
                {
                    delimiter.IsSelected = true;
                }
            }

           var selectedDelimiters = Delimiters.Where(delimiter => delimiter.IsSelected).Select(delimiter => delimiter.Delimiter).ToList();
            _settingsService.SaveSelectedDelimiters(selectedDelimiters);
            _mailDetectionService.RefreshAllSelectedDelimiters();

            // The bound text box is cleared for the next entry.
            CustomDelimiterInput = "";

            
        }

        private void OnClickCheckbox()
        {
            // Each root node contributes its own selected IDs, parents before children, and these
            // are flattened into one list.
            var selectedNodeEntryIds = FolderNodeViewModels.SelectMany(node => node.GetAllSelectedFolderNodesEntryIds()).ToList();

            _settingsService.SafeOLMailBoxSelection(selectedNodeEntryIds);
        }

        /// <summary>
        /// Updaten des buttonTexts bezueglich des Email-Detection-Status
        /// </summary>
        private void SetMailDetectButtonText()
        {
            AutoInvoiceControllerText = _mailDetectionService.EmailDetectionRunning ? "Laufende Email-Erfassung beenden." : "Email-Erfassung starten!";
        }
    }
}
