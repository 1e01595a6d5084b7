/*
 * Exposes five public events of the feature layer collection: drag end for clusterable icons, and
 * mouse over, mouse out, click and double-click for char pins. Each event keeps its subscribers in
 * its own delegate field. Every add and remove accessor updates that field with the same lock-free
 * compare-and-swap loop, so concurrent subscribing and unsubscribing loses no handler. The
 * accessors only change subscriber lists and never raise an event.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Threading;
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.FeatureLayers.Events;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.FeatureLayers.Serialization;
using Calvobex.GoogleMap.FeatureLayers.VisualFeatures;
using Calvobex.GoogleMap.Interfaces;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
	public sealed partial class FeatureLayerCollection
	{
		/// <summary>
		/// Subscribers are kept in clusterableIconDragEndHandler, and adding or removing goes
		/// through the retry loop below instead of a lock.
		/// </summary>
		public event EventHandler<FeatureDragEventArgs> ClusterableIconDragEnd
		{
			[CompilerGenerated]
			add
			{
				// This snapshot of the current list is the value CompareExchange expects to still
				// find in the field.
				EventHandler<FeatureDragEventArgs> eventHandler = this.clusterableIconDragEndHandler;
				EventHandler<FeatureDragEventArgs> eventHandler2;
				do
				{
					eventHandler2 = eventHandler;
					// Delegate.Combine returns a new delegate and leaves the snapshot unchanged.
					// With an empty (null) list it returns just the new handler. Adding the same
					// handler twice gives two entries, so that handler runs twice.
					EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(eventHandler2, value);
					// The swap happens only if the field still equals the snapshot; otherwise the
					// returned newer value fails the loop test and the combine is redone on it.
					// Example: the field holds A and two threads add B and C; one stores A+B, the
					// other finds A+B instead of A and retries, ending with A+B+C.
					eventHandler = Interlocked.CompareExchange<EventHandler<FeatureDragEventArgs>>(ref this.clusterableIconDragEndHandler, value2, eventHandler2);
				}
				while (eventHandler != eventHandler2);
			}

			[CompilerGenerated]
			remove
			{
				EventHandler<FeatureDragEventArgs> eventHandler = this.clusterableIconDragEndHandler;
				EventHandler<FeatureDragEventArgs> eventHandler2;
				do
				{
					eventHandler2 = eventHandler;
					// Delegate.Remove drops the last occurrence of the handler. If the handler is
					// absent, the list comes back unchanged. Removing the only entry yields null,
					// which leaves the event with no subscribers.
					EventHandler<FeatureDragEventArgs> value2 = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(eventHandler2, value);
					eventHandler = Interlocked.CompareExchange<EventHandler<FeatureDragEventArgs>>(ref this.clusterableIconDragEndHandler, value2, eventHandler2);
				}
				while (eventHandler != eventHandler2);
			}
		}

		/// <summary>
		/// Backed by FeatureMouseHandler05, which is separate from the CharPinMouseOut field even
		/// though both carry FeatureMouseEventArgs, so handlers of one never see the other.
		/// </summary>
		public event EventHandler<FeatureMouseEventArgs> CharPinMouseOver
		{
			[CompilerGenerated]
			add
			{
				EventHandler<FeatureMouseEventArgs> eventHandler = this.FeatureMouseHandler05;
				EventHandler<FeatureMouseEventArgs> eventHandler2;
				do
				{
					eventHandler2 = eventHandler;
					EventHandler<FeatureMouseEventArgs> value2 = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(eventHandler2, value);
					eventHandler = Interlocked.CompareExchange<EventHandler<FeatureMouseEventArgs>>(ref this.FeatureMouseHandler05, value2, eventHandler2);
				}
				while (eventHandler != eventHandler2);
			}

			[CompilerGenerated]
			remove
			{
				EventHandler<FeatureMouseEventArgs> eventHandler = this.FeatureMouseHandler05;
				EventHandler<FeatureMouseEventArgs> eventHandler2;
				do
				{
					eventHandler2 = eventHandler;
					EventHandler<FeatureMouseEventArgs> value2 = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(eventHandler2, value);
					eventHandler = Interlocked.CompareExchange<EventHandler<FeatureMouseEventArgs>>(ref this.FeatureMouseHandler05, value2, eventHandler2);
				}
				while (eventHandler != eventHandler2);
			}
		}

		/// <summary>
		/// Uses FeatureMouseHandler06 with the same add and remove loop as CharPinMouseOver.
		/// </summary>
		public event EventHandler<FeatureMouseEventArgs> CharPinMouseOut
		{
			[CompilerGenerated]
			add
			{
				EventHandler<FeatureMouseEventArgs> eventHandler = this.FeatureMouseHandler06;
				EventHandler<FeatureMouseEventArgs> eventHandler2;
				do
				{
					eventHandler2 = eventHandler;
					EventHandler<FeatureMouseEventArgs> value2 = (EventHandler<FeatureMouseEventArgs>)Delegate.Combine(eventHandler2, value);
					eventHandler = Interlocked.CompareExchange<EventHandler<FeatureMouseEventArgs>>(ref this.FeatureMouseHandler06, value2, eventHandler2);
				}
				while (eventHandler != eventHandler2);
			}

			[CompilerGenerated]
			remove
			{
				EventHandler<FeatureMouseEventArgs> eventHandler = this.FeatureMouseHandler06;
				EventHandler<FeatureMouseEventArgs> eventHandler2;
				do
				{
					eventHandler2 = eventHandler;
					EventHandler<FeatureMouseEventArgs> value2 = (EventHandler<FeatureMouseEventArgs>)Delegate.Remove(eventHandler2, value);
					// As in add, a concurrent change makes the loop recompute the removal against
					// the newer list.
					eventHandler = Interlocked.CompareExchange<EventHandler<FeatureMouseEventArgs>>(ref this.FeatureMouseHandler06, value2, eventHandler2);
				}
				while (eventHandler != eventHandler2);
			}
		}

		/// <summary>
		/// Click handlers are held in charPinMouseClickHandler, with the same accessor pattern.
		/// </summary>
		public event EventHandler<FeatureMouseClickEventArgs> CharPinMouseClick
		{
			[CompilerGenerated]
			add
			{
				EventHandler<FeatureMouseClickEventArgs> eventHandler = this.charPinMouseClickHandler;
				EventHandler<FeatureMouseClickEventArgs> eventHandler2;
				do
				{
					eventHandler2 = eventHandler;
					EventHandler<FeatureMouseClickEventArgs> value2 = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Combine(eventHandler2, value);
					eventHandler = Interlocked.CompareExchange<EventHandler<FeatureMouseClickEventArgs>>(ref this.charPinMouseClickHandler, value2, eventHandler2);
				}
				while (eventHandler != eventHandler2);
			}

			[CompilerGenerated]
			remove
			{
				EventHandler<FeatureMouseClickEventArgs> eventHandler = this.charPinMouseClickHandler;
				EventHandler<FeatureMouseClickEventArgs> eventHandler2;
				do
				{
					eventHandler2 = eventHandler;
					EventHandler<FeatureMouseClickEventArgs> value2 = (EventHandler<FeatureMouseClickEventArgs>)Delegate.Remove(eventHandler2, value);
					eventHandler = Interlocked.CompareExchange<EventHandler<FeatureMouseClickEventArgs>>(ref this.charPinMouseClickHandler, value2, eventHandler2);
				}
				while (eventHandler != eventHandler2);
			}
		}

		/// <summary>
		/// Double-click has its own argument type and its own field,
		/// charPinMouseDoubleClickHandler, separate from the single-click list.
		/// </summary>
		public event EventHandler<FeatureMouseDoubleClickEventArgs> CharPinMouseDoubleClick
		{
			[CompilerGenerated]
			add
			{
				EventHandler<FeatureMouseDoubleClickEventArgs> eventHandler = this.charPinMouseDoubleClickHandler;
				EventHandler<FeatureMouseDoubleClickEventArgs> eventHandler2;
				do
				{
					eventHandler2 = eventHandler;
					EventHandler<FeatureMouseDoubleClickEventArgs> value2 = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Combine(eventHandler2, value);
					eventHandler = Interlocked.CompareExchange<EventHandler<FeatureMouseDoubleClickEventArgs>>(ref this.charPinMouseDoubleClickHandler, value2, eventHandler2);
				}
				while (eventHandler != eventHandler2);
			}

			[CompilerGenerated]
			remove
			{
				EventHandler<FeatureMouseDoubleClickEventArgs> eventHandler = this.charPinMouseDoubleClickHandler;
				EventHandler<FeatureMouseDoubleClickEventArgs> eventHandler2;
				do
				{
					eventHandler2 = eventHandler;
					EventHandler<FeatureMouseDoubleClickEventArgs> value2 = (EventHandler<FeatureMouseDoubleClickEventArgs>)Delegate.Remove(eventHandler2, value);
					// The loop ends once the exchange found the snapshot, meaning this thread's
					// result is the one stored.
					eventHandler = Interlocked.CompareExchange<EventHandler<FeatureMouseDoubleClickEventArgs>>(ref this.charPinMouseDoubleClickHandler, value2, eventHandler2);
				}
				while (eventHandler != eventHandler2);
			}
		}
	}
}
