/*
 * Carries one control event: which control raised it, its kind, what happened, and any payload.
 */
using System;

namespace Calvario.Velvelor.UI.Views.Contract.Events
{
    public class ControlEventEventArgs : EventArgs
    {
        public string ControlName { get; set; }

        public string ControlType { get; set; }

        public string EventType { get; set; }

        /// <summary>
        /// The payload type varies by event, so receivers must cast it, and null is accepted.
        /// </summary>
        public Object EventData { get; set; }

        public ControlEventEventArgs(string controlName, string controlType, string eventType, Object eventData)
        {
            ControlName = controlName;
            ControlType = controlType;
            EventType = eventType;
            EventData = eventData;
        }
    }
}
