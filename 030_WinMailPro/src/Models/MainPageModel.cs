/*
 * Holds the state of the main page's settings: startup flags, the delimiter choice and the
 * look-back choice. The two [ObservableProperty] fields become notifying properties through the
 * toolkit's source generator, which requires the class to be partial. Closing the delimiter
 * dropdown turns the typed custom text into the selected delimiter.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using Microsoft.EntityFrameworkCore;
using System.Collections.Generic;
using WinMailPro.Contracts.Services;
using WinMailPro.Data.Entities.VelvelorGlobal;
using System.Runtime.InteropServices.JavaScript;

namespace WinMailPro.Models
{
    public partial class MainPageModel : ObservableObject
    {
        private IDBService _dbService;

        public bool OpenUI { get; set; }
        public bool StartMinimized { get; set; }
        public bool StartDetectionAutomatically { get; set; }

        /// <summary>
        /// The generator creates a public SelectedDelimiter property that raises PropertyChanged.
        /// The code in this class assigns it through that property.
        /// </summary>
        [ObservableProperty]
        private string _selectedDelimiter;

        [ObservableProperty]
        private string _selectedLookBackWeeks;

        private List<Delimiters> _delimiters;
        /// <summary>
        /// A plain setter, so assigning a new list raises no PropertyChanged. The same applies to
        /// LookBackPeriodInWeeks and FolderNodeViewModels.
        /// </summary>
        public List<Delimiters> Delimiters
        {
            set => _delimiters = value;

            get
            {
                return _delimiters;
            }
        }

        private List<int> _lookBackPeriodInWeeks;
        public List<int> LookBackPeriodInWeeks
        {
            set => _lookBackPeriodInWeeks = value;

            get
            {
                return _lookBackPeriodInWeeks;
            }
        }

        private string _customDelimiterInput;
        public string CustomDelimiterInput
        {
            set
            {
                SetProperty(ref _customDelimiterInput, value);
            }
            get
            {
                return _customDelimiterInput;
            }
        }

        private List<FolderNode> _folderNodeViewModels;
        public List<FolderNode> FolderNodeViewModels
        {
            set => _folderNodeViewModels = value;

            get
            {
                return _folderNodeViewModels;
            }
        }

        private bool _isDropdownOpen;

        public bool IsDropdownOpen
        {
            set
            {
                SetProperty(ref _isDropdownOpen, value);
                // Closing the dropdown overwrites any item chosen from the list with the typed
                // text, even when that text is null. For example, typing ";" and closing sets
                // SelectedDelimiter to ";".
                if (!value) SelectedDelimiter = CustomDelimiterInput;
            }
            get
            {
                return _isDropdownOpen;
            }
        }
    }
}
