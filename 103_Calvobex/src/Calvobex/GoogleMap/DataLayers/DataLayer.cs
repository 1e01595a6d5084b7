/*
 * Turns raw callbacks from a DataFeatureEventRaiser into the layer's .NET events. The constructor
 * gives the raiser, which it also passes to the base layer, one private handler per callback slot.
 * When a slot is invoked, its handler wraps the feature in event args, adding the index, screen
 * point and latitude/longitude for mouse callbacks. It then raises the matching public event with
 * the layer as sender. No event is raised while it has no subscribers.
 */
using System;
using System.Drawing;
using Calvobex.GoogleMap;
using Calvobex.GoogleMap.DataLayers.Events;
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.DataLayers
{
  /// <summary>Represents data features layer.</summary>
	public class DataLayer : DataLayerBase
	{
		/// <summary>Occurs when a feature has been added to the layer.</summary>
		public event EventHandler<DataFeatureEventArgs> DataFeatureAdd;

		/// <summary>Occurs when a feature has been removed from the layer.</summary>
		public event EventHandler<DataFeatureEventArgs> DataFeatureRemove;

		/// <summary>Occurs when a feature has been clicked.</summary>
		public event EventHandler<DataFeatureMouseClickEventArgs> DataFeatureMouseClick;

		/// <summary>Occurs when a feature has been double clicked.</summary>
		public event EventHandler<DataFeatureMouseDoubleClickEventArgs> DataFeatureMouseDoubleClick;

		/// <summary>Occurs when the mouse button is pressed down while the mouse is over a feature.</summary>
		public event EventHandler<DataFeatureMouseEventArgs> DataFeatureMouseDown;

		/// <summary>Occurs when the mouse leaved a feature.</summary>
		public event EventHandler<DataFeatureMouseEventArgs> DataFeatureMouseOut;

		/// <summary>Occurs when the mouse enters a feature.</summary>
		public event EventHandler<DataFeatureMouseEventArgs> DataFeatureMouseOver;

		/// <summary>Occurs when the mouse button is released while the mouse is over a feature.</summary>
		public event EventHandler<DataFeatureMouseEventArgs> DataFeatureMouseUp;

		/// <summary>
		/// Kept in a field as well as given to the base constructor, because the constructor below
		/// fills its callback slots.
		/// </summary>
		private readonly DataFeatureEventRaiser featureEvents;

		internal DataLayer(DataFeatureEventRaiser featureEvents)
			: base(featureEvents)
		{
			this.featureEvents = featureEvents;
			// Each slot is bound to exactly one handler, and this pairing alone decides which
			// public event a slot raises. For example, a call through IconDisplay raises
			// DataFeatureMouseDown and one through LabelDisplay raises DataFeatureMouseOut.
			this.featureEvents.PrimaryOverlay = new FeatureCallback(OnDataFeatureAdd);
			this.featureEvents.SecondaryOverlay = new FeatureCallback(OnDataFeatureRemove);
			this.featureEvents.FeatureStyle = new FeatureNotifyCallback(OnDataFeatureMouseClick);
			this.featureEvents.LayerStyle = new FeatureChangeCallback(OnDataFeatureMouseDoubleClick);
			this.featureEvents.IconDisplay = new DisplayOptions(OnDataFeatureMouseDown);
			this.featureEvents.LabelDisplay = new DisplayOptions(OnDataFeatureMouseOut);
			this.featureEvents.LineDisplay = new DisplayOptions(OnDataFeatureMouseOver);
			this.featureEvents.FillDisplay = new DisplayOptions(OnDataFeatureMouseUp);
		}

		private void OnDataFeatureAdd(DataFeature f)
		{
			// Copying the delegate to a local first means a subscriber that removes itself on
			// another thread between the null check and the call cannot cause a
			// NullReferenceException.
			EventHandler<DataFeatureEventArgs> handler = this.DataFeatureAdd;
			if (handler != null)
				handler(this, new DataFeatureEventArgs(f));
		}

		private void OnDataFeatureRemove(DataFeature f)
		{
			// Same local-copy pattern as the add handler, written with an early return.
			EventHandler<DataFeatureEventArgs> handler = this.DataFeatureRemove;
			if (handler == null)
				return;
			handler(this, new DataFeatureEventArgs(f));
		}

		private void OnDataFeatureMouseClick(DataFeature feature, int index, double x, double y, double lat, double lng, MouseButtonOption button)
		{
			// Screen coordinates arrive as doubles and are narrowed to float for PointF, so
			// precision beyond float is lost: x = 12.7, y = 30.25 becomes (12.7f, 30.25f).
			// Latitude and longitude stay double in LatLng.
			PointF point = new PointF((float)x, (float)y);
			LatLng latlng = new LatLng(lat, lng);
			EventHandler<DataFeatureMouseClickEventArgs> handler = this.DataFeatureMouseClick;
			if (handler == null)
				return;
			// Only the click args carry the mouse button; the double-click and the other mouse
			// args are built without one.
			handler(this, new DataFeatureMouseClickEventArgs(feature, index, point, latlng, button));
		}

		private void OnDataFeatureMouseDoubleClick(DataFeature feature, int index, double x, double y, double lat, double lng)
		{
			PointF point = new PointF((float)x, (float)y);
			LatLng latlng = new LatLng(lat, lng);
			EventHandler<DataFeatureMouseDoubleClickEventArgs> handler = this.DataFeatureMouseDoubleClick;
			if (handler == null)
				return;
			handler(this, new DataFeatureMouseDoubleClickEventArgs(feature, index, point, latlng));
		}

		/// <summary>
		/// Down, out, over and up all use DataFeatureMouseEventArgs, so a subscriber tells them
		/// apart only by which event it subscribed to.
		/// </summary>
		private void OnDataFeatureMouseDown(DataFeature feature, int index, double x, double y, double lat, double lng)
		{
			PointF point = new PointF((float)x, (float)y);
			LatLng latlng = new LatLng(lat, lng);
			EventHandler<DataFeatureMouseEventArgs> handler = this.DataFeatureMouseDown;
			if (handler == null)
				return;
			handler(this, new DataFeatureMouseEventArgs(feature, index, point, latlng));
		}

		private void OnDataFeatureMouseOut(DataFeature feature, int index, double x, double y, double lat, double lng)
		{
			PointF point = new PointF((float)x, (float)y);
			LatLng latlng = new LatLng(lat, lng);
			EventHandler<DataFeatureMouseEventArgs> handler = this.DataFeatureMouseOut;
			if (handler == null)
				return;
			handler(this, new DataFeatureMouseEventArgs(feature, index, point, latlng));
		}

		private void OnDataFeatureMouseOver(DataFeature feature, int index, double x, double y, double lat, double lng)
		{
			PointF point = new PointF((float)x, (float)y);
			LatLng latlng = new LatLng(lat, lng);
			EventHandler<DataFeatureMouseEventArgs> handler = this.DataFeatureMouseOver;
			if (handler == null)
				return;
			handler(this, new DataFeatureMouseEventArgs(feature, index, point, latlng));
		}

		private void OnDataFeatureMouseUp(DataFeature feature, int index, double x, double y, double lat, double lng)
		{
			// The point and LatLng are built even when DataFeatureMouseUp has no subscribers,
			// since the null check comes after them.
			PointF point = new PointF((float)x, (float)y);
			LatLng latlng = new LatLng(lat, lng);
			EventHandler<DataFeatureMouseEventArgs> handler = this.DataFeatureMouseUp;
			if (handler == null)
				return;
			handler(this, new DataFeatureMouseEventArgs(feature, index, point, latlng));
		}
	}
}
