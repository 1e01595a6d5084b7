/*
 * Five public events keep their subscribers in delegate fields of the partial class, and two
 * shared generic helpers do the adding and removing. Each helper builds a new delegate and
 * publishes it with a compare-and-swap loop, so concurrent subscribe and unsubscribe calls cannot
 * overwrite each other's changes without taking a lock.
 */
using Calvobex.GoogleMap.FeatureLayers.Events;
using System;
using System.Threading;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        public event EventHandler<FeatureClusterMouseEventArgs> ClusterableDotPinClusterMouseOver
        {
            add { AddHandler(ref clusterMouseDown, value); }
            remove { RemoveHandler(ref clusterMouseDown, value); }
        }

        public event EventHandler<FeatureClusterMouseEventArgs> ClusterableDotPinClusterMouseOut
        {
            add { AddHandler(ref clusterMouseDownAlt, value); }
            remove { RemoveHandler(ref clusterMouseDownAlt, value); }
        }

        public event EventHandler<FeatureMouseEventArgs> ClusterableDotPinMouseOver
        {
            add { AddHandler(ref FeatureMouseHandler11, value); }
            remove { RemoveHandler(ref FeatureMouseHandler11, value); }
        }

        public event EventHandler<FeatureMouseEventArgs> ClusterableDotPinMouseOut
        {
            add { AddHandler(ref FeatureMouseHandler12, value); }
            remove { RemoveHandler(ref FeatureMouseHandler12, value); }
        }

        public event EventHandler<FeatureMouseClickEventArgs> ClusterableDotPinMouseClick
        {
            add { AddHandler(ref clusterableDotPinMouseClickHandler, value); }
            remove { RemoveHandler(ref clusterableDotPinMouseClickHandler, value); }
        }

        private static void AddHandler<TArgs>(ref EventHandler<TArgs> field, EventHandler<TArgs> value)
        {
            // Only the first pass reads the field, and each retry reuses the value that
            // CompareExchange returned.
            EventHandler<TArgs> seen = field;
            EventHandler<TArgs> expected;
            do
            {
                expected = seen;
                // Combine builds a new delegate and leaves the old one untouched, and a null field
                // simply yields value.
                var updated = (EventHandler<TArgs>)Delegate.Combine(expected, value);
                // The field is replaced only if it still holds expected. The cast to object makes
                // the loop test reference identity, as CompareExchange does, not delegate value
                // equality.
                seen = Interlocked.CompareExchange(ref field, updated, expected);
            }
            while ((object)seen != (object)expected);
        }

        private static void RemoveHandler<TArgs>(ref EventHandler<TArgs> field, EventHandler<TArgs> value)
        {
            EventHandler<TArgs> seen = field;
            EventHandler<TArgs> expected;
            do
            {
                expected = seen;
                // If value is not subscribed, the delegate comes back unchanged, and removing the
                // last handler leaves null.
                var updated = (EventHandler<TArgs>)Delegate.Remove(expected, value);
                seen = Interlocked.CompareExchange(ref field, updated, expected);
            }
            while ((object)seen != (object)expected);
        }
    }
}
