using System;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Collections.Generic;

namespace Dokumentenmanagement.Utils
{
    public class RangeObservableCollection<T> : ObservableCollection<T>
    {
        private bool _suppressNotification = false;

        protected override void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            if (!_suppressNotification)
            {
                try
                {
                    base.OnCollectionChanged(e);
                }
                catch(Exception)
                {
                    // Fehler beim Aktualisieren der Collection
                }
            }
        }

        public void AddRange(IEnumerable<T> list)
        {
            if (list == null) { return; }

            _suppressNotification = true;

            foreach (T item in list)
            {
                this.Add(item);
            }
            _suppressNotification = false;
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }
    }
}
