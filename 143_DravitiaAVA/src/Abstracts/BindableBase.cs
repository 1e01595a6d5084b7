using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace Dravitia.AVA.Abstracts
{
    /// <summary>
    /// Base of all model elements: raises PropertyChanged when a property really changes.
    /// </summary>
    public abstract class BindableBase : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected bool SetProperty<T>(ref T storage, T value, [CallerMemberName] string propertyName = null)
        {
            if (EqualityComparer<T>.Default.Equals(storage, value))
            {
                return false;
            }
            storage = value;
            OnPropertyChanged(propertyName);
            return true;
        }

        /// <summary>
        /// Sets a collection property and moves the given handler from the old collection's
        /// CollectionChanged event to the new one's.
        /// </summary>
        protected bool SetProperty<T>(ref T storage, T value, NotifyCollectionChangedEventHandler collectionChangedHandler, [CallerMemberName] string propertyName = null)
            where T : class, INotifyCollectionChanged
        {
            var oldValue = storage;
            if (!SetProperty(ref storage, value, propertyName))
            {
                return false;
            }
            if (oldValue != null)
            {
                oldValue.CollectionChanged -= collectionChangedHandler;
            }
            if (value != null)
            {
                value.CollectionChanged += collectionChangedHandler;
            }
            return true;
        }

        protected void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
