/*
 * Five drag and clustering events of the layer collection keep their subscribers in delegate
 * fields, and every add or remove accessor updates its field with the same lock-free
 * compare-and-swap loop instead of a lock. Each accessor reads the field, builds a new combined or
 * reduced delegate from that snapshot, and publishes it only if the field still holds the
 * snapshot, retrying otherwise. Because delegates are immutable, code that reads a field once gets
 * a stable invocation list even while subscriptions change.
 */
namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    #region Namespace imports

    using System;
    using System.Threading;

    using Calvobex.GoogleMap.FeatureLayers.Events;

    #endregion

    /// <summary>
    /// Represents list of layers managed by Google map control
    /// and attached objects.
    /// </summary>
    public sealed partial class FeatureLayerCollection
    {
        #region Public events

        #region CharPinDragStart

        /// <summary>
        /// Occurs when a drag operation of char marker begins
        /// and reports state of stay in bounds of the layer.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> CharPinDragStart
        {
            // Subscribing never takes a lock; a concurrent change on another thread is absorbed by
            // retrying until a compare-and-swap lands on an unchanged field.
            add
            {
                // The field is read once before the loop; later iterations reuse the value
                // CompareExchange returned, so no separate re-read is needed.
                EventHandler<FeatureDragEventArgs> current = this.charPinDragStartHandler;
                EventHandler<FeatureDragEventArgs> original;
                do
                {
                    original = current;
                    // Delegate.Combine returns a new delegate and leaves original untouched; with
                    // no prior subscribers (null) the result is just value, and a null value
                    // leaves original as it was.
                    EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(original, value);
                    // CompareExchange writes updated only if the field still equals original, and
                    // returns what the field held. Example: with A subscribed, threads adding B
                    // and C both build from A; if B's swap lands first the field becomes A+B, C's
                    // call returns A+B, which differs from A, so C loops and builds A+B+C instead
                    // of overwriting B.
                    current = Interlocked.CompareExchange(ref this.charPinDragStartHandler, updated, original);
                }
                while (current != original);
            }

            // Unsubscribing uses the same retry loop, so a handler added concurrently is never
            // lost by writing back a stale list.
            remove
            {
                EventHandler<FeatureDragEventArgs> current = this.charPinDragStartHandler;
                EventHandler<FeatureDragEventArgs> original;
                do
                {
                    original = current;
                    // Delegate.Remove drops the last occurrence of value's invocation list; if
                    // value is not subscribed the result equals original and the swap rewrites the
                    // same delegate, and removing the only handler leaves null.
                    EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(original, value);
                    current = Interlocked.CompareExchange(ref this.charPinDragStartHandler, updated, original);
                }
                while (current != original);
            }
        }

        #endregion

        #region CharPinDrag

        /// <summary>
        /// Occurs during in dragging operation of char marker
        /// and reports state of stay in bounds of the layer.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> CharPinDrag
        {
            // Same pattern as CharPinDragStart, applied to the field backing CharPinDrag.
            add
            {
                EventHandler<FeatureDragEventArgs> current = this.charPinDragHandler;
                EventHandler<FeatureDragEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(original, value);
                    // The loop exits once the returned value equals the snapshot, meaning no other
                    // thread replaced the list between the read and the swap.
                    current = Interlocked.CompareExchange(ref this.charPinDragHandler, updated, original);
                }
                while (current != original);
            }

            remove
            {
                EventHandler<FeatureDragEventArgs> current = this.charPinDragHandler;
                EventHandler<FeatureDragEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(original, value);
                    current = Interlocked.CompareExchange(ref this.charPinDragHandler, updated, original);
                }
                while (current != original);
            }
        }

        #endregion

        #region CharPinDragEnd

        /// <summary>
        /// Occurs when a drag operation of char marker ends and not cancelled
        /// and reports state of stay in bounds of the layer.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> CharPinDragEnd
        {
            // Drag-end subscribers live in their own field, separate from the start and
            // in-progress lists, so each list changes independently.
            add
            {
                EventHandler<FeatureDragEventArgs> current = this.charPinDragEndHandler;
                EventHandler<FeatureDragEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(original, value);
                    current = Interlocked.CompareExchange(ref this.charPinDragEndHandler, updated, original);
                }
                while (current != original);
            }

            remove
            {
                EventHandler<FeatureDragEventArgs> current = this.charPinDragEndHandler;
                EventHandler<FeatureDragEventArgs> original;
                do
                {
                    original = current;
                    // Removing the last remaining handler stores null, so code reading this field
                    // must allow for no subscribers.
                    EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(original, value);
                    current = Interlocked.CompareExchange(ref this.charPinDragEndHandler, updated, original);
                }
                while (current != original);
            }
        }

        #endregion

        #region ClusterableCharPinClusteringBegin

        /// <summary>
        /// Occurs while starting of clustering process by clusterer for a feature
        /// with a clusterer specified.
        /// </summary>
        public event EventHandler<FeatureClusteringEventArgs> ClusterableCharPinClusteringBegin
        {
            // ClusterableCharPinClusteringBegin is backed by the clusterAdded field; both its add
            // and remove accessors target that field.
            add
            {
                EventHandler<FeatureClusteringEventArgs> current = this.clusterAdded;
                EventHandler<FeatureClusteringEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureClusteringEventArgs> updated = (EventHandler<FeatureClusteringEventArgs>)Delegate.Combine(original, value);
                    // A failed swap here means another subscription changed clusterAdded first,
                    // and the loop rebuilds from the value returned.
                    current = Interlocked.CompareExchange(ref this.clusterAdded, updated, original);
                }
                while (current != original);
            }

            remove
            {
                EventHandler<FeatureClusteringEventArgs> current = this.clusterAdded;
                EventHandler<FeatureClusteringEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureClusteringEventArgs> updated = (EventHandler<FeatureClusteringEventArgs>)Delegate.Remove(original, value);
                    current = Interlocked.CompareExchange(ref this.clusterAdded, updated, original);
                }
                while (current != original);
            }
        }

        #endregion

        #region ClusterableCharPinClusteringEnd

        /// <summary>
        /// Occurs while ending of clustering process by clusterer for a feature
        /// with a clusterer specified.
        /// </summary>
        public event EventHandler<FeatureClusteringEventArgs> ClusterableCharPinClusteringEnd
        {
            // ClusterableCharPinClusteringEnd is backed by charPinClustering, a field separate
            // from the one behind the Begin event, so subscribing to one does not subscribe to the
            // other.
            add
            {
                EventHandler<FeatureClusteringEventArgs> current = this.charPinClustering;
                EventHandler<FeatureClusteringEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureClusteringEventArgs> updated = (EventHandler<FeatureClusteringEventArgs>)Delegate.Combine(original, value);
                    current = Interlocked.CompareExchange(ref this.charPinClustering, updated, original);
                }
                while (current != original);
            }

            remove
            {
                EventHandler<FeatureClusteringEventArgs> current = this.charPinClustering;
                EventHandler<FeatureClusteringEventArgs> original;
                do
                {
                    original = current;
                    // Removing a handler that was never added leaves the list unchanged.
                    EventHandler<FeatureClusteringEventArgs> updated = (EventHandler<FeatureClusteringEventArgs>)Delegate.Remove(original, value);
                    current = Interlocked.CompareExchange(ref this.charPinClustering, updated, original);
                }
                while (current != original);
            }
        }

        #endregion

        #endregion
    }
}
