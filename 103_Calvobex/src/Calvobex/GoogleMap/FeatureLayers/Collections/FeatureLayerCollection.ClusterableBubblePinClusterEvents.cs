/*
 * Exposes five bubble-pin cluster and mouse events whose add and remove accessors keep handlers in
 * delegate fields through two shared generic helpers. Each helper rebuilds the invocation list
 * from a snapshot and publishes it with a compare-and-swap loop, so concurrent subscribers on
 * different threads do not overwrite each other's changes and no lock is needed.
 */
using System;
using System.Threading;
using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        public event EventHandler<FeatureClusteringEventArgs> ClusterableBubblePinClusteringEnd
        {
            add { Subscribe(ref bubblePinClustering, value); }
            remove { Unsubscribe(ref bubblePinClustering, value); }
        }

        public event EventHandler<FeatureClusterMouseClickEventArgs> ClusterableBubblePinClusterMouseClick
        {
            add { Subscribe(ref clusterMouseClickHandler4, value); }
            remove { Unsubscribe(ref clusterMouseClickHandler4, value); }
        }

        public event EventHandler<FeatureClusterMouseEventArgs> ClusterableBubblePinClusterMouseOver
        {
            add { Subscribe(ref clusterMouseEnter, value); }
            remove { Unsubscribe(ref clusterMouseEnter, value); }
        }

        public event EventHandler<FeatureClusterMouseEventArgs> ClusterableBubblePinClusterMouseOut
        {
            add { Subscribe(ref clusterMouseEnterAlt, value); }
            remove { Unsubscribe(ref clusterMouseEnterAlt, value); }
        }

        public event EventHandler<FeatureMouseEventArgs> ClusterableBubblePinMouseOver
        {
            add { Subscribe(ref FeatureMouseHandler23, value); }
            remove { Unsubscribe(ref FeatureMouseHandler23, value); }
        }

        /// <summary>
        /// The new list is stored only if the field still holds the snapshot; otherwise
        /// CompareExchange returns the newer value and the loop retries from it. Combining with a
        /// null field yields value itself, so the first subscriber becomes the whole list.
        /// </summary>
        private static void Subscribe<T>(ref EventHandler<T> field, EventHandler<T> value) where T : EventArgs
        {
            EventHandler<T> current = field;
            EventHandler<T> previous;
            do
            {
                previous = current;
                EventHandler<T> combined = (EventHandler<T>)Delegate.Combine(previous, value);
                current = Interlocked.CompareExchange(ref field, combined, previous);
            }
            while (current != previous);
        }

        /// <summary>
        /// Delegate.Remove drops the last occurrence of value, leaves the list unchanged when value
        /// is absent, and yields null once the final handler is removed.
        /// </summary>
        private static void Unsubscribe<T>(ref EventHandler<T> field, EventHandler<T> value) where T : EventArgs
        {
            EventHandler<T> current = field;
            EventHandler<T> previous;
            do
            {
                previous = current;
                EventHandler<T> reduced = (EventHandler<T>)Delegate.Remove(previous, value);
                current = Interlocked.CompareExchange(ref field, reduced, previous);
            }
            while (current != previous);
        }
    }
}
