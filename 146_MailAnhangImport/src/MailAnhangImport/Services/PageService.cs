using System.Windows.Controls;
using MailAnhangImport.Contracts.Services;
using MailAnhangImport.ViewModels;
using MailAnhangImport.Views;
using Microsoft.Extensions.DependencyInjection;

namespace MailAnhangImport.Services;

/// <summary>
/// Pages by the full name of their view model; the page comes from the container.
/// </summary>
public class PageService(IServiceProvider serviceProvider) : IPageService
{
    private readonly Dictionary<string, Type> _pages = new() { [typeof(MainViewModel).FullName!] = typeof(MainPage) };

    public Type GetPageType(string key) =>
        _pages.TryGetValue(key, out var pageType) ? pageType : throw new ArgumentException($"Die Seite {key} ist nicht bekannt.");

    public Page GetPage(string key) => (Page)serviceProvider.GetRequiredService(GetPageType(key));
}
