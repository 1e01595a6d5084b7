/*
 * Ways the process can present itself: an open window, tray icon states, or no UI at all.
 */
namespace WinMailPro
{
    public enum ProcessWindowState
    {
        OpenWindow,
        TrayIcon,
        TrayIconMinimizedOrHidden,
        NoUIBackgroundProcess
    }
}
