// Stand-in for Hardcodet.NotifyIcon.Wpf (not the real library): the TaskbarIcon element a tray program declares in
// its resources. It puts no icon into the notification area (that is the Windows shell's); it carries its tool tip
// text, data context and context menu like any element. Only what the code uses.
using System;
using System.Windows;

[assembly: System.Windows.Markup.XmlnsDefinition("http://www.hardcodet.net/taskbar", "Hardcodet.Wpf.TaskbarNotification")]

namespace Hardcodet.Wpf.TaskbarNotification
{
    public class TaskbarIcon : FrameworkElement, IDisposable
    {
        public static readonly DependencyProperty ToolTipTextProperty =
            DependencyProperty.Register(nameof(ToolTipText), typeof(string), typeof(TaskbarIcon));

        public string ToolTipText
        {
            get => (string)GetValue(ToolTipTextProperty);
            set => SetValue(ToolTipTextProperty, value);
        }

        /// <summary>The popup shown when the icon is clicked.</summary>
        public UIElement TrayPopup { get; set; }

        public void Dispose() { }
    }
}
