/*
 * NavigateTo resolves a key to a page through IPageService, stores the clearNavigation flag in the
 * frame's Tag and, once Navigate succeeds, calls OnNavigatedFrom on the old data context. The
 * frame's Navigated event then runs OnNavigated, which reads that Tag, hands the navigation
 * parameter to OnNavigatedTo and raises Navigated. The other public methods and CanGoBack read the
 * frame, so Initialize must come first.
 */
using System.Windows.Controls;
using System.Windows.Navigation;
using WinMailPro.Contracts.Services;
using WinMailPro.Contracts.ViewModels;
using WinMailPro.Helpers;

namespace WinMailPro.Services;

/// <summary>
/// Navigates the shell frame to the page of a view model key and tells view models that
/// implement INavigationAware when they are shown or left.
/// </summary>
public class NavigationService : INavigationService
{
    private readonly IPageService _pageService;
    private Frame _frame;
    /// <summary>
    /// Parameter of the last successful NavigateTo; it lets the page already shown be entered again
    /// with a different parameter.
    /// </summary>
    private object _lastParameterUsed;

    public event EventHandler<string> Navigated;

    public bool CanGoBack => _frame.CanGoBack;

    public NavigationService(IPageService pageService)
    {
        _pageService = pageService;
    }

    public void Initialize(Frame shellFrame)
    {
        // Repeated calls keep the first frame, so OnNavigated is attached only once.
        if (_frame == null)
        {
            _frame = shellFrame;
            _frame.Navigated += OnNavigated;
        }
    }

    public void UnsubscribeNavigation()
    {
        _frame.Navigated -= OnNavigated;
        _frame = null;
    }

    public void GoBack()
    {
        if (_frame.CanGoBack)
        {
            var vmBeforeNavigation = _frame.GetDataContext();
            _frame.GoBack();
            if (vmBeforeNavigation is INavigationAware navigationAware)
            {
                navigationAware.OnNavigatedFrom();
            }
        }
    }

    public bool NavigateTo(string pageKey, object parameter = null, bool clearNavigation = false)
    {
        var pageType = _pageService.GetPageType(pageKey);

        // Example: with MainPage shown after parameter 5, asking again with 5 or with null returns
        // false, while 6 navigates.
        if (_frame.Content?.GetType() != pageType || (parameter != null && !parameter.Equals(_lastParameterUsed)))
        {
            _frame.Tag = clearNavigation;
            var vmBeforeNavigation = _frame.GetDataContext();
            var navigated = _frame.Navigate(_pageService.GetPage(pageKey), parameter);
            if (navigated)
            {
                _lastParameterUsed = parameter;
                if (vmBeforeNavigation is INavigationAware navigationAware)
                {
                    navigationAware.OnNavigatedFrom();
                }
            }
            return navigated;
        }
        return false;
    }

    public void CleanNavigation()
        => _frame.CleanNavigation();

    private void OnNavigated(object sender, NavigationEventArgs e)
    {
        if (sender is Frame frame)
        {
            // The flag NavigateTo wrote just before Navigate.
            bool clearNavigation = (bool)frame.Tag;
            if (clearNavigation)
            {
                frame.CleanNavigation();
            }

            var dataContext = frame.GetDataContext();
            if (dataContext is INavigationAware navigationAware)
            {
                navigationAware.OnNavigatedTo(e.ExtraData);
            }

            // The full type name has the same form as the keys PageService uses.
            Navigated?.Invoke(sender, dataContext.GetType().FullName);
        }
    }
}
