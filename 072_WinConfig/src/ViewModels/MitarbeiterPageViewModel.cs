/*
 * Connects the employee list to the registration panel: while the page is shown, a change of the
 * selected employee reloads the panel for that employee.
 */
using System.ComponentModel;
using CommunityToolkit.Mvvm.ComponentModel;
using WinConfig.Contracts.ViewModels;

namespace WinConfig.ViewModels;

/// <summary>The employees page: the employee list (MitarbeiterCtl) and the registration data and devices of the
/// selected employee (AppRegCtl).</summary>
public class MitarbeiterPageViewModel(MitarbeiterCtlViewModel mitarbeiterCtlViewModel, AppRegCtlViewModel appRegCtlViewModel)
    : ObservableObject, INavigationAware
{
    public MitarbeiterCtlViewModel MitarbeiterCtlVM { get; } = mitarbeiterCtlViewModel;
    public AppRegCtlViewModel AppRegCtlVM { get; } = appRegCtlViewModel;

    public void OnNavigatedTo(object parameter)
    {
        // Paired with the removal in OnNavigatedFrom, so a page that has been left no longer
        // reloads the panel.
        MitarbeiterCtlVM.PropertyChanged += OnMitarbeiterCtlVMPropertyChanged;
        MitarbeiterCtlVM.MitarbeiterLaden(MitarbeiterCtlVM.KundeNr);
    }

    public void OnNavigatedFrom() => MitarbeiterCtlVM.PropertyChanged -= OnMitarbeiterCtlVMPropertyChanged;

    private async void OnMitarbeiterCtlVMPropertyChanged(object? sender, PropertyChangedEventArgs e)
    {
        // A cleared selection passes a null GUID, which Laden answers with empty lists.
        if (e.PropertyName == nameof(MitarbeiterCtlViewModel.SelektierterMitarbeiter))
            await AppRegCtlVM.Laden(MitarbeiterCtlVM.SelektierterMitarbeiter?.Mitarbeiter.MitarbeiterGUID);
    }
}
