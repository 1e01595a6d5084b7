/*
 * Contract for view models that are notified when navigation enters their page with a parameter or
 * leaves it.
 */
namespace WinMailPro.Contracts.ViewModels;

public interface INavigationAware
{
    void OnNavigatedTo(object parameter);

    void OnNavigatedFrom();
}
