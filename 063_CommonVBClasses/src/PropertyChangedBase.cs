/*
 * Base class for objects that announce property changes through INotifyPropertyChanged. A subclass
 * calls OnPropertyChanged with a property name after it changes that property. In DEBUG builds,
 * when verification is on, the name is first looked up among the object's properties via
 * TypeDescriptor. The event is then raised unless PropertyChangedEnabled is false. Handlers are
 * added and removed with a lock-free compare-exchange loop.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using Microsoft.VisualBasic;

namespace Common.VB.Classes
{
    public class PropertyChangedBase : System.ComponentModel.INotifyPropertyChanged
    {
        private PropertyChangedEventHandler PropertyChangedEvent;
        /// <summary>
        /// Setting this to false suppresses raising the event, while name verification still runs.
        /// </summary>
        public bool PropertyChangedEnabled;
        private bool _PropertyNameVerificationEnabled;

        public PropertyChangedBase()
        {
            PropertyChangedEnabled = true;
            PropertyNameVerificationEnabled = true;
        }

        public bool PropertyNameVerificationEnabled
        {
            get
            {
                return _PropertyNameVerificationEnabled;
            }

            set
            {
                _PropertyNameVerificationEnabled = value;
            }
        }

        [DebuggerStepThrough()]
        [System.Diagnostics.Conditional("DEBUG")]
        private void VerifyPropertyName(string pstrPropertyName)
        {
            // A null or empty name passes without failure; otherwise the lookup returns null when
            // no property of that name exists.
            if (!string.IsNullOrEmpty(pstrPropertyName) & Information.IsNothing(TypeDescriptor.GetProperties(this)[pstrPropertyName]))
            {
                string strType = this.GetType().Name;
                string strMessage = "OnPropertyChanged(\"" + pstrPropertyName + "\") wurde in der Klasse \"" + strType + "\" aufgerufen,";
                strMessage = strMessage + " aber die Property \"" + pstrPropertyName + "\" existiert nicht in der Klasse \"" + strType + "\".";
                Debug.Fail(strMessage);
            }
        }

        /// <summary>
        /// Because VerifyPropertyName is conditional on DEBUG, the check disappears from builds
        /// without that symbol, and only the event raising remains.
        /// </summary>
        protected void OnPropertyChanged(string pstrPropertyName)
        {
            if (this.PropertyNameVerificationEnabled)
            {
                this.VerifyPropertyName(pstrPropertyName);
            }

            if (PropertyChangedEnabled)
            {
                // Copying the field to a local keeps a concurrent removal of the last handler from
                // nulling it between the check and the call.
                PropertyChangedEventHandler handler = this.PropertyChangedEvent;
                if (handler != null)
                {
                    handler(this, new PropertyChangedEventArgs(pstrPropertyName));
                }
            }
        }

        #region  PropertyChanged EventHandling 
        public event PropertyChangedEventHandler PropertyChanged
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            add
            {
                PropertyChangedEventHandler PropertyChangedEventHandler = PropertyChangedEvent;
                PropertyChangedEventHandler oldHandler;
                do
                {
                    oldHandler = PropertyChangedEventHandler;
                    PropertyChangedEventHandler newHandler = (PropertyChangedEventHandler)System.Delegate.Combine(oldHandler, value);
                    // The field is replaced only if it still holds oldHandler; the returned
                    // current value differs when another thread changed it first, so the loop
                    // combines again with that newer list.
                    PropertyChangedEventHandler = System.Threading.Interlocked.CompareExchange<PropertyChangedEventHandler>(ref PropertyChangedEvent, newHandler, oldHandler);
                }
                while (!object.ReferenceEquals(PropertyChangedEventHandler, oldHandler));
            }
            [System.Diagnostics.DebuggerNonUserCode()]
            remove
            {
                PropertyChangedEventHandler PropertyChangedEventHandler = PropertyChangedEvent;
                PropertyChangedEventHandler oldHandler;
                do
                {
                    oldHandler = PropertyChangedEventHandler;
                    // Delegate.Remove returns the unchanged list when value is not subscribed, and
                    // null once the last handler is removed.
                    PropertyChangedEventHandler newHandler = (PropertyChangedEventHandler)System.Delegate.Remove(oldHandler, value);
                    PropertyChangedEventHandler = System.Threading.Interlocked.CompareExchange<PropertyChangedEventHandler>(ref PropertyChangedEvent, newHandler, oldHandler);
                }
                while (!object.ReferenceEquals(PropertyChangedEventHandler, oldHandler));
            }
        }
        #endregion  PropertyChanged EventHandling 
    }
}
