using System.Windows.Controls;

namespace MailAnhangImport.Contracts.Services;

/// <summary>
/// Navigates the shell's frame to the pages of IPageService.
/// </summary>
public interface INavigationService
{
    void Initialize(Frame shellFrame);

    bool NavigateTo(string pageKey, object? parameter = null, bool clearNavigation = false);
}
