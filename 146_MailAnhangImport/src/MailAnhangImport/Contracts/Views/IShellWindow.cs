/*
 * The shell window: its navigation frame, and showing and closing it.
 */
using System.Windows.Controls;

namespace MailAnhangImport.Contracts.Views;

public interface IShellWindow
{
    Frame GetNavigationFrame();

    void ShowWindow();

    void CloseWindow();
}
