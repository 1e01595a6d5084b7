/*
 * PageService maps a view model's full type name to its page type and resolves the page from the
 * service provider; NavigationService shows that page in the shell frame. Initialize must run
 * first, and until then NavigateTo does nothing. The view model being left is told before
 * navigation starts, and the one shown is told from the frame's Navigated event, which also
 * carries the parameter.
 */
using System.Windows.Controls;
using System.Windows.Navigation;
using Microsoft.Extensions.DependencyInjection;
using WinConfig.Contracts.Services;
using WinConfig.Contracts.ViewModels;
using WinConfig.ViewModels;
using WinConfig.Views;

namespace WinConfig.Services;

/// <summary>The pages of the shell, keyed by the full name of their view model.</summary>
public class PageService(IServiceProvider serviceProvider) : IPageService
{
    private readonly Dictionary<string, Type> _pages = new()
    {
        [typeof(MitarbeiterPageViewModel).FullName!] = typeof(MitarbeiterPage),
        [typeof(LizenzPageViewModel).FullName!] = typeof(LizenzPage),
        [typeof(GeraetePageViewModel).FullName!] = typeof(GeraetePage),
        [typeof(MandantenPageViewModel).FullName!] = typeof(MandantenPage),
        [typeof(VelvelorPageViewModel).FullName!] = typeof(VelvelorPage),
        [typeof(OPPageViewModel).FullName!] = typeof(OPPage),
        [typeof(WinPlanerPageViewModel).FullName!] = typeof(WinPlanerPage),
        [typeof(WinBZPPageViewModel).FullName!] = typeof(WinBZPPage),
        [typeof(ListDetailsViewModel).FullName!] = typeof(ListDetailsPage),
        [typeof(CodexImpersonationPageViewModel).FullName!] = typeof(CodexImpersonationPage),
        [typeof(CodexErrorLogPageViewModel).FullName!] = typeof(CodexErrorLogPage),
    };

    /// <summary>
    /// An unknown key throws ArgumentException, and because NavigateTo calls this first, it throws
    /// before the frame check too.
    /// </summary>
    public Type GetPageType(string key) =>
        _pages.TryGetValue(key, out var pageType) ? pageType : throw new ArgumentException($"Seite nicht gefunden: {key}.");

    public Page GetPage(string key) => (Page)serviceProvider.GetRequiredService(GetPageType(key));
}

/// <summary>Shows the pages in the shell's frame and tells their view models (INavigationAware).</summary>
public class NavigationService(IPageService pageService) : INavigationService
{
    private Frame? _frame;

    public void Initialize(Frame shellFrame)
    {
        _frame = shellFrame;
        // OnNavigated stays attached until UnsubscribeNavigation is called.
        _frame.Navigated += OnNavigated;
    }

    public void UnsubscribeNavigation()
    {
        if (_frame != null)
            _frame.Navigated -= OnNavigated;
        _frame = null;
    }

    public bool NavigateTo(string pageKey, object? parameter = null)
    {
        var pageType = pageService.GetPageType(pageKey);
        // Returns false when not initialized or when a page of the same type is already shown, so
        // picking the current menu entry again does not reload it.
        if (_frame == null || _frame.Content?.GetType() == pageType)
            return false;
        if (_frame.GetDataContext() is INavigationAware left)
            left.OnNavigatedFrom();
        return _frame.Navigate(pageService.GetPage(pageKey), parameter);
    }

    private void OnNavigated(object sender, NavigationEventArgs e)
    {
        var frame = (Frame)sender;
        frame.CleanNavigation();
        // The parameter passed to Frame.Navigate arrives here as ExtraData.
        if (frame.GetDataContext() is INavigationAware shown)
            shown.OnNavigatedTo(e.ExtraData);
    }
}
