using Calvario.AdminServiceClient.Contract;
using WinConfig.Contracts.Services;
using WinConfig.Core.Contracts.Repositories;

namespace WinConfig.Services;

/// <summary>The customer comes from the installation's transmission record (Velvelor_Transmit: Kunde, GUID); staff
/// may switch to another customer, whose GUID the admin service gives. Staff mode is off until toggled.</summary>
public class CustomerService(IVelvelorTransmitRepository transmitRepository, IAdminServiceClient adminServiceClient) : ICustomerService
{
    private string? _kundeNr;
    private string? _kundeGuid;
    private bool _godMode;
    private int _eggCounter;

    public string GetKundeNr()
    {
        if (_kundeNr == null)
            LoadTransmit();
        return _kundeNr ?? "";
    }

    public string GetKundeGUID()
    {
        if (_kundeGuid == null)
            LoadTransmit();
        return _kundeGuid ?? "";
    }

    private void LoadTransmit()
    {
        var transmit = transmitRepository.Get();
        _kundeNr = transmit?.Kunde;
        _kundeGuid = transmit?.GUID;
    }

    public void SetKundeNr(string kundeNr)
    {
        // run on the thread pool: waiting on the UI thread for a call that continues there would never end
        var kunde = Task.Run(() => adminServiceClient.GetKundeByKundeNrAsync(kundeNr)).GetAwaiter().GetResult();
        if (!kunde.IsSuccess || kunde.Value?.CalvarioKunde == null)
            return;
        _kundeNr = kundeNr;
        _kundeGuid = kunde.Value.CalvarioKunde.CalvarioKundeGuid;
    }

    public bool isCodexEmployee() => _godMode;

    public void ToggleGodMode() => _godMode = !_godMode;

    // Counted only: nothing in the program tells what the clicks unlock, so they unlock nothing.
    public void RaiseEggCounter() => _eggCounter++;
}
