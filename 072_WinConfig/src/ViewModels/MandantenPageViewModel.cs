/*
 * Loads every XVelvelorGlobalSicht record from the repository when the view model is built and
 * handles switching a record's cloud sync flag. Each toggle stamps the edit time and saves the
 * record. When the flag is on, a sync run for that company follows. If the run fails, an error box
 * is shown and the flag is switched back off and saved again.
 */
using BauAppServices.Client.Contract;
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using WinConfig.Core.Contracts.Repositories;
using WinConfig.Core.Contracts.Services;
using WinConfig.Models;
using XVelvelorGlobalSicht = Common.VB.Data.Entities.XVelvelorGlobalSicht;

namespace WinConfig.ViewModels;

public partial class MandantenPageViewModel : ObservableObject
{
    private readonly IVelvelorXVelvelorGlobalSichtRepository _sichtenRepo;
    private readonly IAbgleichService _abgleichService;

    [ObservableProperty]
    private ObservableCollection<XVelvelorGlobalSicht> xVelvelorGlobalSichts = [];

    public MandantenPageViewModel(IVelvelorXVelvelorGlobalSichtRepository sichtenRepo, IAbgleichService abgleichService)
    {
        _abgleichService = abgleichService;
        _sichtenRepo = sichtenRepo;
        LoadData();
    }

    private void LoadData()
    {
        // The collection is replaced as a whole, so the generated property setter raises a change
        // notification for bindings.
        XVelvelorGlobalSichts = new ObservableCollection<XVelvelorGlobalSicht>(_sichtenRepo.GetList());
    }

    [RelayCommand]
    private async Task ToggleAbgleichCloud(XVelvelorGlobalSicht xVelvelorGlobalSicht)
    {
        // The timestamp is set before the branch so every save path stores it.
        xVelvelorGlobalSicht.BearbeitetWann = DateTime.Now;
        if (xVelvelorGlobalSicht.AbgleichCloud)
        {
            // The record is stored with the flag on before the sync runs. On failure it is stored
            // a second time with the flag cleared.
            _sichtenRepo.Update(xVelvelorGlobalSicht);
            var abgleichResult = await _abgleichService.RunAbgleich(xVelvelorGlobalSicht.FirmenNr, true, false, true, true);
            if (!abgleichResult.IsSuccess)
            {
                MessageBox.Show("Es ist ein Fehler im Abgleich aufgetreten. Bitte schalten Sie an allen Computern im Büro das PhotoAppSyncro aus. Sollte der Fehler danach noch auftauchen, wenden Sie sich bitte an den Support.",
                    "WinConfig - Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                // Reverting the flag keeps the stored record from claiming sync is active after a
                // failed run.
                xVelvelorGlobalSicht.AbgleichCloud = false;
                _sichtenRepo.Update(xVelvelorGlobalSicht);
            }
            else
                _sichtenRepo.Update(xVelvelorGlobalSicht);
        }
        else
        {
            _sichtenRepo.Update(xVelvelorGlobalSicht);
        }
    }
}
