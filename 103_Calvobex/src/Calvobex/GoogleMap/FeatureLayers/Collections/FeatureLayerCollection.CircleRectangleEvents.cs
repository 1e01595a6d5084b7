/*
 * Exposes circle double-click, drag-start, drag and drag-end events and a rectangle mouse-move
 * event, each stored in a private delegate field of the collection. Every add and remove accessor
 * updates its field with the same lock-free compare-and-swap loop. The loop reads the current
 * delegate, builds a combined or reduced one, and publishes it only if the field still holds what
 * was read. If another thread changed the field in between, the loop retries with the newer value,
 * so simultaneous subscriptions are not lost. Raising the events is not done here.
 */
using System;
using System.Threading;
using Calvobex.GoogleMap.FeatureLayers.Events;
namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
  public sealed partial class FeatureLayerCollection
  {
    /// <summary>
    /// Subscribers are kept in circleMouseDoubleClickHandler; the accessors below replace the
    /// default compiler-generated ones with an explicit atomic update.
    /// </summary>
    public event EventHandler<FeatureMouseDoubleClickEventArgs> CircleMouseDoubleClick
    {
      add
      {
        // Take a snapshot first; delegates are immutable, so every change builds a new instance
        // and never edits the one other threads may be invoking.
        EventHandler<FeatureMouseDoubleClickEventArgs> current = this.circleMouseDoubleClickHandler;
        EventHandler<FeatureMouseDoubleClickEventArgs> eventHandler;
        do
        {
          eventHandler = current;
          // Combine appends value to the invocation list. A null field gives value alone, and a
          // null value gives the snapshot back unchanged.
          EventHandler<FeatureMouseDoubleClickEventArgs> updated = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Combine(eventHandler, value);
          // CompareExchange stores updated only if the field still equals the snapshot, and it
          // returns whatever the field held. For example, if thread A reads {h1} and thread B
          // publishes {h1,h2} first, A gets {h1,h2} back, which does not match, so A repeats with
          // {h1,h2} and ends with {h1,h2,h3}.
          current = Interlocked.CompareExchange<EventHandler<FeatureMouseDoubleClickEventArgs>>(ref this.circleMouseDoubleClickHandler, updated, eventHandler);
        }
        while (current != eventHandler);
      }
      // Removal uses the same retry loop so it cannot overwrite a handler added concurrently.
      remove
      {
        EventHandler<FeatureMouseDoubleClickEventArgs> current = this.circleMouseDoubleClickHandler;
        EventHandler<FeatureMouseDoubleClickEventArgs> eventHandler;
        do
        {
          eventHandler = current;
          // Remove drops the last matching occurrence only, so a handler added twice must be
          // removed twice. Removing the sole handler leaves null, and removing an absent handler
          // leaves the list as it was.
          EventHandler<FeatureMouseDoubleClickEventArgs> updated = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Remove(eventHandler, value);
          current = Interlocked.CompareExchange<EventHandler<FeatureMouseDoubleClickEventArgs>>(ref this.circleMouseDoubleClickHandler, updated, eventHandler);
        }
        while (current != eventHandler);
      }
    }
    /// <summary>
    /// Same pattern as above, with circleDragStartHandler as the backing field.
    /// </summary>
    public event EventHandler<FeatureDragEventArgs> CircleDragStart
    {
      add
      {
        EventHandler<FeatureDragEventArgs> current = this.circleDragStartHandler;
        EventHandler<FeatureDragEventArgs> eventHandler;
        do
        {
          eventHandler = current;
          EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(eventHandler, value);
          current = Interlocked.CompareExchange<EventHandler<FeatureDragEventArgs>>(ref this.circleDragStartHandler, updated, eventHandler);
        }
        while (current != eventHandler);
      }
      remove
      {
        EventHandler<FeatureDragEventArgs> current = this.circleDragStartHandler;
        EventHandler<FeatureDragEventArgs> eventHandler;
        do
        {
          eventHandler = current;
          EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(eventHandler, value);
          current = Interlocked.CompareExchange<EventHandler<FeatureDragEventArgs>>(ref this.circleDragStartHandler, updated, eventHandler);
        }
        while (current != eventHandler);
      }
    }
    /// <summary>
    /// Shares FeatureDragEventArgs with the start and end events but uses its own field,
    /// circleDragHandler, so each of the three keeps a separate invocation list.
    /// </summary>
    public event EventHandler<FeatureDragEventArgs> CircleDrag
    {
      add
      {
        EventHandler<FeatureDragEventArgs> current = this.circleDragHandler;
        EventHandler<FeatureDragEventArgs> eventHandler;
        do
        {
          eventHandler = current;
          EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(eventHandler, value);
          current = Interlocked.CompareExchange<EventHandler<FeatureDragEventArgs>>(ref this.circleDragHandler, updated, eventHandler);
        }
        while (current != eventHandler);
      }
      remove
      {
        EventHandler<FeatureDragEventArgs> current = this.circleDragHandler;
        EventHandler<FeatureDragEventArgs> eventHandler;
        do
        {
          eventHandler = current;
          EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(eventHandler, value);
          current = Interlocked.CompareExchange<EventHandler<FeatureDragEventArgs>>(ref this.circleDragHandler, updated, eventHandler);
        }
        while (current != eventHandler);
      }
    }
    /// <summary>
    /// Uses the same loop on circleDragEndHandler.
    /// </summary>
    public event EventHandler<FeatureDragEventArgs> CircleDragEnd
    {
      add
      {
        EventHandler<FeatureDragEventArgs> current = this.circleDragEndHandler;
        EventHandler<FeatureDragEventArgs> eventHandler;
        do
        {
          eventHandler = current;
          EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(eventHandler, value);
          current = Interlocked.CompareExchange<EventHandler<FeatureDragEventArgs>>(ref this.circleDragEndHandler, updated, eventHandler);
        }
        while (current != eventHandler);
      }
      remove
      {
        EventHandler<FeatureDragEventArgs> current = this.circleDragEndHandler;
        EventHandler<FeatureDragEventArgs> eventHandler;
        do
        {
          eventHandler = current;
          EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(eventHandler, value);
          current = Interlocked.CompareExchange<EventHandler<FeatureDragEventArgs>>(ref this.circleDragEndHandler, updated, eventHandler);
        }
        while (current != eventHandler);
      }
    }
    /// <summary>
    /// Handlers for this event are stored in the featureMouseDown field rather than a
    /// rectangle-specific field, so anything that invokes featureMouseDown reaches them.
    /// </summary>
    public event EventHandler<FeatureMouseEventArgs> RectangleMouseMove
    {
      add
      {
        // Same compare-and-swap loop as the circle events, differing only in the field and the
        // argument type.
        EventHandler<FeatureMouseEventArgs> current = this.featureMouseDown;
        EventHandler<FeatureMouseEventArgs> eventHandler;
        do
        {
          eventHandler = current;
          EventHandler<FeatureMouseEventArgs> updated = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(eventHandler, value);
          current = Interlocked.CompareExchange<EventHandler<FeatureMouseEventArgs>>(ref this.featureMouseDown, updated, eventHandler);
        }
        while (current != eventHandler);
      }
      remove
      {
        EventHandler<FeatureMouseEventArgs> current = this.featureMouseDown;
        EventHandler<FeatureMouseEventArgs> eventHandler;
        do
        {
          eventHandler = current;
          EventHandler<FeatureMouseEventArgs> updated = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(eventHandler, value);
          current = Interlocked.CompareExchange<EventHandler<FeatureMouseEventArgs>>(ref this.featureMouseDown, updated, eventHandler);
        }
        while (current != eventHandler);
      }
    }
  }
}
