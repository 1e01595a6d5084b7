/*
 * Exposes ControlEvent and a raise method whose four arguments match the ControlEventEventArgs
 * constructor order.
 */
using System;
using Calvario.Velvelor.UI.Views.Contract.Events;

namespace Calvario.Velvelor.UI.Views.Contract
{
    public interface IRaisesControlEvent
    {
        event EventHandler<ControlEventEventArgs> ControlEvent;
        void RaiseControlEvent(string controlName, string controlType, string eventType, object eventData);
    }
}
