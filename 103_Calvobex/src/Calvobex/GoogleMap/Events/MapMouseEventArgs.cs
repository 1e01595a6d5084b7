/*
 * Event data like MapMouseClickEventArgs without a button, pairing a PointF position with a LatLng
 * location.
 */
namespace Calvobex.GoogleMap.Events {
	using Calvobex.GoogleMap.GeoData;
	using System;
	using System.Drawing;

	public class MapMouseEventArgs : EventArgs {
		public PointF Position { get; set; }

		public LatLng Location { get; set; }

		public MapMouseEventArgs(PointF point, LatLng latLng) {
			Position = point;
			Location = latLng;
		}
	}
}
