/*
 * Event data carrying only an integer zoom level, writable after construction.
 */
namespace Calvobex.GoogleMap.Events {
	using System;

	public class MapZoomChangedEventArgs : EventArgs {
		public int Zoom { get; set; }

		public MapZoomChangedEventArgs(int zoom) {
			Zoom = zoom;
		}
	}
}
