/*
 * Builds the view models shown on the main page from state held by MailDetectionService and
 * SettingsService. GetAllDelimitersVMs turns the known delimiters into selectable entries and
 * marks those found in the selected list. GetFolderNodeViewModels builds one folder tree per
 * account root folder, then selects the nodes whose entry IDs are monitored and expands the nodes
 * that have a selected child. The constructor only stores the services injected into it.
 */
using System.Collections.Generic;
using System.Linq;
using Calvario.OutlookConnector.Contract;
using Microsoft.Extensions.Logging;
using Calvario.OutlookConnector.Contract.Models;
using WinMailPro.ViewModel;
using WinMailPro.Service;
using System.Windows.Controls;
using System.Windows;
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using WinMailPro.Data.Repositories.VelvelorGlobal;

namespace WinMailPro.Models;

public partial class MainPageModel
{

    private FirmenRepository _firmenRepository;
    // Der KernOLConnector hat alle OL Funktionen
    private IOutlookHandler _outlookHandler;

    private ILogger<MainPageModel> _iLogger;

    private MiscService _miscService;

    private WinMailPro.Contracts.Services.IDBService _iDBService;

    private SettingsService _settingsService;

    private WinMailPro.Service.MailDetectionService _mailDetectionService;


    public MainPageModel(IOutlookHandler iOutlookHandler, ILogger<MainPageModel> iLogger, SettingsService settingsService, MiscService miscService, WinMailPro.Contracts.Services.IDBService dbService, FirmenRepository firmenRepository, MailDetectionService mailDetectionService)
    {
        _outlookHandler = iOutlookHandler;
        _iLogger = iLogger;
        _settingsService = settingsService;
        _miscService = miscService;
        _iDBService = dbService;
        _firmenRepository = firmenRepository;
        _mailDetectionService = mailDetectionService;

    }



    /// <summary>
    /// Returns one view model per known delimiter. "Velvelor" gets a descriptive label, others show
    /// their raw value, and null becomes an empty string.
    /// </summary>
    public List<DelimiterViewModel> GetAllDelimitersVMs()
    {
        // Erstelle die initiale Liste der DelimiterViewModels
        List<DelimiterViewModel> delemeterVMs = _mailDetectionService.AllDelimiters.Select(x => new DelimiterViewModel
        {
            Delimiter = x,
            DisplayName = x, // Standardwert
        }).ToList();

        // Bearbeite die Liste direkt und ändere den DisplayName basierend auf Bedingungen
        for (int i = 0; i < delemeterVMs.Count; i++)
        {
            // Exact, case-sensitive comparison, so a differently cased value keeps its raw text as
            // the label.
            if (delemeterVMs[i].Delimiter == "Velvelor")
            {
                delemeterVMs[i].DisplayName = "Projekt (Standard Velvelor)";
            }
            else
            {
                // Anstatt x.DisplayName zu verwenden, nutze den Delimiter-Wert
                delemeterVMs[i].DisplayName = delemeterVMs[i].Delimiter ?? "";
            }
        }

        // The nested loops mark each view model whose Delimiter equals any selected entry. For
        // example, with known {"Velvelor", "-"} and selected {"-"}, only the second is marked.
        // Duplicates in the selected list only set IsSelected again.
        List<string> delimiters = _mailDetectionService.SelectedDelimiters;
        delemeterVMs.ForEach(x =>
        {
            delimiters.ForEach(delimiter =>
            {
                if (x.Delimiter == delimiter)
                {
                    x.IsSelected = true;
                }
            });
        });
        return delemeterVMs;
    }



    public List<FolderNodeViewModel> GetFolderNodeViewModels()
    {
        // Each root folder in MailDetectionService's current list becomes the root of one tree,
        // and the trees keep the list's order.
        List<Folder> accountFolders = _mailDetectionService.OLAccountRootFolders;
        List<FolderNodeViewModel> folderNodeViewModels = new List<FolderNodeViewModel>();

        foreach (var olFolder in accountFolders)
        {
            var folderNodeVM = GetFolderNodeViewModelTree(olFolder);
            folderNodeViewModels.Add(folderNodeVM);
        }

        // Ausgewählte Ordner entsprechend aktualisieren
        var (selectedFolderIds, exception) = _settingsService.GetMonitoredOLFolderIds();
        // If reading the monitored IDs fails, only the message is logged at critical level, and
        // the trees are returned with nothing selected or expanded.
        if (exception != null)
        {
            selectedFolderIds = new();
            
            _iLogger.LogCritical(exception.Message);
            return folderNodeViewModels;
        }
        foreach (var folderVM in folderNodeViewModels)
        {
            folderVM.SelectNodesByEntryIds(selectedFolderIds);
        }

        // Runs as a second pass after selection, since expansion here depends on which nodes have
        // been selected.
        foreach (var folderVM in folderNodeViewModels)
        {
            folderVM.ExpandNodeIfChildSelected();
        }

        return folderNodeViewModels;
    }

    /// <summary>
    /// Recursively copies a Folder and all of its SubFolders into a FolderNodeViewModel tree of the
    /// same shape, with children in the folder's order.
    /// </summary>
    private FolderNodeViewModel GetFolderNodeViewModelTree(Folder folder)
    {
        var folderNodeVM = FolderNodeViewModel.FromFolder(folder);

        foreach (var subFolder in folder.SubFolders)
        {
            folderNodeVM.FolderNodes.Add(GetFolderNodeViewModelTree(subFolder));
        }

        return folderNodeVM;
    }

}
