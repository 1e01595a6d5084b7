/*
 * Provides five mouse events for clusterable pins and their clusters on the collection: over, out
 * and cluster click. Each event has hand-written add and remove accessors, each backed by its own
 * delegate field. Every accessor runs the same lock-free loop. It reads the field, builds a new
 * immutable delegate with Delegate.Combine or Delegate.Remove, and publishes it with
 * Interlocked.CompareExchange. If another thread changed the field in between, it retries, so
 * concurrent subscribers neither lose handlers nor need a lock.
 */
using System;
using System.Threading;
using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        #region Events
        /// <summary>
        /// Occurs when the mouse pointer is over a cluster of clusterable pins.
        /// </summary>
        public event EventHandler<FeatureClusterMouseEventArgs> ClusterableFoamPinClusterMouseOver
        {
            // Subscribing to the cluster mouse-over event stores the handler in clusterMouseLeave,
            // so whatever invokes that field is what raises this event.
            add
            {
                // This snapshot is only provisional; the compare-exchange below confirms it is
                // still current before anything is published.
                EventHandler<FeatureClusterMouseEventArgs> current = clusterMouseLeave;
                EventHandler<FeatureClusterMouseEventArgs> previous;
                // The loop condition casts to object so it compares references, which is what
                // CompareExchange reports. Delegate equality compares invocation lists, and an
                // equal but different list would end the loop even though the write never
                // happened.
                do
                {
                    previous = current;
                    // Delegate.Combine returns a new delegate and leaves previous untouched, so
                    // code already invoking the old list is unaffected; a null value gives back
                    // previous itself.
                    EventHandler<FeatureClusterMouseEventArgs> combined = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Combine(previous, value);
                    // CompareExchange writes combined only if the field still holds previous, and
                    // returns what it found. Example: this thread reads [A] and builds [A,B], but
                    // another thread installs [A,C] first. The call returns [A,C], the loop
                    // retries from it and publishes [A,C,B].
                    current = Interlocked.CompareExchange(ref clusterMouseLeave, combined, previous);
                }
                while ((object)current != (object)previous);
            }
            // Unsubscribing runs the same retry loop on the same clusterMouseLeave field.
            remove
            {
                EventHandler<FeatureClusterMouseEventArgs> current = clusterMouseLeave;
                EventHandler<FeatureClusterMouseEventArgs> previous;
                do
                {
                    previous = current;
                    // Delegate.Remove drops the last occurrence of value. An unsubscribed value
                    // yields previous, so the exchange succeeds without change, and removing the
                    // only handler yields null.
                    EventHandler<FeatureClusterMouseEventArgs> reduced = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref clusterMouseLeave, reduced, previous);
                }
                while ((object)current != (object)previous);
            }
        }

        /// <summary>
        /// Occurs when the mouse pointer is over a clusterable pin.
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> ClusterableFoamPinMouseOver
        {
            // Pin mouse-over handlers live in FeatureMouseHandler27, a separate list from every
            // cluster event.
            add
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler27;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseEventArgs> combined = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
                    // A failed exchange leaves the other thread's list in place, and the next pass
                    // rebuilds from that value.
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler27, combined, previous);
                }
                while ((object)current != (object)previous);
            }
            // Removal mirrors the add loop on FeatureMouseHandler27.
            remove
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler27;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    // A handler subscribed twice is removed once per call, taken from the end of
                    // the list.
                    EventHandler<FeatureMouseEventArgs> reduced = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler27, reduced, previous);
                }
                while ((object)current != (object)previous);
            }
        }

        /// <summary>
        /// Occurs when the mouse pointer leaves a cluster of clusterable pins.
        /// </summary>
        public event EventHandler<FeatureClusterMouseEventArgs> ClusterableFoamPinClusterMouseOut
        {
            // Cluster mouse-out uses clusterMouseLeaveAlt, distinct from the field behind the
            // cluster mouse-over event.
            add
            {
                EventHandler<FeatureClusterMouseEventArgs> current = clusterMouseLeaveAlt;
                EventHandler<FeatureClusterMouseEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureClusterMouseEventArgs> combined = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Combine(previous, value);
                    // Retries here only contend with other subscriptions to this same field.
                    current = Interlocked.CompareExchange(ref clusterMouseLeaveAlt, combined, previous);
                }
                while ((object)current != (object)previous);
            }
            // Removal mirrors the add loop on clusterMouseLeaveAlt.
            remove
            {
                EventHandler<FeatureClusterMouseEventArgs> current = clusterMouseLeaveAlt;
                EventHandler<FeatureClusterMouseEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureClusterMouseEventArgs> reduced = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref clusterMouseLeaveAlt, reduced, previous);
                }
                while ((object)current != (object)previous);
            }
        }

        /// <summary>
        /// Occurs when the mouse pointer leaves a clusterable pin.
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> ClusterableFoamPinMouseOut
        {
            // Pin mouse-out handlers are kept in FeatureMouseHandler28.
            add
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler28;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseEventArgs> combined = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
                    // Same compare-and-retry publication as the other accessors.
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler28, combined, previous);
                }
                while ((object)current != (object)previous);
            }
            // Removal mirrors the add loop on FeatureMouseHandler28.
            remove
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler28;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureMouseEventArgs> reduced = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler28, reduced, previous);
                }
                while ((object)current != (object)previous);
            }
        }

        /// <summary>
        /// Occurs when the user clicks on a cluster of clusterable pins.
        /// </summary>
        public event EventHandler<FeatureClusterMouseClickEventArgs> ClusterableFoamPinClusterMouseClick
        {
            // Cluster clicks use FeatureClusterMouseClickEventArgs and are stored in
            // clusterClickHandler.
            add
            {
                EventHandler<FeatureClusterMouseClickEventArgs> current = clusterClickHandler;
                EventHandler<FeatureClusterMouseClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureClusterMouseClickEventArgs> combined = (EventHandler<FeatureClusterMouseClickEventArgs>)Delegate.Combine(previous, value);
                    // Publishes the combined click list only if no other thread changed it since
                    // the snapshot.
                    current = Interlocked.CompareExchange(ref clusterClickHandler, combined, previous);
                }
                while ((object)current != (object)previous);
            }
            // Removal mirrors the add loop on clusterClickHandler.
            remove
            {
                EventHandler<FeatureClusterMouseClickEventArgs> current = clusterClickHandler;
                EventHandler<FeatureClusterMouseClickEventArgs> previous;
                do
                {
                    previous = current;
                    EventHandler<FeatureClusterMouseClickEventArgs> reduced = (EventHandler<FeatureClusterMouseClickEventArgs>)Delegate.Remove(previous, value);
                    // When the last click handler is removed, this writes null.
                    current = Interlocked.CompareExchange(ref clusterClickHandler, reduced, previous);
                }
                while ((object)current != (object)previous);
            }
        }
        #endregion Events
    }
}
