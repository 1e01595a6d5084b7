/*
 * Exposes five public events on the collection: ball-pin drag and drag end, and clustering begin,
 * clustering end and cluster mouse click for clusterable ball pins. Each event has hand-written
 * add and remove accessors over its own delegate field. Every accessor runs the same lock-free
 * retry loop. It reads the field, builds a new combined or reduced delegate, and publishes it with
 * Interlocked.CompareExchange only if the field still holds what was read.
 */
using System;
using System.Threading;
using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections;

public sealed partial class FeatureLayerCollection
{
    /// <summary>
    /// Delegates are immutable, so adding a handler builds a new multicast instance rather than
    /// changing one another thread may be invoking.
    /// </summary>
    public event EventHandler<FeatureDragEventArgs> BallPinDrag
    {
        add
        {
            // The field is read once here; later iterations reuse the value CompareExchange
            // reports instead of reading the field again.
            EventHandler<FeatureDragEventArgs> current = ballPinDragHandler;
            EventHandler<FeatureDragEventArgs> previous;
            do
            {
                previous = current;
                // Delegate.Combine returns previous when value is null, and value when previous is
                // null, so the first subscriber simply becomes the field.
                EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(previous, value);
                // The write happens only if the field still equals previous, and the call returns
                // whatever it found. Example: threads A and B both read null. A stores its handler
                // first, so B gets A's handler back, sees it differs from null, and combines onto
                // it on the next pass.
                current = Interlocked.CompareExchange(ref ballPinDragHandler, updated, previous);
            }
            while (current != previous);
        }
        remove
        {
            EventHandler<FeatureDragEventArgs> current = ballPinDragHandler;
            EventHandler<FeatureDragEventArgs> previous;
            do
            {
                previous = current;
                // Remove drops the last occurrence of value. If value was never added, the result
                // equals previous. Removing the only handler leaves null.
                EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(previous, value);
                current = Interlocked.CompareExchange(ref ballPinDragHandler, updated, previous);
            }
            while (current != previous);
        }
    }

    /// <summary>
    /// Uses the same compare-and-swap loop over a separate field, so drag and drag-end
    /// subscriptions never contend with each other.
    /// </summary>
    public event EventHandler<FeatureDragEventArgs> BallPinDragEnd
    {
        add
        {
            EventHandler<FeatureDragEventArgs> current = ballPinDragEndHandler;
            EventHandler<FeatureDragEventArgs> previous;
            do
            {
                previous = current;
                EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(previous, value);
                current = Interlocked.CompareExchange(ref ballPinDragEndHandler, updated, previous);
            }
            while (current != previous);
        }
        remove
        {
            EventHandler<FeatureDragEventArgs> current = ballPinDragEndHandler;
            EventHandler<FeatureDragEventArgs> previous;
            do
            {
                previous = current;
                EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(previous, value);
                current = Interlocked.CompareExchange(ref ballPinDragEndHandler, updated, previous);
            }
            while (current != previous);
        }
    }

    /// <summary>
    /// Both accessors below must name the same field, clusterHovered, or removing a handler would
    /// miss the list it was added to.
    /// </summary>
    public event EventHandler<FeatureClusteringEventArgs> ClusterableBallPinClusteringBegin
    {
        add
        {
            EventHandler<FeatureClusteringEventArgs> current = clusterHovered;
            EventHandler<FeatureClusteringEventArgs> previous;
            do
            {
                previous = current;
                EventHandler<FeatureClusteringEventArgs> updated = (EventHandler<FeatureClusteringEventArgs>)Delegate.Combine(previous, value);
                current = Interlocked.CompareExchange(ref clusterHovered, updated, previous);
            }
            while (current != previous);
        }
        remove
        {
            EventHandler<FeatureClusteringEventArgs> current = clusterHovered;
            EventHandler<FeatureClusteringEventArgs> previous;
            do
            {
                previous = current;
                EventHandler<FeatureClusteringEventArgs> updated = (EventHandler<FeatureClusteringEventArgs>)Delegate.Remove(previous, value);
                current = Interlocked.CompareExchange(ref clusterHovered, updated, previous);
            }
            while (current != previous);
        }
    }

    /// <summary>
    /// Subscribers to this event are held in ballPinClustering for both add and remove.
    /// </summary>
    public event EventHandler<FeatureClusteringEventArgs> ClusterableBallPinClusteringEnd
    {
        add
        {
            EventHandler<FeatureClusteringEventArgs> current = ballPinClustering;
            EventHandler<FeatureClusteringEventArgs> previous;
            do
            {
                previous = current;
                EventHandler<FeatureClusteringEventArgs> updated = (EventHandler<FeatureClusteringEventArgs>)Delegate.Combine(previous, value);
                current = Interlocked.CompareExchange(ref ballPinClustering, updated, previous);
            }
            while (current != previous);
        }
        remove
        {
            EventHandler<FeatureClusteringEventArgs> current = ballPinClustering;
            EventHandler<FeatureClusteringEventArgs> previous;
            do
            {
                previous = current;
                EventHandler<FeatureClusteringEventArgs> updated = (EventHandler<FeatureClusteringEventArgs>)Delegate.Remove(previous, value);
                current = Interlocked.CompareExchange(ref ballPinClustering, updated, previous);
            }
            while (current != previous);
        }
    }

    public event EventHandler<FeatureClusterMouseClickEventArgs> ClusterableBallPinClusterMouseClick
    {
        add
        {
            EventHandler<FeatureClusterMouseClickEventArgs> current = clusterableBallPinClusterMouseClickHandler;
            EventHandler<FeatureClusterMouseClickEventArgs> previous;
            do
            {
                previous = current;
                EventHandler<FeatureClusterMouseClickEventArgs> updated = (EventHandler<FeatureClusterMouseClickEventArgs>)Delegate.Combine(previous, value);
                current = Interlocked.CompareExchange(ref clusterableBallPinClusterMouseClickHandler, updated, previous);
            }
            while (current != previous);
        }
        // Removal retries like adding, so an unsubscribe racing a subscribe on another thread
        // still ends with both changes applied.
        remove
        {
            EventHandler<FeatureClusterMouseClickEventArgs> current = clusterableBallPinClusterMouseClickHandler;
            EventHandler<FeatureClusterMouseClickEventArgs> previous;
            do
            {
                previous = current;
                EventHandler<FeatureClusterMouseClickEventArgs> updated = (EventHandler<FeatureClusterMouseClickEventArgs>)Delegate.Remove(previous, value);
                current = Interlocked.CompareExchange(ref clusterableBallPinClusterMouseClickHandler, updated, previous);
            }
            while (current != previous);
        }
    }
}
