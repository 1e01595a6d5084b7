namespace WinMailPro.Contracts.Services;

/// <summary>
/// The service App registers for OutlookService; OutlookService holds no members yet.
/// </summary>
public interface IOutlookService
{
}
