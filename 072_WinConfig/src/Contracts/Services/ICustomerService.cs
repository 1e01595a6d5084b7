namespace WinConfig.Contracts.Services;

/// <summary>The customer (Codex customer number and GUID) that WinConfig works for, and the staff mode.</summary>
public interface ICustomerService
{
    string GetKundeNr();

    string GetKundeGUID();

    /// <summary>Staff only: work for another customer.</summary>
    void SetKundeNr(string kundeNr);

    bool isCodexEmployee();

    void ToggleGodMode();

    void RaiseEggCounter();
}
