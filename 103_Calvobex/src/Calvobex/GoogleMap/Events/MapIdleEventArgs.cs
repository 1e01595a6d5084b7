/*
 * Event data carrying a map center, integer zoom level and bounds; the constructor sets all three,
 * and public setters leave them writable.
 */
namespace Calvobex.GoogleMap.Events {
	using Calvobex.GoogleMap.GeoData;
	using System;

	public class MapIdleEventArgs : EventArgs {
		public LatLng MapCenter { get; set; }

		public int MapZoom { get; set; }

		public LatLngBounds MapBounds { get; set; }

		public MapIdleEventArgs(LatLng mapCenter, int mapZoom, LatLngBounds mapBounds) {
			MapCenter = mapCenter;
			MapZoom = mapZoom;
			MapBounds = mapBounds;
		}
	}
}
