/*
 * Initialize stores the frame and subscribes to Navigated. NavigateTo tells the old view model it
 * is left, stores the clear flag in the frame's Tag and navigates. OnNavigated then reads the
 * flag, gives an ICloseWindow view model its close action and passes the parameter to an
 * INavigationAware one.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;
using MailAnhangImport.Contracts.Services;
using MailAnhangImport.Contracts.ViewModels;

namespace MailAnhangImport.Services;

/// <summary>
/// Shows the pages in the shell's frame and tells their view models (INavigationAware, ICloseWindow).
/// </summary>
public class NavigationService(IPageService pageService) : INavigationService
{
    /// <summary>
    /// This is null until Initialize runs; both methods need it set.
    /// </summary>
    private Frame? _frame;

    public void Initialize(Frame shellFrame)
    {
        _frame = shellFrame;
        _frame.Navigated += OnNavigated;
    }

    public bool NavigateTo(string pageKey, object? parameter = null, bool clearNavigation = false)
    {
        if (_frame!.GetDataContext() is INavigationAware oldViewModel)
            oldViewModel.OnNavigatedFrom();
        // Tag carries the flag to OnNavigated, which runs when the frame raises Navigated.
        _frame.Tag = clearNavigation;
        return _frame.Navigate(pageService.GetPage(pageKey), parameter);
    }

    private void OnNavigated(object sender, NavigationEventArgs e)
    {
        // A null or false Tag keeps the history.
        if (_frame!.Tag is true)
            _frame.CleanNavigation();
        var dataContext = _frame.GetDataContext();
        if (dataContext is ICloseWindow closeWindow)
            closeWindow.CloseWindow = () => Window.GetWindow(_frame)?.Close();
        if (dataContext is INavigationAware navigationAware)
            navigationAware.OnNavigatedTo(e.ExtraData);
    }
}
