/*
 * Event data for a mouse click, pairing a floating-point PointF position with a LatLng location
 * and a MouseButtonOption value.
 */
namespace Calvobex.GoogleMap.Events {
	using Calvobex.GoogleMap.GeoData;
	using System;
	using System.Drawing;

	public class MapMouseClickEventArgs : EventArgs {
		public PointF Position { get; set; }

		public LatLng Location { get; set; }

		public MouseButtonOption Button { get; set; }

		public MapMouseClickEventArgs(PointF point, LatLng latLng, MouseButtonOption button) {
			Position = point;
			Location = latLng;
			Button = button;
		}
	}
}
