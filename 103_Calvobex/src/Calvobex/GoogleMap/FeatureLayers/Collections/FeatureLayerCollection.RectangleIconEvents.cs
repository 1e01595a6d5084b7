/*
 * Exposes the collection's rectangle drag and icon mouse events through custom accessors that keep
 * subscribers in delegate fields of this partial class. Each accessor calls AddHandler or
 * RemoveHandler, which update the field without a lock so that concurrent subscribe and
 * unsubscribe calls keep each other's changes.
 */
using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.FeatureLayers.Events;
using System.Threading;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        #region events

        public event EventHandler<FeatureDragEventArgs> RectangleDrag
        {
            add { AddHandler(ref dragEnded, value); }
            remove { RemoveHandler(ref dragEnded, value); }
        }

        public event EventHandler<FeatureDragEventArgs> RectangleDragEnd
        {
            add { AddHandler(ref dragStarted, value); }
            remove { RemoveHandler(ref dragStarted, value); }
        }

        public event EventHandler<FeatureMouseEventArgs> IconMouseOver
        {
            add { AddHandler(ref FeatureMouseHandler01, value); }
            remove { RemoveHandler(ref FeatureMouseHandler01, value); }
        }

        public event EventHandler<FeatureMouseEventArgs> IconMouseOut
        {
            add { AddHandler(ref FeatureMouseHandler02, value); }
            remove { RemoveHandler(ref FeatureMouseHandler02, value); }
        }

        public event EventHandler<FeatureMouseClickEventArgs> IconMouseClick
        {
            add { AddHandler(ref featureMouseClickEvent35, value); }
            remove { RemoveHandler(ref featureMouseClickEvent35, value); }
        }

        /// <summary>
        /// Retries until no other thread has replaced the field between the read and the swap. For
        /// example, if this thread reads {h1} and another adds h2 first, the exchange returns
        /// {h1,h2}, so the loop combines onto that.
        /// </summary>
        private static void AddHandler<T>(ref EventHandler<T> field, EventHandler<T> value)
        {
            EventHandler<T> current = field;
            EventHandler<T> previous;
            do
            {
                previous = current;
                EventHandler<T> combined = (EventHandler<T>)Delegate.Combine(previous, value);
                // Writes combined only if the field still equals previous, and returns whatever it
                // found, so equality means the write took effect.
                current = Interlocked.CompareExchange(ref field, combined, previous);
            }
            while (current != previous);
        }

        private static void RemoveHandler<T>(ref EventHandler<T> field, EventHandler<T> value)
        {
            EventHandler<T> current = field;
            EventHandler<T> previous;
            do
            {
                previous = current;
                // Delegate.Remove drops the last occurrence of value, leaves the list unchanged if
                // value is absent, and yields null once the list is empty.
                EventHandler<T> reduced = (EventHandler<T>)Delegate.Remove(previous, value);
                current = Interlocked.CompareExchange(ref field, reduced, previous);
            }
            while (current != previous);
        }

        #endregion
    }
}
