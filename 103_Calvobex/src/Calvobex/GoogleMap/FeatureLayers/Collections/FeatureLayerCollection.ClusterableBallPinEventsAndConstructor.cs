/*
 * Declares four events raised for clusterable ball pins: double-click, drag start, drag and drag
 * end. Each event stores its subscribers in a private delegate field rather than a field-like
 * event. Subscribe and unsubscribe update that field with a lock-free compare-and-swap loop, so
 * concurrent callers cannot overwrite each other's changes. The file also holds the internal owner
 * of the collection, and the constructor that sets the owner and starts an empty string-keyed
 * layer dictionary.
 */
using System;
using System.Collections.Generic;
using System.Threading;

using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    /// <summary>
    /// Represents a collection of feature layers.
    /// </summary>
    public sealed partial class FeatureLayerCollection
    {
        /// <summary>
        /// Raised on a double-click of a clusterable ball pin; its accessors follow the same retry
        /// pattern as the other three events.
        /// </summary>
        public event EventHandler<FeatureMouseDoubleClickEventArgs> ClusterableBallPinMouseDoubleClick
        {
            add
            {
                // Snapshot of the current invocation list; the loop below only publishes a result
                // built from this snapshot.
                EventHandler<FeatureMouseDoubleClickEventArgs> current = clusterableBallPinMouseDoubleClickHandler;
                EventHandler<FeatureMouseDoubleClickEventArgs> previous;
                do
                {
                    previous = current;
                    // Combine returns a new delegate and leaves previous unchanged. A null
                    // previous yields just value, and a null value yields previous.
                    var updated = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Combine(previous, value);
                    // Writes updated only if the field still holds previous, and returns what the
                    // field held before the call. Example: threads A and B both read null. A
                    // stores its handler first, so B's exchange returns A's delegate, not null.
                    // B's loop then repeats and combines its handler onto A's, so neither
                    // subscription is lost.
                    current = Interlocked.CompareExchange(ref clusterableBallPinMouseDoubleClickHandler, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
            remove
            {
                // The removal path repeats the add loop, with Remove in place of Combine.
                EventHandler<FeatureMouseDoubleClickEventArgs> current = clusterableBallPinMouseDoubleClickHandler;
                EventHandler<FeatureMouseDoubleClickEventArgs> previous;
                do
                {
                    previous = current;
                    // Remove drops the last occurrence of value's invocation list. If value is not
                    // subscribed, previous comes back unchanged. Removing the only handler yields
                    // null.
                    var updated = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Remove(previous, value);
                    // The loop ends once no other thread changed the field between the read and
                    // this exchange.
                    current = Interlocked.CompareExchange(ref clusterableBallPinMouseDoubleClickHandler, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
        }

        /// <summary>
        /// Raised when dragging a clusterable ball pin begins; subscriptions are handled the same
        /// way as for double-click.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> ClusterableBallPinDragStart
        {
            add
            {
                EventHandler<FeatureDragEventArgs> current = clusterableBallPinDragStartHandler;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    var updated = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref clusterableBallPinDragStartHandler, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> current = clusterableBallPinDragStartHandler;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    var updated = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref clusterableBallPinDragStartHandler, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
        }

        /// <summary>
        /// Raised while a clusterable ball pin is being dragged; subscriptions are handled the same
        /// way as above.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> ClusterableBallPinDrag
        {
            add
            {
                EventHandler<FeatureDragEventArgs> current = clusterableBallPinDragHandler;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    var updated = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref clusterableBallPinDragHandler, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> current = clusterableBallPinDragHandler;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    var updated = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref clusterableBallPinDragHandler, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
        }

        /// <summary>
        /// Raised when dragging a clusterable ball pin ends; subscriptions are handled the same way
        /// as above.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> ClusterableBallPinDragEnd
        {
            add
            {
                EventHandler<FeatureDragEventArgs> current = clusterableBallPinDragEndHandler;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    var updated = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref clusterableBallPinDragEndHandler, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> current = clusterableBallPinDragEndHandler;
                EventHandler<FeatureDragEventArgs> previous;
                do
                {
                    previous = current;
                    var updated = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref clusterableBallPinDragEndHandler, updated, previous);
                }
                while (!ReferenceEquals(current, previous));
            }
        }

        /// <summary>
        /// The map service this collection belongs to. Only code inside this class can reassign it.
        /// </summary>
        internal MapServiceBase Owner
        {
            get { return owner; }
            private set { owner = value; }
        }

        /// <summary>
        /// Internal, so collections are created by the library rather than by callers. The passed
        /// control is stored without a null check.
        /// </summary>
        internal FeatureLayerCollection(MapServiceBase googleMapControl)
        {
            Owner = googleMapControl;
            // Starts with no layers. Keys are strings, and lookups use the dictionary's default
            // ordinal comparison.
            featureLayers = new Dictionary<string, FeatureLayer>();
        }
    }
}
