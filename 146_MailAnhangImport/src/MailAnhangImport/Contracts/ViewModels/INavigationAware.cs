namespace MailAnhangImport.Contracts.ViewModels;

/// <summary>
/// A page's view model that the navigation service tells when its page is shown and left.
/// </summary>
public interface INavigationAware
{
    void OnNavigatedTo(object? parameter);

    void OnNavigatedFrom();
}
