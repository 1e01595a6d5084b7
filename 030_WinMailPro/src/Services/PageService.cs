using System.Windows.Controls;
using Microsoft.Extensions.DependencyInjection;
using WinMailPro.Contracts.Services;

namespace WinMailPro.Services;

/// <summary>
/// Maps a page key, the full type name of a view model, to its page; the page comes from the
/// service provider, so it gets its view model from there too.
/// </summary>
public class PageService : IPageService
{
    private readonly Dictionary<string, Type> _pages = new();
    private readonly IServiceProvider _serviceProvider;

    public PageService(IServiceProvider serviceProvider)
    {
        _serviceProvider = serviceProvider;
        Configure<MainPageViewModel, MainPage>();
    }

    public Type GetPageType(string key)
    {
        if (!_pages.TryGetValue(key, out var pageType))
        {
            throw new ArgumentException($"Page not found: {key}. Did you forget to call PageService.Configure?");
        }
        return pageType;
    }

    public Page GetPage(string key)
        => _serviceProvider.GetRequiredService(GetPageType(key)) as Page;

    private void Configure<VM, V>()
        where VM : class
        where V : Page
    {
        _pages.Add(typeof(VM).FullName, typeof(V));
    }
}
