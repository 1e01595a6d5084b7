/*
 * Provides five public events on the collection: double-click, drag start, drag and drag end for
 * clusterable dot pins, and mouse-over for icon pins, each with its own backing delegate field.
 * Every add and remove accessor uses the same lock-free pattern. It snapshots the field, builds a
 * new combined or reduced delegate, and publishes it with Interlocked.CompareExchange, retrying if
 * another thread changed the field in between. Because delegates are immutable, a reader that
 * copies a field sees a complete list.
 */
using Calvobex.GoogleMap.FeatureLayers.Events;
using System;
using System.Collections.Generic;
using System.Threading;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
	public sealed partial class FeatureLayerCollection
	{
		/// <summary>
		/// Subscribing the same handler twice stores it twice, so it runs twice per raise, and
		/// unsubscribing removes one occurrence.
		/// </summary>
		public event EventHandler<FeatureMouseDoubleClickEventArgs> ClusterableDotPinMouseDoubleClick
		{
			add
			{
				// Snapshot of the current list; on a retry the loop reuses the value
				// CompareExchange returned instead of rereading the field.
				EventHandler<FeatureMouseDoubleClickEventArgs> handler = this.featureMouseDoubleClickEvent86;
				EventHandler<FeatureMouseDoubleClickEventArgs> eventHandler;
				do
				{
					eventHandler = handler;
					// Combine builds a new delegate and leaves the snapshot untouched; with a null
					// field it yields value, so the first subscriber becomes the whole list.
					EventHandler<FeatureMouseDoubleClickEventArgs> value2 = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Combine(eventHandler, value);
					// Stores value2 only if the field still holds the snapshot, and returns what
					// it held. For example, A snapshots S and B publishes S+b, so A's exchange
					// returns S+b. The check fails and A recombines onto S+b, so B's handler is
					// kept.
					handler = Interlocked.CompareExchange(ref this.featureMouseDoubleClickEvent86, value2, eventHandler);
				}
				while ((object)handler != eventHandler);
			}
			remove
			{
				EventHandler<FeatureMouseDoubleClickEventArgs> handler = this.featureMouseDoubleClickEvent86;
				EventHandler<FeatureMouseDoubleClickEventArgs> eventHandler;
				do
				{
					eventHandler = handler;
					// Remove drops the last matching occurrence. Removing the only handler gives
					// null, and removing one never added returns the snapshot itself, so the
					// exchange succeeds with no change.
					EventHandler<FeatureMouseDoubleClickEventArgs> value2 = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Remove(eventHandler, value);
					handler = Interlocked.CompareExchange(ref this.featureMouseDoubleClickEvent86, value2, eventHandler);
				}
				while ((object)handler != eventHandler);
			}
		}

		/// <summary>
		/// Uses the same compare-and-swap retry as the double-click event, here for the drag-start
		/// list.
		/// </summary>
		public event EventHandler<FeatureDragEventArgs> ClusterableDotPinDragStart
		{
			add
			{
				EventHandler<FeatureDragEventArgs> handler = this.dragStartHandler2;
				EventHandler<FeatureDragEventArgs> eventHandler;
				do
				{
					eventHandler = handler;
					EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(eventHandler, value);
					handler = Interlocked.CompareExchange(ref this.dragStartHandler2, value2, eventHandler);
				}
				while ((object)handler != eventHandler);
			}
			remove
			{
				EventHandler<FeatureDragEventArgs> handler = this.dragStartHandler2;
				EventHandler<FeatureDragEventArgs> eventHandler;
				do
				{
					eventHandler = handler;
					EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(eventHandler, value);
					handler = Interlocked.CompareExchange(ref this.dragStartHandler2, value2, eventHandler);
				}
				while ((object)handler != eventHandler);
			}
		}

		/// <summary>
		/// Has a separate field from drag start and drag end, so each drag phase keeps its own
		/// subscribers while sharing FeatureDragEventArgs.
		/// </summary>
		public event EventHandler<FeatureDragEventArgs> ClusterableDotPinDrag
		{
			add
			{
				EventHandler<FeatureDragEventArgs> handler = this.dragHandler3;
				EventHandler<FeatureDragEventArgs> eventHandler;
				do
				{
					eventHandler = handler;
					EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(eventHandler, value);
					handler = Interlocked.CompareExchange(ref this.dragHandler3, value2, eventHandler);
				}
				while ((object)handler != eventHandler);
			}
			remove
			{
				EventHandler<FeatureDragEventArgs> handler = this.dragHandler3;
				EventHandler<FeatureDragEventArgs> eventHandler;
				do
				{
					eventHandler = handler;
					EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(eventHandler, value);
					handler = Interlocked.CompareExchange(ref this.dragHandler3, value2, eventHandler);
				}
				while ((object)handler != eventHandler);
			}
		}

		public event EventHandler<FeatureDragEventArgs> ClusterableDotPinDragEnd
		{
			add
			{
				EventHandler<FeatureDragEventArgs> handler = this.dragEndHandler2;
				EventHandler<FeatureDragEventArgs> eventHandler;
				do
				{
					eventHandler = handler;
					EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(eventHandler, value);
					handler = Interlocked.CompareExchange(ref this.dragEndHandler2, value2, eventHandler);
				}
				while ((object)handler != eventHandler);
			}
			remove
			{
				EventHandler<FeatureDragEventArgs> handler = this.dragEndHandler2;
				EventHandler<FeatureDragEventArgs> eventHandler;
				do
				{
					eventHandler = handler;
					EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(eventHandler, value);
					handler = Interlocked.CompareExchange(ref this.dragEndHandler2, value2, eventHandler);
				}
				while ((object)handler != eventHandler);
			}
		}

		/// <summary>
		/// Mouse-over for icon pins carries FeatureMouseEventArgs, unlike the double-click and drag
		/// events above.
		/// </summary>
		public event EventHandler<FeatureMouseEventArgs> IconPinMouseOver
		{
			add
			{
				EventHandler<FeatureMouseEventArgs> handler = this.FeatureMouseHandler13;
				EventHandler<FeatureMouseEventArgs> eventHandler;
				do
				{
					eventHandler = handler;
					EventHandler<FeatureMouseEventArgs> value2 = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(eventHandler, value);
					handler = Interlocked.CompareExchange(ref this.FeatureMouseHandler13, value2, eventHandler);
				}
				while ((object)handler != eventHandler);
			}
			remove
			{
				EventHandler<FeatureMouseEventArgs> handler = this.FeatureMouseHandler13;
				EventHandler<FeatureMouseEventArgs> eventHandler;
				do
				{
					eventHandler = handler;
					EventHandler<FeatureMouseEventArgs> value2 = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(eventHandler, value);
					// The loop ends once the exchange returns the snapshot, meaning this thread's
					// reduced list is now stored in the field.
					handler = Interlocked.CompareExchange(ref this.FeatureMouseHandler13, value2, eventHandler);
				}
				while ((object)handler != eventHandler);
			}
		}
	}
}
