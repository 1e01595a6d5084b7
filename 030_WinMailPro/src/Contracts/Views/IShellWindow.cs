/*
 * Contract for the main window: it exposes its navigation Frame, shows itself, closes itself and
 * handles its Closing event.
 */
using System.ComponentModel;
using System.Windows.Controls;

namespace WinMailPro.Contracts.Views;

public interface IShellWindow
{
    Frame GetNavigationFrame();

    void ShowWindow();

    void CloseWindow();

    void OnWindowClosing(object sender, CancelEventArgs e);
}
