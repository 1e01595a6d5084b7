/*
 * Coordinates the device list and the device detail view models while the page is shown. One
 * handler listens to both, so a list selection pushes the device into the detail model, and a
 * detail device with no GUID triggers a list reload.
 */
using System.ComponentModel;

using CommunityToolkit.Mvvm.ComponentModel;

using WinConfig.Contracts.ViewModels;

namespace WinConfig.ViewModels;

public partial class GeraetePageViewModel : ObservableObject, INavigationAware
{
    public GeraeteCtlViewModel GeraeteCtlVM { get; }
    public GeraeteSetViewModel GeraeteSetVM { get; }

    public GeraetePageViewModel(GeraeteCtlViewModel geraeteCtlViewModel, GeraeteSetViewModel geraeteSetViewModel)
    {
        GeraeteCtlVM = geraeteCtlViewModel;
        GeraeteSetVM = geraeteSetViewModel;
    }

    public async void OnNavigatedTo(object parameter)
    {
        // The list subscription is made before loading. The detail model is subscribed only after
        // the load finishes, so its changes during the load are not handled.
        GeraeteCtlVM.PropertyChanged += OnMitarbeiterCtlVMPropertyChanged;
        await GeraeteCtlVM.GeraeteLaden();
        GeraeteSetVM.PropertyChanged += OnMitarbeiterCtlVMPropertyChanged;
    }

    

    /// <summary>
    /// Removes both subscriptions so the child view models stop calling this page after navigation
    /// away.
    /// </summary>
    public void OnNavigatedFrom()
    {
        GeraeteCtlVM.PropertyChanged -= OnMitarbeiterCtlVMPropertyChanged;
        GeraeteSetVM.PropertyChanged -= OnMitarbeiterCtlVMPropertyChanged;
    }

    private async void OnMitarbeiterCtlVMPropertyChanged(object sender, PropertyChangedEventArgs e)
    {

        switch (e.PropertyName)
        {
            case "SelectedGeraetExt":
                
                // Clearing the list selection leaves the detail view on its last device.
                if (GeraeteCtlVM.SelectedGeraetExt == null) break;

                GeraeteSetVM.SelectedMobilGeraet = GeraeteCtlVM.SelectedGeraetExt.MobilGeraet;

                break;
            case "SelectedMobilGeraet":
                
                // A device with a null GUID is what DeleteDevice sets after a successful delete,
                // so the list reloads without the deleted device.
                if (GeraeteSetVM.SelectedMobilGeraet.MobilGeraetGuid == null)
                {
                    await GeraeteCtlVM.GeraeteLaden();
                    
                }
                
                break;
        }

    }

}
