/*
 * Keeps an ordered list of polygons that belong to one polygon layer and offers operations on them
 * by index. Most changes go through PolygonExtensions or the Polygon itself and then call
 * RegisterUpdate on the layer's source, which is reached by casting the layer to FeatureLayer. A
 * polygon's index is its position in the list, so indices follow the order of the Add calls.
 */
namespace Calvobex.GoogleMap.Features.Collections
{
	using System.Diagnostics;
	using Calvobex.GoogleMap.DisplaySettings;
	using Calvobex.GoogleMap.FeatureLayers;
	using Calvobex.GoogleMap.GeoData;
	using System.Collections.Generic;

	public sealed class PolygonCollection : FeatureCollectionBase
	{
		/// <summary>
		/// The debugger's variable view hides both fields, and the internal properties below show
		/// the same values.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private PolygonLayer _layer;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private List<Polygon> _polygons;

		internal PolygonLayer Layer
		{
			get => _layer;
			private set => _layer = value;
		}

		internal List<Polygon> Polygons
		{
			get => _polygons;
			private set => _polygons = value;
		}

		/// <summary>
		/// The list starts empty. The layer is kept so that each change can reach its source
		/// through RegisterUpdate.
		/// </summary>
		internal PolygonCollection(PolygonLayer layer)
		{
			this.Layer = layer;
			this.Polygons = new List<Polygon>();
		}

		/// <summary>
		/// Read-only access by position. An index outside 0 to Count-1 makes List&lt;T&gt; throw.
		/// </summary>
		public Polygon this[int i]
		{
			get
			{
				return this.Polygons[i];
			}
		}

		public int Count
		{
			get
			{
				return this.Polygons.Count;
			}
		}

		public void Add(Polygon polygon)
		{
			PolygonExtensions.AddPolygon(this, polygon);
			((FeatureLayer)this.Layer).Source.RegisterUpdate();
		}

		/// <summary>
		/// Stores settings for both the Normal and the Highlight mode, then uses displayMode to
		/// choose which of the two the polygon shows.
		/// </summary>
		public void Add(Polygon polygon, DisplayModeOption displayMode, PolygonDisplaySettings displaySettings, PolygonDisplaySettings highlightDisplaySettings)
		{
			PolygonExtensions.AddPolygon(this, polygon);
			polygon.SetDisplaySettings(DisplayModeOption.Normal, displaySettings);
			((FeatureLayer)this.Layer).Source.RegisterUpdate();
			polygon.SetDisplaySettings(DisplayModeOption.Highlight, highlightDisplaySettings);
			polygon.DisplayMode = displayMode;
		}

		/// <summary>
		/// Replaces the settings for one mode only. UpdatePolygonStyle then applies the polygon's
		/// style again.
		/// </summary>
		public void SetDisplaySettings(int polygonIndex, DisplayModeOption displayMode, PolygonDisplaySettings displaySettings)
		{
			this.Polygons[polygonIndex].SetDisplaySettings(displayMode, displaySettings);
			((FeatureLayer)this.Layer).Source.RegisterUpdate();
			PolygonExtensions.UpdatePolygonStyle(this, polygonIndex);
		}

		public void SetDisplayMode(int polygonIndex, DisplayModeOption displayMode)
		{
			this.Polygons[polygonIndex].DisplayMode = displayMode;
			PolygonExtensions.UpdatePolygonStyle(this, polygonIndex);
			((FeatureLayer)this.Layer).Source.RegisterUpdate();
		}

		public void SetPaths(int polygonIndex, List<Path> paths)
		{
			PolygonExtensions.SetPolygonPaths(this, polygonIndex, paths);
			((FeatureLayer)this.Layer).Source.RegisterUpdate();
		}

		public void SetInspectable(int polygonIndex, bool inspectable)
		{
			((FeatureLayer)this.Layer).Source.RegisterUpdate();
			PolygonExtensions.SetPolygonInspectable(this, polygonIndex, inspectable);
		}

		public void SetDoubleClickable(int polygonIndex, bool doubleClickable)
		{
			((FeatureLayer)this.Layer).Source.RegisterUpdate();
			PolygonExtensions.SetPolygonDoubleClickable(this, polygonIndex, doubleClickable);
		}

		public void SetVisible(int polygonIndex, bool visible)
		{
			PolygonExtensions.SetPolygonVisible(this, polygonIndex, visible);
			((FeatureLayer)this.Layer).Source.RegisterUpdate();
		}

		public void SetZIndex(int polygonIndex, int zIndex)
		{
			// A negative zIndex only registers an update and leaves the polygon as it was. For
			// example, -1 returns here, while 0 or 3 are passed to SetPolygonZIndex.
			if (zIndex < 0)
			{
				((FeatureLayer)this.Layer).Source.RegisterUpdate();
				return;
			}
			PolygonExtensions.SetPolygonZIndex(this, polygonIndex, zIndex);
		}

		public void SetDraggable(int polygonIndex, bool draggable)
		{
			((FeatureLayer)this.Layer).Source.RegisterUpdate();
			PolygonExtensions.SetPolygonDraggable(this, polygonIndex, draggable);
		}

		public void SetEditable(int polygonIndex, bool editable)
		{
			PolygonExtensions.SetPolygonEditable(this, polygonIndex, editable);
			((FeatureLayer)this.Layer).Source.RegisterUpdate();
		}
	}
}
