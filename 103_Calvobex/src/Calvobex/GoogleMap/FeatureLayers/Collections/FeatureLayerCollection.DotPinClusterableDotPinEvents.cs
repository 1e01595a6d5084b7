/*
 * Exposes five public events for dot-pin dragging, drag end, clustering begin and end, and cluster
 * mouse clicks, each stored in its own delegate field. Every add and remove accessor uses the same
 * lock-free loop. It reads the field, builds a new combined or reduced delegate, and publishes it
 * with Interlocked.CompareExchange only if the field still holds the delegate it started from. If
 * another thread got there first, it retries with the newer value, so concurrent subscribe and
 * unsubscribe calls never overwrite each other's changes.
 */
using Calvobex.GoogleMap.FeatureLayers.Bases;
using Calvobex.GoogleMap.FeatureLayers.Events;
using Calvobex.GoogleMap.Utils;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Threading;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        #region 透過事件傳遞Layers觸發的操作事件
        //Dot Event
        public event EventHandler<FeatureDragEventArgs> DotPinDrag
        {
            add
            {
                // This snapshot is null when nothing is subscribed, and Delegate.Combine(null,
                // value) then returns value alone.
                EventHandler<FeatureDragEventArgs> current = dotPinDragHandler;
                EventHandler<FeatureDragEventArgs> original;
                do
                {
                    // The object casts in the loop test compare references, not delegate equality,
                    // so the loop ends only when this exact instance was the one replaced.
                    original = current;
                    // Delegates are immutable, so Combine builds a new invocation list instead of
                    // changing original, and a thread already holding the old list keeps a
                    // consistent set.
                    EventHandler<FeatureDragEventArgs> combined = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(original, value);
                    // CompareExchange returns the field's prior value. Example: threads A and B
                    // both read null, and A stores its handler first. B's exchange then returns
                    // A's handler rather than null, so B loops and combines A's handler with its
                    // own.
                    current = Interlocked.CompareExchange(ref dotPinDragHandler, combined, original);
                } while ((object)current != (object)original);
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> current = dotPinDragHandler;
                EventHandler<FeatureDragEventArgs> original;
                do
                {
                    original = current;
                    // Remove takes out the last occurrence of value. An unsubscribed value leaves
                    // original unchanged, and removing the only handler yields null.
                    EventHandler<FeatureDragEventArgs> reduced = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(original, value);
                    // Same retry as in add: if the field changed since it was read, current holds
                    // the newer list and the removal is redone against it.
                    current = Interlocked.CompareExchange(ref dotPinDragHandler, reduced, original);
                } while ((object)current != (object)original);
            }
        }

        /// <summary>
        /// Kept in a separate field from DotPinDrag, so handlers for one drag phase are not called
        /// for the other.
        /// </summary>
        public event EventHandler<FeatureDragEventArgs> DotPinDragEnd
        {
            add
            {
                EventHandler<FeatureDragEventArgs> current = dotPinDragEndHandler;
                EventHandler<FeatureDragEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureDragEventArgs> combined = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(original, value);
                    current = Interlocked.CompareExchange(ref dotPinDragEndHandler, combined, original);
                } while ((object)current != (object)original);
            }
            remove
            {
                EventHandler<FeatureDragEventArgs> current = dotPinDragEndHandler;
                EventHandler<FeatureDragEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureDragEventArgs> reduced = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(original, value);
                    current = Interlocked.CompareExchange(ref dotPinDragEndHandler, reduced, original);
                } while ((object)current != (object)original);
            }
        }

        //ClusterableDotLayer Event
        public event EventHandler<FeatureClusteringEventArgs> ClusterableDotPinClusteringBegin
        {
            add
            {
                // Handlers for ClusteringBegin are stored in clusterRemoved, so whatever invokes
                // that field reaches the subscribers of this event.
                EventHandler<FeatureClusteringEventArgs> current = clusterRemoved;
                EventHandler<FeatureClusteringEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureClusteringEventArgs> combined = (EventHandler<FeatureClusteringEventArgs>)Delegate.Combine(original, value);
                    current = Interlocked.CompareExchange(ref clusterRemoved, combined, original);
                } while ((object)current != (object)original);
            }
            remove
            {
                EventHandler<FeatureClusteringEventArgs> current = clusterRemoved;
                EventHandler<FeatureClusteringEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureClusteringEventArgs> reduced = (EventHandler<FeatureClusteringEventArgs>)Delegate.Remove(original, value);
                    current = Interlocked.CompareExchange(ref clusterRemoved, reduced, original);
                } while ((object)current != (object)original);
            }
        }

        /// <summary>
        /// Shares FeatureClusteringEventArgs with ClusteringBegin but has its own field, so begin
        /// and end subscribers stay distinct.
        /// </summary>
        public event EventHandler<FeatureClusteringEventArgs> ClusterableDotPinClusteringEnd
        {
            add
            {
                EventHandler<FeatureClusteringEventArgs> current = clusterableDotPinClusteringEndHandler;
                EventHandler<FeatureClusteringEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureClusteringEventArgs> combined = (EventHandler<FeatureClusteringEventArgs>)Delegate.Combine(original, value);
                    current = Interlocked.CompareExchange(ref clusterableDotPinClusteringEndHandler, combined, original);
                } while ((object)current != (object)original);
            }
            remove
            {
                EventHandler<FeatureClusteringEventArgs> current = clusterableDotPinClusteringEndHandler;
                EventHandler<FeatureClusteringEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureClusteringEventArgs> reduced = (EventHandler<FeatureClusteringEventArgs>)Delegate.Remove(original, value);
                    current = Interlocked.CompareExchange(ref clusterableDotPinClusteringEndHandler, reduced, original);
                } while ((object)current != (object)original);
            }
        }

        /// <summary>
        /// Uses FeatureClusterMouseClickEventArgs, so subscribers receive different event data than
        /// the clustering events provide.
        /// </summary>
        public event EventHandler<FeatureClusterMouseClickEventArgs> ClusterableDotPinClusterMouseClick
        {
            add
            {
                EventHandler<FeatureClusterMouseClickEventArgs> current = clusterableDotPinClusterMouseClickHandler;
                EventHandler<FeatureClusterMouseClickEventArgs> original;
                do
                {
                    original = current;
                    // Combine accepts the same handler more than once. Subscribing twice makes it
                    // run twice per raise, and each removal drops one copy.
                    EventHandler<FeatureClusterMouseClickEventArgs> combined = (EventHandler<FeatureClusterMouseClickEventArgs>)Delegate.Combine(original, value);
                    current = Interlocked.CompareExchange(ref clusterableDotPinClusterMouseClickHandler, combined, original);
                } while ((object)current != (object)original);
            }
            remove
            {
                EventHandler<FeatureClusterMouseClickEventArgs> current = clusterableDotPinClusterMouseClickHandler;
                EventHandler<FeatureClusterMouseClickEventArgs> original;
                do
                {
                    original = current;
                    EventHandler<FeatureClusterMouseClickEventArgs> reduced = (EventHandler<FeatureClusterMouseClickEventArgs>)Delegate.Remove(original, value);
                    // When value is not subscribed, reduced equals original, so this exchange
                    // writes back the same reference and the loop ends on its first pass.
                    current = Interlocked.CompareExchange(ref clusterableDotPinClusterMouseClickHandler, reduced, original);
                } while ((object)current != (object)original);
            }
        }
        #endregion    
    }
}
