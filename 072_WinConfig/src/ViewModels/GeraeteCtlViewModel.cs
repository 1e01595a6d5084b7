/*
 * Builds the device list for the current customer by joining each device with its employee
 * assignment and that employee's record. It makes one service call for the customer's devices,
 * then up to two sequential calls per device, and adds rows to GeraetExts as they resolve.
 * SelectedGeraetExt is watched by the page view model to drive the detail view.
 */
using System.Collections.ObjectModel;
using System.Windows;

using Calvario.AdminServiceClient.Contract;

using CommunityToolkit.Mvvm.ComponentModel;

using WinConfig.Contracts.Services;
using WinConfig.Models;

namespace WinConfig.ViewModels;

public partial class GeraeteCtlViewModel : ObservableObject
{
    private readonly IAdminServiceClient         _administrationService;
    private readonly ICustomerService            _customerService;
    [ObservableProperty]
    private          GeraetExt                   _selectedGeraetExt;
    [ObservableProperty]
    private          ObservableCollection<GeraetExt> _geraetExts = new ObservableCollection<GeraetExt>();

    public ObservableCollection<MitarbeiterFirma>  Mitarbeiter { get; } = new ObservableCollection<MitarbeiterFirma>();

    public GeraeteCtlViewModel(IAdminServiceClient administrationService, ICustomerService customerService)
    {
        this._administrationService = administrationService;
        this._customerService = customerService;
    }

    /// <summary>
    /// Clearing first means repeated calls replace the list instead of appending to it.
    /// </summary>
    public async Task GeraeteLaden()
    {
        GeraetExts.Clear();

        // The customer GUID is read from the service on each call, so a customer switch takes
        // effect on the next load.
        string KundenGUID = this._customerService.GetKundeGUID();

        var GeraeteResult = await this._administrationService.GetDevicesByCustomerAsync(KundenGUID);

        if (GeraeteResult.IsSuccess)
        {
            foreach (var geraet in GeraeteResult.Value)
            {
                // The device's MobilGeraetGuid is the key passed to this lookup.
                var MitarbeiterGeraeteResult = await this._administrationService.GetDeviceByUserIDAsync(geraet.MobilGeraetGuid);

                if(MitarbeiterGeraeteResult.IsSuccess)
                {
                    MitarbeiterGeraet mitarbeiterGeraet = MitarbeiterGeraeteResult.Value;
                    var MitarbeiterResult = await this._administrationService.GetUserByIDAsync(mitarbeiterGeraet.MitarbeiterGuid);
                    // If the assignment exists but the employee lookup fails, the device is left
                    // out of the list entirely.
                    if (MitarbeiterResult.IsSuccess)
                    {
                        GeraetExt geraetExt = new GeraetExt(geraet, mitarbeiterGeraet, MitarbeiterResult.Value);
                        GeraetExts.Add(geraetExt);
                    }
                }
                else
                {
                    // With no assignment found, the device is still listed, paired with empty
                    // placeholder objects.
                    var mitarbeiterGeraet = new MitarbeiterGeraet();
                    var mitarbeiterLogin = new MitarbeiterLogin();
                    GeraetExt geraetExt = new GeraetExt(geraet, mitarbeiterGeraet, mitarbeiterLogin);
                    GeraetExts.Add(geraetExt);
                }
                
            }
        }
        else
        {
            MessageBox.Show(string.Join(" ", GeraeteResult.Errors));
        }

    }

}
