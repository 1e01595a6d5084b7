/*
 * Adds five events to the partial FeatureLayerCollection: BubblePin double-click, the three
 * BubblePin drag stages, and the start of clustering. Each event has explicit add and remove
 * accessors that keep its subscribers in a private delegate field of the class. Every accessor
 * updates that field with a lock-free compare-and-swap loop, so handlers added or removed from
 * several threads at once are not lost.
 */
using Calvobex.GoogleMap.FeatureLayers.Events;
using System;
using System.Threading;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
public sealed partial class FeatureLayerCollection
{
/// <summary>
/// Subscribers are kept in bubblePinMouseDoubleClickHandler, and a null field means there are no
/// subscribers.
/// </summary>
public event EventHandler<FeatureMouseDoubleClickEventArgs> BubblePinMouseDoubleClick
{
add
{
EventHandler<FeatureMouseDoubleClickEventArgs> eventHandler2;
// Take a snapshot of the current list. Delegates are immutable, so each pass builds a new delegate
// from this snapshot and the field is never changed in place.
EventHandler<FeatureMouseDoubleClickEventArgs> eventHandler = this.bubblePinMouseDoubleClickHandler;
do
{
eventHandler2 = eventHandler;
// Combining with a null snapshot returns value itself, so the first subscriber becomes the whole
// list.
EventHandler<FeatureMouseDoubleClickEventArgs> value2 = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Combine(eventHandler2, value);
// CompareExchange stores value2 only if the field still equals the snapshot, and it returns what
// the field held. Example: thread A reads list L, then thread B stores L+h. A's exchange sees L+h
// rather than L, so it writes nothing, and the loop repeats with L+h, which keeps B's handler.
eventHandler = Interlocked.CompareExchange(ref this.bubblePinMouseDoubleClickHandler, value2, eventHandler2);
}
while (eventHandler != eventHandler2);
}
remove
{
EventHandler<FeatureMouseDoubleClickEventArgs> eventHandler2;
EventHandler<FeatureMouseDoubleClickEventArgs> eventHandler = this.bubblePinMouseDoubleClickHandler;
do
{
eventHandler2 = eventHandler;
// Remove drops the last occurrence of value. If value is not subscribed, the snapshot comes back
// unchanged, and removing the only handler yields null.
EventHandler<FeatureMouseDoubleClickEventArgs> value2 = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Remove(eventHandler2, value);
eventHandler = Interlocked.CompareExchange(ref this.bubblePinMouseDoubleClickHandler, value2, eventHandler2);
}
while (eventHandler != eventHandler2);
}
}

/// <summary>
///   This event occurs when the dragging operation on a BubblePin object is about to start.
/// </summary>
public event EventHandler<FeatureDragEventArgs> BubblePinDragStart
{
// This uses the same compare-and-swap pattern as above, on bubblePinDragStartHandler.
add
{
EventHandler<FeatureDragEventArgs> eventHandler2;
EventHandler<FeatureDragEventArgs> eventHandler = this.bubblePinDragStartHandler;
do
{
eventHandler2 = eventHandler;
EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(eventHandler2, value);
eventHandler = Interlocked.CompareExchange(ref this.bubblePinDragStartHandler, value2, eventHandler2);
}
while (eventHandler != eventHandler2);
}
remove
{
EventHandler<FeatureDragEventArgs> eventHandler2;
EventHandler<FeatureDragEventArgs> eventHandler = this.bubblePinDragStartHandler;
do
{
eventHandler2 = eventHandler;
EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(eventHandler2, value);
eventHandler = Interlocked.CompareExchange(ref this.bubblePinDragStartHandler, value2, eventHandler2);
}
while (eventHandler != eventHandler2);
}
}

/// <summary>
///   This event occurs during the dragging operation on a BubblePin object.
/// </summary>
public event EventHandler<FeatureDragEventArgs> BubblePinDrag
{
// This uses the same pattern on bubblePinDragHandler.
add
{
EventHandler<FeatureDragEventArgs> eventHandler2;
EventHandler<FeatureDragEventArgs> eventHandler = this.bubblePinDragHandler;
do
{
eventHandler2 = eventHandler;
EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(eventHandler2, value);
eventHandler = Interlocked.CompareExchange(ref this.bubblePinDragHandler, value2, eventHandler2);
}
while (eventHandler != eventHandler2);
}
remove
{
EventHandler<FeatureDragEventArgs> eventHandler2;
EventHandler<FeatureDragEventArgs> eventHandler = this.bubblePinDragHandler;
do
{
eventHandler2 = eventHandler;
EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(eventHandler2, value);
eventHandler = Interlocked.CompareExchange(ref this.bubblePinDragHandler, value2, eventHandler2);
}
while (eventHandler != eventHandler2);
}
}

/// <summary>
///   This event occurs when the dragging operation on a BubblePin object is completed.
/// </summary>
public event EventHandler<FeatureDragEventArgs> BubblePinDragEnd
{
// This uses the same pattern on bubblePinDragEndHandler.
add
{
EventHandler<FeatureDragEventArgs> eventHandler2;
EventHandler<FeatureDragEventArgs> eventHandler = this.bubblePinDragEndHandler;
do
{
eventHandler2 = eventHandler;
EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(eventHandler2, value);
eventHandler = Interlocked.CompareExchange(ref this.bubblePinDragEndHandler, value2, eventHandler2);
}
while (eventHandler != eventHandler2);
}
remove
{
EventHandler<FeatureDragEventArgs> eventHandler2;
EventHandler<FeatureDragEventArgs> eventHandler = this.bubblePinDragEndHandler;
do
{
eventHandler2 = eventHandler;
EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(eventHandler2, value);
eventHandler = Interlocked.CompareExchange(ref this.bubblePinDragEndHandler, value2, eventHandler2);
}
while (eventHandler != eventHandler2);
}
}

/// <summary>
/// Subscribers to this event are stored in the clusterExpanded field, so whatever invokes that
/// field notifies them.
/// </summary>
public event EventHandler<FeatureClusteringEventArgs> ClusterableBubblePinClusteringBegin
{
add
{
EventHandler<FeatureClusteringEventArgs> eventHandler2;
EventHandler<FeatureClusteringEventArgs> eventHandler = this.clusterExpanded;
do
{
eventHandler2 = eventHandler;
EventHandler<FeatureClusteringEventArgs> value2 = (EventHandler<FeatureClusteringEventArgs>)Delegate.Combine(eventHandler2, value);
eventHandler = Interlocked.CompareExchange(ref this.clusterExpanded, value2, eventHandler2);
}
while (eventHandler != eventHandler2);
}
remove
{
EventHandler<FeatureClusteringEventArgs> eventHandler2;
EventHandler<FeatureClusteringEventArgs> eventHandler = this.clusterExpanded;
do
{
eventHandler2 = eventHandler;
EventHandler<FeatureClusteringEventArgs> value2 = (EventHandler<FeatureClusteringEventArgs>)Delegate.Remove(eventHandler2, value);
// On success the exchange returns the snapshot itself, which ends the loop. A mismatch means
// another thread changed the list, and the removal is retried against the newer list.
eventHandler = Interlocked.CompareExchange(ref this.clusterExpanded, value2, eventHandler2);
}
while (eventHandler != eventHandler2);
}
}
}
}
