using System.Windows.Controls;

namespace MailAnhangImport.Contracts.Services;

/// <summary>
/// Pages by key (the full name of their view model).
/// </summary>
public interface IPageService
{
    Type GetPageType(string key);

    Page GetPage(string key);
}
