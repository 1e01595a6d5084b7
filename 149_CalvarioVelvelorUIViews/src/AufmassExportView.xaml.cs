/*
 * Code-behind for a user control that loads its XAML and passes control interactions on to
 * listeners through ControlEvent, fed by RaiseControlEventBehavior's handlers calling
 * RaiseControlEvent.
 */
namespace Calvario.Velvelor.UI.Views
{
    using System;
    using System.Windows.Controls;
    using Contract.Events;


    /// <summary>
    /// Interaktionslogik für AufmassExportView.xaml
    /// </summary>
    public partial class AufmassExportView : UserControl, Contract.IAufmassExportView, Contract.IRaisesControlEvent
    {
        public AufmassExportView()
        {
            InitializeComponent();
        }

        public event EventHandler<ControlEventEventArgs> ControlEvent;

        public void RaiseControlEvent(string controlName, string controlType, string eventType, object eventData)
        {
                // The null-conditional call turns raising into a no-op while nobody has
                // subscribed.
                ControlEvent?.Invoke(this, new ControlEventEventArgs(controlName, controlType, eventType, eventData));
        }
    }
}
