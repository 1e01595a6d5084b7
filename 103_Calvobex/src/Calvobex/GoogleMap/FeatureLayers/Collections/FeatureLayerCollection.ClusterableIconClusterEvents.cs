/*
 * Exposes five public events of the feature layer collection, each stored in its own delegate
 * field, and updates those fields without locks. Every add and remove accessor reads the field,
 * builds a new combined or reduced delegate from that snapshot, and publishes it with
 * Interlocked.CompareExchange. If another thread changed the field in between, the accessor
 * retries from the newer value. Because delegates are immutable, concurrent subscribers and
 * unsubscribers do not lose each other's updates.
 */
using System;
using System.Threading;
using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
  public sealed partial class FeatureLayerCollection
  {
    /// <summary>
    /// The add and remove accessors run the same loop and differ only in using Delegate.Combine or
    /// Delegate.Remove.
    /// </summary>
    public event EventHandler<FeatureClusteringEventArgs> ClusterableIconClusteringEnd
    {
      add
      {
        // The field is read once before the loop. On a retry, current already holds the value
        // CompareExchange found, so no fresh read is needed.
        EventHandler<FeatureClusteringEventArgs> current = clusteringEndHandler;
        EventHandler<FeatureClusteringEventArgs> previous;
        do
        {
          previous = current;
          // Delegate.Combine returns value when previous is null, so the first subscriber becomes
          // the whole invocation list. A null value leaves previous unchanged.
          EventHandler<FeatureClusteringEventArgs> combined = (EventHandler<FeatureClusteringEventArgs>)Delegate.Combine(previous, value);
          // CompareExchange writes combined only if the field still equals previous, and it
          // returns what it found. For example, if another thread installed a two-handler list in
          // the meantime, current differs from previous and the loop recombines from that list.
          current = Interlocked.CompareExchange(ref clusteringEndHandler, combined, previous);
        }
        while (current != previous);
      }
      remove
      {
        EventHandler<FeatureClusteringEventArgs> current = clusteringEndHandler;
        EventHandler<FeatureClusteringEventArgs> previous;
        do
        {
          previous = current;
          // Removing the only handler yields null. Removing a handler that is not present returns
          // previous itself, so the exchange succeeds and nothing changes.
          EventHandler<FeatureClusteringEventArgs> reduced = (EventHandler<FeatureClusteringEventArgs>)Delegate.Remove(previous, value);
          current = Interlocked.CompareExchange(ref clusteringEndHandler, reduced, previous);
        }
        while (current != previous);
      }
    }

    /// <summary>
    /// Uses the same compare-and-swap pattern over the clusterMouseClickHandler field.
    /// </summary>
    public event EventHandler<FeatureClusterMouseClickEventArgs> ClusterableIconClusterMouseClick
    {
      add
      {
        EventHandler<FeatureClusterMouseClickEventArgs> current = clusterMouseClickHandler;
        EventHandler<FeatureClusterMouseClickEventArgs> previous;
        do
        {
          previous = current;
          EventHandler<FeatureClusterMouseClickEventArgs> combined = (EventHandler<FeatureClusterMouseClickEventArgs>)Delegate.Combine(previous, value);
          current = Interlocked.CompareExchange(ref clusterMouseClickHandler, combined, previous);
        }
        while (current != previous);
      }
      remove
      {
        EventHandler<FeatureClusterMouseClickEventArgs> current = clusterMouseClickHandler;
        EventHandler<FeatureClusterMouseClickEventArgs> previous;
        do
        {
          previous = current;
          EventHandler<FeatureClusterMouseClickEventArgs> reduced = (EventHandler<FeatureClusterMouseClickEventArgs>)Delegate.Remove(previous, value);
          current = Interlocked.CompareExchange(ref clusterMouseClickHandler, reduced, previous);
        }
        while (current != previous);
      }
    }

    /// <summary>
    /// Stores its handlers in the clusterClick field, using the same loop.
    /// </summary>
    public event EventHandler<FeatureClusterMouseEventArgs> ClusterableIconClusterMouseOver
    {
      add
      {
        EventHandler<FeatureClusterMouseEventArgs> current = clusterClick;
        EventHandler<FeatureClusterMouseEventArgs> previous;
        do
        {
          previous = current;
          EventHandler<FeatureClusterMouseEventArgs> combined = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Combine(previous, value);
          current = Interlocked.CompareExchange(ref clusterClick, combined, previous);
        }
        while (current != previous);
      }
      remove
      {
        EventHandler<FeatureClusterMouseEventArgs> current = clusterClick;
        EventHandler<FeatureClusterMouseEventArgs> previous;
        do
        {
          previous = current;
          EventHandler<FeatureClusterMouseEventArgs> reduced = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Remove(previous, value);
          current = Interlocked.CompareExchange(ref clusterClick, reduced, previous);
        }
        while (current != previous);
      }
    }

    /// <summary>
    /// Stores its handlers in clusterClickAlt. This event shares its argument type with the one
    /// above but keeps a separate field, so each has its own subscribers.
    /// </summary>
    public event EventHandler<FeatureClusterMouseEventArgs> ClusterableIconClusterMouseOut
    {
      add
      {
        EventHandler<FeatureClusterMouseEventArgs> current = clusterClickAlt;
        EventHandler<FeatureClusterMouseEventArgs> previous;
        do
        {
          previous = current;
          EventHandler<FeatureClusterMouseEventArgs> combined = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Combine(previous, value);
          current = Interlocked.CompareExchange(ref clusterClickAlt, combined, previous);
        }
        while (current != previous);
      }
      remove
      {
        EventHandler<FeatureClusterMouseEventArgs> current = clusterClickAlt;
        EventHandler<FeatureClusterMouseEventArgs> previous;
        do
        {
          previous = current;
          // Delegate.Remove drops the last matching occurrence. For example, with A+B+A
          // subscribed, removing A leaves A+B, so a handler added twice must be removed twice.
          EventHandler<FeatureClusterMouseEventArgs> reduced = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Remove(previous, value);
          current = Interlocked.CompareExchange(ref clusterClickAlt, reduced, previous);
        }
        while (current != previous);
      }
    }

    /// <summary>
    /// Takes FeatureMouseEventArgs rather than a cluster argument type and keeps its handlers in
    /// FeatureMouseHandler03.
    /// </summary>
    public event EventHandler<FeatureMouseEventArgs> ClusterableIconMouseOver
    {
      add
      {
        EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler03;
        EventHandler<FeatureMouseEventArgs> previous;
        do
        {
          previous = current;
          EventHandler<FeatureMouseEventArgs> combined = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(previous, value);
          current = Interlocked.CompareExchange(ref FeatureMouseHandler03, combined, previous);
        }
        while (current != previous);
      }
      remove
      {
        EventHandler<FeatureMouseEventArgs> current = FeatureMouseHandler03;
        EventHandler<FeatureMouseEventArgs> previous;
        do
        {
          previous = current;
          // The loop exits only once the swap lands on an unchanged field, so a concurrent add is
          // not overwritten by this removal.
          EventHandler<FeatureMouseEventArgs> reduced = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(previous, value);
          current = Interlocked.CompareExchange(ref FeatureMouseHandler03, reduced, previous);
        }
        while (current != previous);
      }
    }
  }
}
