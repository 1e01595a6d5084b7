/*
 * Holds the device shown in the detail view and deletes it through the admin service.
 * SelectedMobilGeraetAvailable follows whether the device has a GUID. GodMode is read from the
 * customer service once, at construction, and is not updated after a later toggle.
 */
using System.Windows;

using Ardalis.Result;

using Calvario.AdminServiceClient.Contract;

using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;

using WinConfig.Contracts.Services;

namespace WinConfig.ViewModels;

public partial class GeraeteSetViewModel : ObservableObject
{
    private readonly IAdminServiceClient         _administrationService;
    private readonly ICustomerService            _customerService;

    [ObservableProperty]
    private MobilGeraet _selectedMobilGeraet = new MobilGeraet();

    [ObservableProperty]
    private bool _selectedMobilGeraetAvailable;

    [ObservableProperty]
    private bool _loading;

    [ObservableProperty]
    private bool _godMode;


    public GeraeteSetViewModel(IAdminServiceClient administrationService, ICustomerService customerService)
    {
        _administrationService = administrationService;
        _customerService = customerService;

        GodMode = _customerService.isCodexEmployee();
    }

    /// <summary>
    /// Generates DeleteDeviceCommand. The success message reads Bezeichnung before the selection is
    /// replaced, so it names the deleted device.
    /// </summary>
    [RelayCommand]
    private async void DeleteDevice()
    {
        Result<GeraeteResult> deviceDeleteResponse = await _administrationService.DeleteDeviceByIDAsync(SelectedMobilGeraet.MobilGeraetGuid);

        if (deviceDeleteResponse.IsSuccess)
        {
            MessageBox.Show("Gerät " + SelectedMobilGeraet.Bezeichnung + " erfolgreich gelöscht.");
            // The fresh device has no GUID, which disables the detail actions through
            // OnSelectedMobilGeraetChanged and prompts the page view model to reload the list.
            SelectedMobilGeraet = new MobilGeraet();
        }
        else
        {
            System.Windows.MessageBox.Show(string.Join(" ", deviceDeleteResponse.Errors));
        }
    }

    partial void OnSelectedMobilGeraetChanged(MobilGeraet oldValue, MobilGeraet newValue)
    {
        // A null GUID means no stored device is selected, for example the initial empty object or
        // the one set after deletion.
        if(newValue.MobilGeraetGuid == null)
        {
            SelectedMobilGeraetAvailable = false;
            return;
        }

        SelectedMobilGeraetAvailable = true;
    }

}
