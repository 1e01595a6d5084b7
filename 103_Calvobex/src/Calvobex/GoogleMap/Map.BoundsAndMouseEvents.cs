using System;
using System.Threading;
using System.Windows.Forms;

using Calvobex.GoogleMap.Events;

namespace Calvobex.GoogleMap
{
	/// <summary>	
	/// The main google maps container.
	/// Due to the collaborative nature of this class, with numerous other classes needing to invoke it's methods 
	/// it contains a lot of public and internal methods
	/// </summary>
	public partial class Map : UserControl, IMapControl
	{
		#region Custom events
		/// <summary>
		/// An event that occurs when the map bounds have changed
		/// </summary>
		public event EventHandler<MapBoundsChangedEventArgs> MapBoundsChanged
		{
			// Adding and removing go through a lock-free compare-and-swap loop, so subscribers on
			// different threads cannot lose each other's handlers.
			add { SubscribeHandler(ref mapBoundsChangedHandler, value); }
			remove { UnsubscribeHandler(ref mapBoundsChangedHandler, value); }
		}

		/// <summary>
		/// A MapMouseMove event passed from google maps
		/// </summary>
		public event EventHandler<MapMouseEventArgs> MapMouseMove
		{
			add { SubscribeHandler(ref mapMouseMoveHandler, value); }
			remove { UnsubscribeHandler(ref mapMouseMoveHandler, value); }
		}
		/// <summary>
		/// A MapMouseUp event passed from google maps
		/// </summary>
		public event EventHandler<MapMouseEventArgs> MapMouseUp
		{
			add { SubscribeHandler(ref mapMouseUpHandler, value); }
			remove { UnsubscribeHandler(ref mapMouseUpHandler, value); }
		}
		/// <summary>
		/// A MapMouseDown event passed from google maps
		/// </summary>
		public event EventHandler<MapMouseEventArgs> MapMouseDown
		{
			add { SubscribeHandler(ref mapMouseDownHandler, value); }
			remove { UnsubscribeHandler(ref mapMouseDownHandler, value); }
		}
		/// <summary>
		/// A MapMouseClick event passed from google maps
		/// </summary>
		public event EventHandler<MapMouseClickEventArgs> MapMouseClick
		{
			add { SubscribeHandler(ref mapMouseClickHandler, value); }
			remove { UnsubscribeHandler(ref mapMouseClickHandler, value); }
		}
		#endregion

		/// <summary>
		/// Thread-safely adds a handler to a delegate field
		/// </summary>
		private static void SubscribeHandler<T>(ref T handlerField, T handler) where T : class
		{
			T current = handlerField;
			T previous;
			do
			{
				previous = current;
				// Delegate.Combine returns a new delegate and leaves previous unchanged, so
				// readers holding the old list never see a half-built one. A null previous yields
				// handler itself.
				T combined = (T)(object)Delegate.Combine((Delegate)(object)previous, (Delegate)(object)handler);
				// CompareExchange stores combined only if the field still holds previous; it
				// returns what it found, so a mismatch means another thread changed the field and
				// the loop retries with that newer value.
				current = Interlocked.CompareExchange(ref handlerField, combined, previous);
			}
			while (!ReferenceEquals(current, previous));
		}

		/// <summary>
		/// Thread-safely removes a handler from a delegate field
		/// </summary>
		private static void UnsubscribeHandler<T>(ref T handlerField, T handler) where T : class
		{
			T current = handlerField;
			T previous;
			do
			{
				previous = current;
				// Delegate.Remove takes off the last matching occurrence only; removing a handler
				// that was never added returns previous unchanged, and removing the only one
				// yields null.
				T reduced = (T)(object)Delegate.Remove((Delegate)(object)previous, (Delegate)(object)handler);
				current = Interlocked.CompareExchange(ref handlerField, reduced, previous);
			}
			while (!ReferenceEquals(current, previous));
		}
	}
}
