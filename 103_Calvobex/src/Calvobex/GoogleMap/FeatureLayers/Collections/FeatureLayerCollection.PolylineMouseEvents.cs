/*
 * Exposes five public polyline mouse events on the collection: move, out, over, click and double
 * click. Each event keeps its subscribers in its own delegate field and updates that field without
 * a lock. It builds a new combined or reduced delegate and publishes it with
 * Interlocked.CompareExchange, retrying until no other thread has changed the field in between.
 * All ten accessors share this one loop and differ only in the field and in whether they call
 * Delegate.Combine or Delegate.Remove.
 */
using System;
using System.Threading;
using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
public sealed partial class FeatureLayerCollection
{
    /// <summary>
    /// Subscribers are stored in featureMouseEvent1. PolylineMouseOut and PolylineMouseOver below
    /// use featureMouseEvent2 and featureMouseEvent3, so swapping a field name here would route
    /// handlers to the wrong event.
    /// </summary>
    public event EventHandler<FeatureMouseEventArgs> PolylineMouseMove
    {
        add
        {
            // Takes a snapshot of the current invocation list. After a failed exchange, the loop
            // reuses the value CompareExchange returned instead of reading the field again.
            EventHandler<FeatureMouseEventArgs> eventHandler = this.featureMouseEvent1;
            while (true)
            {
                EventHandler<FeatureMouseEventArgs> eventHandler2 = eventHandler;
                // Delegate.Combine builds a new delegate and leaves the snapshot untouched, so
                // other threads still see a consistent list. With a null snapshot the result is
                // just value, and adding the same handler twice makes it run twice.
                EventHandler<FeatureMouseEventArgs> value2 = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(eventHandler2, value);
                // Writes value2 only if the field still holds the snapshot, and returns whatever
                // the field held. For example, two threads both read null and one swaps in its
                // handler. The other gets that handler back, sees the mismatch and retries by
                // combining onto it.
                eventHandler = Interlocked.CompareExchange(ref this.featureMouseEvent1, value2, eventHandler2);
                // The object cast makes this a reference comparison, matching CompareExchange's
                // own test. Delegate == would instead compare invocation lists by value.
                if ((object)eventHandler == eventHandler2)
                {
                    break;
                }
            }
        }
        // Mirrors add. The retry loop matters here too, since a concurrent add between the read
        // and the exchange would otherwise be lost when the reduced list is written back.
        remove
        {
            EventHandler<FeatureMouseEventArgs> eventHandler = this.featureMouseEvent1;
            while (true)
            {
                EventHandler<FeatureMouseEventArgs> eventHandler2 = eventHandler;
                // Delegate.Remove drops the last occurrence of value. If value is not subscribed,
                // the list comes back unchanged, and removing the sole handler yields null,
                // leaving the field empty.
                EventHandler<FeatureMouseEventArgs> value2 = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(eventHandler2, value);
                eventHandler = Interlocked.CompareExchange(ref this.featureMouseEvent1, value2, eventHandler2);
                if ((object)eventHandler == eventHandler2)
                {
                    break;
                }
            }
        }
    }
    /// <summary>
    /// Uses the same add and remove loop as PolylineMouseMove, backed by featureMouseEvent2.
    /// </summary>
    public event EventHandler<FeatureMouseEventArgs> PolylineMouseOut
    {
        add
        {
            EventHandler<FeatureMouseEventArgs> eventHandler = this.featureMouseEvent2;
            while (true)
            {
                EventHandler<FeatureMouseEventArgs> eventHandler2 = eventHandler;
                EventHandler<FeatureMouseEventArgs> value2 = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(eventHandler2, value);
                eventHandler = Interlocked.CompareExchange(ref this.featureMouseEvent2, value2, eventHandler2);
                if ((object)eventHandler == eventHandler2)
                {
                    break;
                }
            }
        }
        remove
        {
            EventHandler<FeatureMouseEventArgs> eventHandler = this.featureMouseEvent2;
            while (true)
            {
                EventHandler<FeatureMouseEventArgs> eventHandler2 = eventHandler;
                EventHandler<FeatureMouseEventArgs> value2 = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(eventHandler2, value);
                eventHandler = Interlocked.CompareExchange(ref this.featureMouseEvent2, value2, eventHandler2);
                if ((object)eventHandler == eventHandler2)
                {
                    break;
                }
            }
        }
    }
    /// <summary>
    /// Backed by featureMouseEvent3, with the same lock-free retry loop.
    /// </summary>
    public event EventHandler<FeatureMouseEventArgs> PolylineMouseOver
    {
        add
        {
            EventHandler<FeatureMouseEventArgs> eventHandler = this.featureMouseEvent3;
            while (true)
            {
                EventHandler<FeatureMouseEventArgs> eventHandler2 = eventHandler;
                EventHandler<FeatureMouseEventArgs> value2 = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(eventHandler2, value);
                eventHandler = Interlocked.CompareExchange(ref this.featureMouseEvent3, value2, eventHandler2);
                if ((object)eventHandler == eventHandler2)
                {
                    break;
                }
            }
        }
        remove
        {
            EventHandler<FeatureMouseEventArgs> eventHandler = this.featureMouseEvent3;
            while (true)
            {
                EventHandler<FeatureMouseEventArgs> eventHandler2 = eventHandler;
                EventHandler<FeatureMouseEventArgs> value2 = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(eventHandler2, value);
                eventHandler = Interlocked.CompareExchange(ref this.featureMouseEvent3, value2, eventHandler2);
                if ((object)eventHandler == eventHandler2)
                {
                    break;
                }
            }
        }
    }
    /// <summary>
    /// Uses FeatureMouseClickEventArgs rather than FeatureMouseEventArgs, with subscribers stored
    /// in clickHandler.
    /// </summary>
    public event EventHandler<FeatureMouseClickEventArgs> PolylineMouseClick
    {
        add
        {
            EventHandler<FeatureMouseClickEventArgs> eventHandler = this.clickHandler;
            while (true)
            {
                EventHandler<FeatureMouseClickEventArgs> eventHandler2 = eventHandler;
                EventHandler<FeatureMouseClickEventArgs> value2 = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Combine(eventHandler2, value);
                eventHandler = Interlocked.CompareExchange(ref this.clickHandler, value2, eventHandler2);
                if ((object)eventHandler == eventHandler2)
                {
                    break;
                }
            }
        }
        remove
        {
            EventHandler<FeatureMouseClickEventArgs> eventHandler = this.clickHandler;
            while (true)
            {
                EventHandler<FeatureMouseClickEventArgs> eventHandler2 = eventHandler;
                EventHandler<FeatureMouseClickEventArgs> value2 = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Remove(eventHandler2, value);
                eventHandler = Interlocked.CompareExchange(ref this.clickHandler, value2, eventHandler2);
                if ((object)eventHandler == eventHandler2)
                {
                    break;
                }
            }
        }
    }
    /// <summary>
    /// Double-click subscribers live in doubleClickHandler and are added and removed with the same
    /// compare-and-swap retry.
    /// </summary>
    public event EventHandler<FeatureMouseDoubleClickEventArgs> PolylineMouseDoubleClick
    {
        add
        {
            EventHandler<FeatureMouseDoubleClickEventArgs> eventHandler = this.doubleClickHandler;
            while (true)
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> eventHandler2 = eventHandler;
                EventHandler<FeatureMouseDoubleClickEventArgs> value2 = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Combine(eventHandler2, value);
                eventHandler = Interlocked.CompareExchange(ref this.doubleClickHandler, value2, eventHandler2);
                if ((object)eventHandler == eventHandler2)
                {
                    break;
                }
            }
        }
        remove
        {
            EventHandler<FeatureMouseDoubleClickEventArgs> eventHandler = this.doubleClickHandler;
            while (true)
            {
                EventHandler<FeatureMouseDoubleClickEventArgs> eventHandler2 = eventHandler;
                EventHandler<FeatureMouseDoubleClickEventArgs> value2 = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Remove(eventHandler2, value);
                eventHandler = Interlocked.CompareExchange(ref this.doubleClickHandler, value2, eventHandler2);
                if ((object)eventHandler == eventHandler2)
                {
                    break;
                }
            }
        }
    }
}
}
