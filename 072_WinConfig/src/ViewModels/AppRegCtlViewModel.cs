/*
 * Loads the selected employee's registration data and devices into two bindable collections, with
 * one admin-service call for each.
 */
using System.Collections.ObjectModel;
using Calvario.AdminServiceClient.Contract;
using CommunityToolkit.Mvvm.ComponentModel;

namespace WinConfig.ViewModels;

/// <summary>Registration data and devices of one employee, from the admin service.</summary>
public partial class AppRegCtlViewModel(IAdminServiceClient administrationService) : ObservableObject
{
    [ObservableProperty]
    private ObservableCollection<Registrierungsdaten> registrierungsdatens = [];

    [ObservableProperty]
    private ObservableCollection<MitarbeiterGeraet> mitarbeitergeraete = [];

    public async Task Laden(string? mitarbeiterGuid)
    {
        // Clearing first means a missing GUID or a failed call shows empty lists, not the previous
        // employee's data.
        Registrierungsdatens = [];
        Mitarbeitergeraete = [];
        if (string.IsNullOrEmpty(mitarbeiterGuid))
            return;
        var registrierungsdaten = await administrationService.GetListRegistrierungsdatenByMitarbeiterGuidAsync(mitarbeiterGuid);
        if (registrierungsdaten.IsSuccess && registrierungsdaten.Value != null)
            Registrierungsdatens = new ObservableCollection<Registrierungsdaten>(registrierungsdaten.Value);
        var geraete = await administrationService.GetDevicesByUserAsync(mitarbeiterGuid);
        if (geraete.IsSuccess && geraete.Value != null)
            Mitarbeitergeraete = new ObservableCollection<MitarbeiterGeraet>(geraete.Value);
    }
}
