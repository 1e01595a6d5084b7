/*
 * Holds the subscriber lists for clusterable ball pin events: mouse over and mouse out on a
 * cluster, and mouse over, mouse out and click on a single pin. Each of the five events has its
 * own delegate field, and its custom add and remove accessors update that field with the same
 * lock-free compare-and-swap loop. Subscribing or unsubscribing from several threads at once
 * therefore cannot lose a handler, and no lock object is needed. Only the stored delegate lists
 * are managed here.
 */
using Calvobex.GoogleMap.Events.Internals.Features;
using Calvobex.GoogleMap.FeatureLayers.Events;
using Calvobex.GoogleMap.Helpers;
using Calvobex.GoogleMap.Serialisations;
using System;
using System.Collections.Generic;
using System.Threading;
using static Calvobex.GoogleMap.PrimitiveDrawables.Features.ClusterableFeature;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        #region ClusterableBallPins

        /// <summary>
        /// Cluster mouse-over handlers live in clusterMouseMove, which is separate from the field
        /// behind the mouse-out event below, so the two subscriber lists never mix.
        /// </summary>
        public event EventHandler<FeatureClusterMouseEventArgs> ClusterableBallPinClusterMouseOver
        {
            add
            {
                // The field is read once into a local, and every retry below reuses the value
                // returned by the exchange instead of reading the field again.
                EventHandler<FeatureClusterMouseEventArgs> current = clusterMouseMove;
                EventHandler<FeatureClusterMouseEventArgs> previous;
                do
                {
                    previous = current;
                    // Delegate.Combine builds a new invocation list and leaves previous unchanged.
                    // When previous is null the result is just value, and when value is null the
                    // result is previous.
                    var combined = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Combine(previous, value);
                    // The combined list is stored only if the field still holds previous, and the
                    // call returns whatever the field held. For example, two threads both read
                    // null and thread A stores A. Thread B's exchange then returns A, which is not
                    // null, so B loops and stores A+B rather than overwriting A.
                    current = Interlocked.CompareExchange(ref clusterMouseMove, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<FeatureClusterMouseEventArgs> current = clusterMouseMove;
                EventHandler<FeatureClusterMouseEventArgs> previous;
                do
                {
                    previous = current;
                    // Delegate.Remove drops the last occurrence of value's invocation list. If
                    // value is not subscribed, previous comes back unchanged and the exchange
                    // simply rewrites the same list. Removing the only handler yields null.
                    var reduced = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Remove(previous, value);
                    // The same retry rule as in add applies here, so a concurrent subscribe cannot
                    // be undone by a stale removal.
                    current = Interlocked.CompareExchange(ref clusterMouseMove, reduced, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// Cluster mouse-out handlers are kept in clusterMouseMoveAlt and updated by the same
        /// compare-and-swap loop.
        /// </summary>
        public event EventHandler<FeatureClusterMouseEventArgs> ClusterableBallPinClusterMouseOut
        {
            add
            {
                EventHandler<FeatureClusterMouseEventArgs> current = clusterMouseMoveAlt;
                EventHandler<FeatureClusterMouseEventArgs> previous;
                do
                {
                    previous = current;
                    var combined = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref clusterMouseMoveAlt, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<FeatureClusterMouseEventArgs> current = clusterMouseMoveAlt;
                EventHandler<FeatureClusterMouseEventArgs> previous;
                do
                {
                    previous = current;
                    var reduced = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref clusterMouseMoveAlt, reduced, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// The single-pin events carry FeatureMouseEventArgs rather than cluster arguments, and
        /// each event has its own field, here FeatureMouseHandler31.
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> ClusterableBallPinMouseOver
        {
            add
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler31;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    var combined = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler31, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler31;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    var reduced = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler31, reduced, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// Pin mouse-out handlers are stored in FeatureMouseHandler32, which is separate from the
        /// mouse-over field above.
        /// </summary>
        public event EventHandler<FeatureMouseEventArgs> ClusterableBallPinMouseOut
        {
            add
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler32;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    var combined = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler32, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler32;
                EventHandler<FeatureMouseEventArgs> previous;
                do
                {
                    previous = current;
                    var reduced = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
                    current = Interlocked.CompareExchange(ref FeatureMouseHandler32, reduced, previous);
                }
                while (current != previous);
            }
        }

        /// <summary>
        /// Click handlers take FeatureMouseClickEventArgs and are stored in
        /// featureMouseClickEvent180.
        /// </summary>
        public event EventHandler<FeatureMouseClickEventArgs> ClusterableBallPinMouseClick
        {
            add
            {
                EventHandler<FeatureMouseClickEventArgs> current = featureMouseClickEvent180;
                EventHandler<FeatureMouseClickEventArgs> previous;
                do
                {
                    previous = current;
                    var combined = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Combine(previous, value);
                    current = Interlocked.CompareExchange(ref featureMouseClickEvent180, combined, previous);
                }
                while (current != previous);
            }
            remove
            {
                EventHandler<FeatureMouseClickEventArgs> current = featureMouseClickEvent180;
                EventHandler<FeatureMouseClickEventArgs> previous;
                do
                {
                    previous = current;
                    var reduced = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Remove(previous, value);
                    // The loop ends only once the field held exactly the list that the reduction
                    // was computed from.
                    current = Interlocked.CompareExchange(ref featureMouseClickEvent180, reduced, previous);
                }
                while (current != previous);
            }
        }
        #endregion
    }
}
