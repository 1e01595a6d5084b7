/*
 * Loads every error log from the admin service, newest first, and keeps a filtered view for the
 * page. The full list stays in _errorlogs, and FilteredErrorlogs is either that same collection or
 * a fresh filtered copy rebuilt whenever the filter text changes.
 */
using System.Collections.ObjectModel;

using Calvario.AdminServiceClient.Contract;

using CommunityToolkit.Mvvm.ComponentModel;

using Syncfusion.Data.Extensions;

namespace WinConfig.ViewModels;

public partial class CodexErrorLogPageViewModel : ObservableObject
{
    private readonly IAdminServiceClient         _adminServiceClient;
    private          ObservableCollection<Errorlog> _errorlogs;
    [ObservableProperty]
    private          ObservableCollection<Errorlog> _filteredErrorlogs;
    [ObservableProperty]
    private          bool                        _loadingErrorlogs;
    [ObservableProperty]
    private          string                      _errorlogFilterText = string.Empty;

    public CodexErrorLogPageViewModel(IAdminServiceClient AdminServiceClient)
    {
        _adminServiceClient = AdminServiceClient;

        LoadData();
    }


    public async void LoadData()
    {
        LoadingErrorlogs = true;

        var errorLogsResult = await this._adminServiceClient.GetAllErrorLogsAsync();

        if (errorLogsResult.IsSuccess)
        {
            // Both fields point at one collection, so an empty filter can show the full list again
            // without another service call; on failure both keep their earlier value.
            _errorlogs = FilteredErrorlogs = new ObservableCollection<Errorlog>(errorLogsResult.Value.OrderByDescending(log => log.GemeldetAm));

        }

        LoadingErrorlogs = false;
    }

    /// <summary>
    /// Each token must appear, compared in upper case, in the text joined from the three fields, so
    /// tokens act as an AND. For "abc, x" the split gives "abc", "" and "x"; the empty token
    /// matches every entry and filters nothing.
    /// </summary>
    private ObservableCollection<Errorlog> FilterErrorlogs(string filterText)
    {
        // Falls back to an empty sequence if filtering runs before LoadData has stored a list.
        IEnumerable<Errorlog> data = _errorlogs ?? Enumerable.Empty<Errorlog>();


        foreach (string filter in filterText.Split(new[] { ' ', ',' }))
        {
            data = data.Where(e => string.Join(e.KundenNr, e.GerateArt, e.Meldungen).ToUpper().Contains(filter.ToUpper()));
        }

        return data.ToObservableCollection();
    }

    partial void OnErrorlogFilterTextChanged(string oldValue, string newValue)
    {
        // Whitespace-only text counts as no filter and restores the unfiltered list.
        if (string.IsNullOrWhiteSpace(newValue))
        {
            FilteredErrorlogs = _errorlogs;
            return;
        }

        FilteredErrorlogs = FilterErrorlogs(newValue);
    }
}
