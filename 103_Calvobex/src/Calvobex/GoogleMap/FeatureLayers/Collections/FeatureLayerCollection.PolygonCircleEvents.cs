/*
 * Exposes one polygon drag-end event and four circle pointer events (move, out, over and click) on
 * the collection, each backed by its own delegate field. Every add and remove accessor updates its
 * field with the same lock-free compare-and-swap loop, so handlers subscribed or unsubscribed from
 * different threads at once are not lost. The accessors need no particular call order and share no
 * state beyond their own field.
 */
using System;
using System.Threading;
using Calvobex.GoogleMap.FeatureLayers.Events;


namespace Calvobex.GoogleMap.FeatureLayers.Collections;

public sealed partial class FeatureLayerCollection
{
    // Polygon Events
    public event EventHandler<FeatureDragEventArgs> PolygonDragEnd
    {
        // Subscribes by swapping in a new combined delegate; a handler added twice is kept twice
        // and runs twice.
        add
        {
            // Snapshot of the field; the loop succeeds only if the field still holds this exact
            // value when it writes.
            EventHandler<FeatureDragEventArgs> current = featureDragEvent16;
            EventHandler<FeatureDragEventArgs> previous;
            do
            {
                previous = current;
                // Delegates are immutable, so Combine builds a new list and leaves previous
                // untouched; if previous is null the result is just value, and if value is null
                // the result is previous.
                var combined = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(previous, value);
                // The field takes combined only if it still equals previous, and the call returns
                // whatever it found. For example, this thread reads null, another thread stores
                // h1, then this exchange returns h1; since h1 differs from null the loop runs
                // again and combines h1 with value.
                current = Interlocked.CompareExchange(ref featureDragEvent16, combined, previous);
            }
            while (current != previous);
        }
        // Unsubscribes with the same retry loop as add.
        remove
        {
            EventHandler<FeatureDragEventArgs> current = featureDragEvent16;
            EventHandler<FeatureDragEventArgs> previous;
            do
            {
                previous = current;
                // Remove drops the last occurrence of value; if value is not subscribed it returns
                // previous unchanged and the exchange succeeds at once. Removing the only handler
                // leaves null.
                var remaining = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(previous, value);
                current = Interlocked.CompareExchange(ref featureDragEvent16, remaining, previous);
            }
            while (current != previous);
        }
    }

    // Circle Events
    public event EventHandler<FeatureMouseEventArgs> CircleMouseMove
    {
        // Same compare-and-swap pattern as the polygon drag-end event, applied to the circle move
        // field.
        add
        {
            EventHandler<FeatureMouseEventArgs> current = circleMouseMoveHandler;
            EventHandler<FeatureMouseEventArgs> previous;
            do
            {
                previous = current;
                var combined = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
                current = Interlocked.CompareExchange(ref circleMouseMoveHandler, combined, previous);
            }
            while (current != previous);
        }
        // Mirrors the add loop, using Remove instead of Combine.
        remove
        {
            EventHandler<FeatureMouseEventArgs> current = circleMouseMoveHandler;
            EventHandler<FeatureMouseEventArgs> previous;
            do
            {
                previous = current;
                var remaining = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
                current = Interlocked.CompareExchange(ref circleMouseMoveHandler, remaining, previous);
            }
            while (current != previous);
        }
    }

    /// <summary>
    /// Same pattern for the circle mouse-out field.
    /// </summary>
    public event EventHandler<FeatureMouseEventArgs> CircleMouseOut
    {
        add
        {
            EventHandler<FeatureMouseEventArgs> current = circleMouseOutHandler;
            EventHandler<FeatureMouseEventArgs> previous;
            do
            {
                previous = current;
                var combined = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
                current = Interlocked.CompareExchange(ref circleMouseOutHandler, combined, previous);
            }
            while (current != previous);
        }
        remove
        {
            EventHandler<FeatureMouseEventArgs> current = circleMouseOutHandler;
            EventHandler<FeatureMouseEventArgs> previous;
            do
            {
                previous = current;
                var remaining = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
                current = Interlocked.CompareExchange(ref circleMouseOutHandler, remaining, previous);
            }
            while (current != previous);
        }
    }

    /// <summary>
    /// Same pattern for the circle mouse-over field.
    /// </summary>
    public event EventHandler<FeatureMouseEventArgs> CircleMouseOver
    {
        add
        {
            EventHandler<FeatureMouseEventArgs> current = circleMouseOverHandler;
            EventHandler<FeatureMouseEventArgs> previous;
            do
            {
                previous = current;
                var combined = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
                current = Interlocked.CompareExchange(ref circleMouseOverHandler, combined, previous);
            }
            while (current != previous);
        }
        remove
        {
            EventHandler<FeatureMouseEventArgs> current = circleMouseOverHandler;
            EventHandler<FeatureMouseEventArgs> previous;
            do
            {
                previous = current;
                var remaining = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
                current = Interlocked.CompareExchange(ref circleMouseOverHandler, remaining, previous);
            }
            while (current != previous);
        }
    }

    /// <summary>
    /// Same pattern, but handlers receive click arguments rather than plain mouse arguments.
    /// </summary>
    public event EventHandler<FeatureMouseClickEventArgs> CircleMouseClick
    {
        add
        {
            EventHandler<FeatureMouseClickEventArgs> current = circleMouseClickHandler;
            EventHandler<FeatureMouseClickEventArgs> previous;
            do
            {
                previous = current;
                var combined = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Combine(previous, value);
                current = Interlocked.CompareExchange(ref circleMouseClickHandler, combined, previous);
            }
            while (current != previous);
        }
        // Mirrors the click add loop; removing a handler that was never added leaves the field as
        // it was.
        remove
        {
            EventHandler<FeatureMouseClickEventArgs> current = circleMouseClickHandler;
            EventHandler<FeatureMouseClickEventArgs> previous;
            do
            {
                previous = current;
                var remaining = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Remove(previous, value);
                current = Interlocked.CompareExchange(ref circleMouseClickHandler, remaining, previous);
            }
            while (current != previous);
        }
    }
}
