/*
 * Holds the look-back period shown in the order overview. Setting SelectedLookBackWeeks writes the
 * chosen number of weeks to the database at once through IDBService.
 * DBService.GetOrdersInLastWeeks reads LookBackPeriodInWeeks from this model.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using Microsoft.EntityFrameworkCore;
using WinMailPro.Contracts.Services;
using WinMailPro.Data.Entities.VelvelorGlobal;
using WinMailPro.Service;

namespace WinMailPro.Models
{
    public class AuftragsuebersichtModel : ObservableObject
    {
        private IDBService _dbService;
        private int _lookBackPeriodInWeeks;
        /// <summary>
        /// This is the value passed to the GetOrdersInLastWeeks procedure. Setting
        /// SelectedLookBackWeeks does not change it.
        /// </summary>
        public int LookBackPeriodInWeeks
        {
            set
            {
                SetProperty(ref _lookBackPeriodInWeeks, value);
            }
            get
            {
                return _lookBackPeriodInWeeks;
            }
        }
        private string _selectedLookBackWeeks;
        public string SelectedLookBackWeeks
        {
            set
            {
                SetProperty(ref _selectedLookBackWeeks, value);
                // Runs on every set, even when the value is unchanged. The value is stored and the
                // change is announced before parsing, so a non-numeric string (FormatException) or
                // null (ArgumentNullException) leaves the property changed without a database
                // write. "6" writes 6.
                SetCustomLookBackPeriodInDB(int.Parse(_selectedLookBackWeeks));
            }
            get => _selectedLookBackWeeks;
        }
        private string _autoInvoiceControllerText;
        public string AutoInvoiceControllerText
        {
            get { return _autoInvoiceControllerText; }
            set
            {
                SetProperty(ref _autoInvoiceControllerText, value);
            }
        }

        public AuftragsuebersichtModel (IDBService iDBService)
        {
            _dbService = iDBService;
        }

        /// <summary>
        /// Write user selected weeks to the database, this is the "custom" time period for "Autobestellung > Auftragsübersicht".
        /// </summary>
        /// <param name="weeks"></param>
        void SetCustomLookBackPeriodInDB(int weeks)
        {
            _dbService.SetLookBackPeriodInDb(weeks);
        }
    }
}
