/*
 * Code-behind for a user control that loads its XAML and passes control interactions on to
 * listeners through ControlEvent, fed by RaiseControlEventBehavior's handlers calling
 * RaiseControlEvent.
 */
namespace Calvario.Velvelor.UI.Views
{
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using Contract.Events;


    /// <summary>
    /// Interaktionslogik für FirmDatView.xaml
    /// </summary>
    public partial class FirmDatView : UserControl, Contract.IFirmDatView, Contract.IRaisesControlEvent
    {
        public FirmDatView()
        {
            InitializeComponent();
        }

        public event EventHandler<ControlEventEventArgs> ControlEvent;

        public void RaiseControlEvent(string controlName, string controlType, string eventType, object eventData)
        {
            // The null-conditional call turns raising into a no-op while nobody has subscribed.
            ControlEvent?.Invoke(this, new ControlEventEventArgs(controlName, controlType, eventType, eventData));
        }
    }
}
