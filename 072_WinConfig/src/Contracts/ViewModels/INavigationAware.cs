namespace WinConfig.Contracts.ViewModels;

/// <summary>A page's view model that is told when its page is shown and left.</summary>
public interface INavigationAware
{
    void OnNavigatedTo(object parameter);

    void OnNavigatedFrom();
}
