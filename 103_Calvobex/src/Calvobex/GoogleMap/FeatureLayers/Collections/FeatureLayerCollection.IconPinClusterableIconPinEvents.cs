/*
 * Exposes five public events whose add and remove accessors update private delegate fields without
 * locks. Each accessor reads its field, builds a combined or reduced delegate from that snapshot,
 * and publishes it with Interlocked.CompareExchange. It retries until no other thread has changed
 * the field in between.
 */
using System;
using System.Threading;
using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
	public sealed partial class FeatureLayerCollection
	{
		public event EventHandler<FeatureDragEventArgs> IconPinDragEnd
		{
			add
			{
				// Snapshot of the field; the loop may replace it with a newer value if another
				// thread changes the field first.
				EventHandler<FeatureDragEventArgs> current = featureDragEvent96;
				EventHandler<FeatureDragEventArgs> previous;
				do
				{
					previous = current;
					// Delegate.Combine returns a new invocation list and leaves previous
					// untouched; on a null field it returns value, and with a null value it
					// returns previous.
					EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Combine(previous, value);
					// Stores updated only if the field still holds previous, and returns what the
					// field held; e.g. if another subscriber changed A to A+B meanwhile, current
					// becomes A+B, differs from A, and the loop recombines from A+B so no handler
					// is lost.
					current = Interlocked.CompareExchange(ref featureDragEvent96, updated, previous);
				}
				while (current != previous);
			}
			remove
			{
				EventHandler<FeatureDragEventArgs> current = featureDragEvent96;
				EventHandler<FeatureDragEventArgs> previous;
				do
				{
					previous = current;
					// Delegate.Remove drops the last matching occurrence of value; if value was
					// never added, the result equals previous and the same list is stored back.
					// Removing the only handler leaves the field null.
					EventHandler<FeatureDragEventArgs> updated = (EventHandler<FeatureDragEventArgs>)Delegate.Remove(previous, value);
					current = Interlocked.CompareExchange(ref featureDragEvent96, updated, previous);
				}
				while (current != previous);
			}
		}

		public event EventHandler<FeatureClusteringEventArgs> ClusterableIconPinClusteringBegin
		{
			add
			{
				// Same compare-and-swap pattern, here on the clusterCleared field.
				EventHandler<FeatureClusteringEventArgs> current = clusterCleared;
				EventHandler<FeatureClusteringEventArgs> previous;
				do
				{
					previous = current;
					EventHandler<FeatureClusteringEventArgs> updated = (EventHandler<FeatureClusteringEventArgs>)Delegate.Combine(previous, value);
					current = Interlocked.CompareExchange(ref clusterCleared, updated, previous);
				}
				while (current != previous);
			}
			remove
			{
				EventHandler<FeatureClusteringEventArgs> current = clusterCleared;
				EventHandler<FeatureClusteringEventArgs> previous;
				do
				{
					previous = current;
					// A concurrent add between the read and the exchange forces a retry instead of
					// being overwritten.
					EventHandler<FeatureClusteringEventArgs> updated = (EventHandler<FeatureClusteringEventArgs>)Delegate.Remove(previous, value);
					current = Interlocked.CompareExchange(ref clusterCleared, updated, previous);
				}
				while (current != previous);
			}
		}

		public event EventHandler<FeatureClusteringEventArgs> ClusterableIconPinClusteringEnd
		{
			add
			{
				EventHandler<FeatureClusteringEventArgs> current = clusterableIconPinClusteringEndHandler;
				EventHandler<FeatureClusteringEventArgs> previous;
				do
				{
					previous = current;
					EventHandler<FeatureClusteringEventArgs> updated = (EventHandler<FeatureClusteringEventArgs>)Delegate.Combine(previous, value);
					// Writes clusterableIconPinClusteringEndHandler only if no other accessor
					// replaced it since the snapshot.
					current = Interlocked.CompareExchange(ref clusterableIconPinClusteringEndHandler, updated, previous);
				}
				while (current != previous);
			}
			remove
			{
				EventHandler<FeatureClusteringEventArgs> current = clusterableIconPinClusteringEndHandler;
				EventHandler<FeatureClusteringEventArgs> previous;
				do
				{
					previous = current;
					EventHandler<FeatureClusteringEventArgs> updated = (EventHandler<FeatureClusteringEventArgs>)Delegate.Remove(previous, value);
					current = Interlocked.CompareExchange(ref clusterableIconPinClusteringEndHandler, updated, previous);
				}
				while (current != previous);
			}
		}

		public event EventHandler<FeatureClusterMouseClickEventArgs> ClusterableIconPinClusterMouseClick
		{
			add
			{
				EventHandler<FeatureClusterMouseClickEventArgs> current = clusterableIconPinClusterMouseClickHandler;
				EventHandler<FeatureClusterMouseClickEventArgs> previous;
				do
				{
					previous = current;
					EventHandler<FeatureClusterMouseClickEventArgs> updated = (EventHandler<FeatureClusterMouseClickEventArgs>)Delegate.Combine(previous, value);
					// Each event has its own field, so subscribing to one never makes another
					// event's loop retry.
					current = Interlocked.CompareExchange(ref clusterableIconPinClusterMouseClickHandler, updated, previous);
				}
				while (current != previous);
			}
			remove
			{
				EventHandler<FeatureClusterMouseClickEventArgs> current = clusterableIconPinClusterMouseClickHandler;
				EventHandler<FeatureClusterMouseClickEventArgs> previous;
				do
				{
					previous = current;
					EventHandler<FeatureClusterMouseClickEventArgs> updated = (EventHandler<FeatureClusterMouseClickEventArgs>)Delegate.Remove(previous, value);
					current = Interlocked.CompareExchange(ref clusterableIconPinClusterMouseClickHandler, updated, previous);
				}
				while (current != previous);
			}
		}

		public event EventHandler<FeatureClusterMouseEventArgs> ClusterableIconPinClusterMouseOver
		{
			add
			{
				EventHandler<FeatureClusterMouseEventArgs> current = clusterMouseUp;
				EventHandler<FeatureClusterMouseEventArgs> previous;
				do
				{
					previous = current;
					EventHandler<FeatureClusterMouseEventArgs> updated = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Combine(previous, value);
					// The backing field here is clusterMouseUp; CompareExchange compares
					// references, so an equal but distinct delegate instance still counts as a
					// change.
					current = Interlocked.CompareExchange(ref clusterMouseUp, updated, previous);
				}
				while (current != previous);
			}
			remove
			{
				EventHandler<FeatureClusterMouseEventArgs> current = clusterMouseUp;
				EventHandler<FeatureClusterMouseEventArgs> previous;
				do
				{
					previous = current;
					EventHandler<FeatureClusterMouseEventArgs> updated = (EventHandler<FeatureClusterMouseEventArgs>)Delegate.Remove(previous, value);
					// The loop ends once the returned value is the same reference as the snapshot
					// used to build updated.
					current = Interlocked.CompareExchange(ref clusterMouseUp, updated, previous);
				}
				while (current != previous);
			}
		}
	}
}
