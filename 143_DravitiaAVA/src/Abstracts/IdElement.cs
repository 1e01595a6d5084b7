using System;

namespace Dravitia.AVA.Abstracts
{
    /// <summary>
    /// A model element with its own Id; Dispose unhooks the element's event handlers.
    /// </summary>
    public abstract class IdElement : BindableBase, IDisposable
    {
        private Guid _id = Guid.NewGuid();

        public Guid Id
        {
            get => _id;
            set => SetProperty(ref _id, value);
        }

        protected virtual void OnDispose() { }

        public void Dispose()
        {
            OnDispose();
        }
    }
}
