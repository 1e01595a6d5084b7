/*
 * Creates and owns a Windows Forms notification-area icon for the WPF app. Initialize builds the
 * icon with a context menu whose Show and Exit items call the actions passed in, and a click on
 * the icon also calls the show action. Dispose releases the icon. The image is loaded from an
 * application resource; if that resource is missing or loading it throws, the generic application
 * icon is used instead.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using WinMailPro.Contracts;
using Application = System.Windows.Application;

namespace WinMailPro.Service;

public class TrayIconService
{
    private NotifyIcon _notifyIcon;

    public void Initialize(Action showAction, Action exitAction)
    {
        _notifyIcon = new NotifyIcon
        {
            Icon = GetIcon(),
            Visible = true,
            Text = "WinMailPro"
        };

        // Context-Menü hinzufügen
        var contextMenu = new ContextMenuStrip();
        contextMenu.Items.Add("Show", null, (s, e) => showAction.Invoke());
        contextMenu.Items.Add("Exit", null, (s, e) => exitAction.Invoke());
        _notifyIcon.ContextMenuStrip = contextMenu;

        // Klick auf Tray-Icon
        _notifyIcon.Click += (s, e) =>
        {
            showAction.Invoke();
        };
    }

    /// <summary>
    /// Before Initialize has run, _notifyIcon is null and this call does nothing.
    /// </summary>
    public void Dispose()
    {
        _notifyIcon?.Dispose();
    }

    private Icon GetIcon()
    {
        try
        {
            // Versuche das WPF-Icon zu laden
            var iconUri = new Uri("pack://application:,,,/Sourcen/WinMailPro_Icon_red_noMargines.ico", UriKind.Absolute);
            var resourceInfo = Application.GetResourceStream(iconUri);
            if (resourceInfo != null)
            {
                return new Icon(resourceInfo.Stream);
            }
            
            // Fallback auf Standard-Icon
            return SystemIcons.Application;
        }
        catch (Exception)
        {
            // Fallback auf Standard-Icon bei Fehlern
            return SystemIcons.Application;
        }
    }
}
