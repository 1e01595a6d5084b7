/*
 * Adds and removes handlers for five public mouse events without a lock: pin mouse over and out,
 * cluster mouse over and out, and cluster click. Each accessor reads its backing delegate field
 * and builds a new delegate with Delegate.Combine or Delegate.Remove. It publishes the result with
 * Interlocked.CompareExchange and retries until no other thread has changed the field in between.
 * Each event uses its own field, even when two events share an argument type.
 */
using System;
using System.Threading;

using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
{
    /// <summary>
    /// Backed by FeatureMouseHandler07; ClusterableCharPinMouseOut below takes the same argument
    /// type but keeps its handlers in FeatureMouseHandler08.
    /// </summary>
    public event System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs> ClusterableCharPinMouseOver
    {
        add
        {
            // The field is read once here; each retry then starts from the value CompareExchange
            // returned, which is what the field held when the swap failed.
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs> current = FeatureMouseHandler07;
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs> original;
            // The loop ends only when the returned value is the very instance in original, which
            // means the swap happened. The object casts force a reference test, because the
            // delegate == operator compares invocation lists and could accept an equal but
            // different list.
            do
            {
                original = current;
                // Combine builds a new delegate, so a list another thread is already invoking
                // stays intact. A null field yields just value, a null value yields original
                // unchanged, and adding the same handler twice leaves two entries.
                var combined = (System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs>)Delegate.Combine(original, value);
                // Stores combined only if the field still holds original. For example, with the
                // field at [A], two threads add B and C at once; one stores [A,B], the other gets
                // [A,B] back, retries and stores [A,B,C].
                current = Interlocked.CompareExchange(ref FeatureMouseHandler07, combined, original);
            }
            while ((object)current != (object)original);
        }
        remove
        {
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs> current = FeatureMouseHandler07;
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs> original;
            do
            {
                original = current;
                // Remove takes out the last occurrence of value's invocation list. If value is
                // absent, the result equals original and the field is unchanged; removing the only
                // handler leaves null.
                var reduced = (System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs>)Delegate.Remove(original, value);
                current = Interlocked.CompareExchange(ref FeatureMouseHandler07, reduced, original);
            }
            while ((object)current != (object)original);
        }
    }

    /// <summary>
    /// Same retry scheme as ClusterableCharPinMouseOver, applied to FeatureMouseHandler08.
    /// </summary>
    public event System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs> ClusterableCharPinMouseOut
    {
        add
        {
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs> current = FeatureMouseHandler08;
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs> original;
            do
            {
                original = current;
                var combined = (System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs>)Delegate.Combine(original, value);
                current = Interlocked.CompareExchange(ref FeatureMouseHandler08, combined, original);
            }
            while ((object)current != (object)original);
        }
        remove
        {
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs> current = FeatureMouseHandler08;
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs> original;
            do
            {
                original = current;
                var reduced = (System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureMouseEventArgs>)Delegate.Remove(original, value);
                current = Interlocked.CompareExchange(ref FeatureMouseHandler08, reduced, original);
            }
            while ((object)current != (object)original);
        }
    }

    /// <summary>
    /// Subscriptions are stored in clusterDoubleClick, while those for
    /// ClusterableCharPinClusterMouseOut go to clusterDoubleClickAlt, so the two cluster hover
    /// events keep separate handler lists.
    /// </summary>
    public event System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseEventArgs> ClusterableCharPinClusterMouseOver
    {
        add
        {
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseEventArgs> current = clusterDoubleClick;
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseEventArgs> original;
            do
            {
                original = current;
                var combined = (System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseEventArgs>)Delegate.Combine(original, value);
                current = Interlocked.CompareExchange(ref clusterDoubleClick, combined, original);
            }
            while ((object)current != (object)original);
        }
        remove
        {
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseEventArgs> current = clusterDoubleClick;
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseEventArgs> original;
            do
            {
                original = current;
                var reduced = (System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseEventArgs>)Delegate.Remove(original, value);
                current = Interlocked.CompareExchange(ref clusterDoubleClick, reduced, original);
            }
            while ((object)current != (object)original);
        }
    }

    public event System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseEventArgs> ClusterableCharPinClusterMouseOut
    {
        add
        {
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseEventArgs> current = clusterDoubleClickAlt;
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseEventArgs> original;
            do
            {
                original = current;
                var combined = (System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseEventArgs>)Delegate.Combine(original, value);
                current = Interlocked.CompareExchange(ref clusterDoubleClickAlt, combined, original);
            }
            while ((object)current != (object)original);
        }
        remove
        {
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseEventArgs> current = clusterDoubleClickAlt;
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseEventArgs> original;
            do
            {
                original = current;
                var reduced = (System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseEventArgs>)Delegate.Remove(original, value);
                current = Interlocked.CompareExchange(ref clusterDoubleClickAlt, reduced, original);
            }
            while ((object)current != (object)original);
        }
    }

    /// <summary>
    /// Click handlers take FeatureClusterMouseClickEventArgs and live in clusterMouseClickHandler2,
    /// with the same compare-and-swap retry as the hover events.
    /// </summary>
    public event System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseClickEventArgs> ClusterableCharPinClusterMouseClick
    {
        add
        {
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseClickEventArgs> current = clusterMouseClickHandler2;
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseClickEventArgs> original;
            do
            {
                original = current;
                var combined = (System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseClickEventArgs>)Delegate.Combine(original, value);
                current = Interlocked.CompareExchange(ref clusterMouseClickHandler2, combined, original);
            }
            while ((object)current != (object)original);
        }
        remove
        {
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseClickEventArgs> current = clusterMouseClickHandler2;
            System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseClickEventArgs> original;
            do
            {
                original = current;
                // A handler that was never added causes no change, and one added twice must be
                // removed twice before it leaves the list.
                var reduced = (System.EventHandler<GoogleMap.FeatureLayers.Events.FeatureClusterMouseClickEventArgs>)Delegate.Remove(original, value);
                current = Interlocked.CompareExchange(ref clusterMouseClickHandler2, reduced, original);
            }
            while ((object)current != (object)original);
        }
    }
}
}
