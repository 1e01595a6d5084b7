/*
 * Event data holding the same center, zoom and bounds values as MapIdleEventArgs, declared as a
 * separate EventArgs type with its own constructor.
 */
namespace Calvobex.GoogleMap.Events {
	using Calvobex.GoogleMap.GeoData;
	using System;

	public class MapInitializedEventArgs : EventArgs {
		public LatLng MapCenter { get; set; }

		public int MapZoom { get; set; }

		public LatLngBounds MapBounds { get; set; }

		public MapInitializedEventArgs(LatLng mapCenter, int mapZoom, LatLngBounds mapBounds) {
			MapCenter = mapCenter;
			MapZoom = mapZoom;
			MapBounds = mapBounds;
		}
	}
}
