using System.Windows.Controls;

namespace WinConfig.Contracts.Services;

public interface IPageService
{
    Type GetPageType(string key);

    Page GetPage(string key);
}

public interface INavigationService
{
    void Initialize(Frame shellFrame);

    /// <summary>Shows the page of the view model type named by pageKey; false when it is shown already.</summary>
    bool NavigateTo(string pageKey, object? parameter = null);

    void UnsubscribeNavigation();
}
