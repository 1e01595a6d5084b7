/*
 * The shell window as navigation sees it: its page frame, show and close.
 */
using System.Windows.Controls;

namespace WinConfig.Contracts.Views;

public interface IShellWindow
{
    Frame GetNavigationFrame();

    void ShowWindow();

    void CloseWindow();
}
