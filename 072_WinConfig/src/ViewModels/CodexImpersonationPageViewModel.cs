/*
 * Lets an insider pick which customer the app acts for and switch between insider and customer
 * mode. The selected customer's number is written to ICustomerService whenever the selection
 * changes, and the mode text is recomputed from the service after each toggle.
 */
using System.Collections.ObjectModel;
using System.Windows;

using Calvario.AdminServiceClient.Contract;

using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;

using WinConfig.Contracts.Services;
using CodexKunde = Calvario.AdminServiceClient.Contract.CalvarioKunde;

namespace WinConfig.ViewModels;

public partial class CodexImpersonationPageViewModel : ObservableObject
{
    private readonly ICustomerService            _customerService;
    private readonly IAdminServiceClient         _AdminServiceClient;
    [ObservableProperty]
    private          ObservableCollection<CodexKunde> _codexKundeList = new ObservableCollection<CodexKunde>();
    [ObservableProperty]
    private          CodexKunde                  _selectedCodexKunde = new CodexKunde();
    [ObservableProperty]
    private          string                      _godModeText = "Sie sind Codex-Insider!";


    public CodexImpersonationPageViewModel(ICustomerService customerService, IAdminServiceClient AdminServiceClient)
    {
        _customerService = customerService;
        _AdminServiceClient = AdminServiceClient;
        // Replaces the field's initial text, so the shown text matches the service's actual mode
        // from the start.
        WriteGodModeText();
    }

    public async void LoadCustomerData()
    {
        var KundenData = await _AdminServiceClient.GetAlleKundeAsync();

        if (!KundenData.IsSuccess)
        {
            MessageBox.Show(string.Join(Environment.NewLine, KundenData.Errors), "Fehler");
            return;
        }

        // The loop changes these customer objects in place before they are wrapped in the new
        // list.
        List<CodexKunde> kundenList = KundenData.Value.CalvarioKundes;
        string           mandatNr   = _customerService.GetKundeNr();

        foreach (CodexKunde kunde in kundenList)
        {
            // Appends the number to the display name, so "Muster" with number 42 becomes "Muster
            // (42)".
            kunde.KundenName = kunde.KundenName + " (" + kunde.KundenNr + ")";
            // The customer matching the service's current number is preselected. If several match,
            // the last one wins. If none match, the earlier selection stays.
            if (mandatNr == kunde.KundenNr)
            {
                // Setting this triggers OnSelectedCodexKundeChanged, which writes the same number
                // back to the service.
                SelectedCodexKunde = kunde;
            }
        }

        CodexKundeList = new ObservableCollection<CodexKunde>(kundenList);
    }

    /// <summary>
    /// Generates ToggleGodModeCommand for the view; the text is refreshed after the toggle so it
    /// shows the new state.
    /// </summary>
    [RelayCommand]
    private void ToggleGodMode()
    {
        _customerService.ToggleGodMode();
        WriteGodModeText();
    }

    private void WriteGodModeText()
    {
        if (_customerService.isCodexEmployee() == true)
        {
            GodModeText = $"Sie sind Codex-Insider!";
            return;
        }

        GodModeText = $"Sie sind ein Kunde!";
    }

    partial void OnSelectedCodexKundeChanged(CodexKunde oldValue, CodexKunde newValue)
    {
        // This pattern test is false for null, so clearing the selection leaves the service's
        // customer number unchanged.
        if (newValue is CodexKunde)
        {
            _customerService.SetKundeNr(newValue.KundenNr);
        }
    }
}
