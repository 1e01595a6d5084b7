using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Collections.ClusterCollections;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;

namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
	/// <summary>
	/// Represents a clusterable ball pin layer.
	/// </summary>
	public sealed class ClusterableBallPinLayer : ClusertableMarkerLayer
	{
		#region Private fields

		private bool clusterClickable;     // Click-able clusters
		private bool clusterInspectable;   // Inspect-able clusters
		private bool showDescription;      // Show description
		private bool inspectable;          // Inspectable
		private bool clickable;            // Clickable
		private bool doubleClickable;      // Double-clickable
		private bool visible;              // Visible
		private int zIndex;                // Z-index
		private bool draggable;            // Draggable

		private ClusterableBallPinCollection collection;
		private ClusterableBallPinClusterCollection clusters;

		#endregion Private fields

		#region Public properties

		/// <summary>
		/// Whether or not cluster can be clicked.
		/// </summary>
		public bool ClusterClickable
		{
			get
			{
				return clusterClickable;
			}
			set
			{
				clusterClickable = value;

				// The field is updated before the clusters so the getter matches what was pushed.
				Clusters.SetClickable(value);
			}
		}

		/// <summary>
		/// Whether a cluster can be inspected by user.
		/// </summary>
		public bool ClusterInspectable
		{
			get
			{
				return clusterInspectable;
			}
			set
			{
				clusterInspectable = value;

				Clusters.SetInspectable(value);
			}
		}

		/// <summary>
		/// Whether inspector window show description for the ball-pin.
		/// </summary>
		public bool ShowDescription
		{
			set
			{
				showDescription = value;

				// The value is stored in the field and pushed to every existing pin; with an empty
				// collection only the field changes.
				for (int i = 0; i < Collection.Count; i++)
				{
					Collection.SetShowDescription(i, value);
				}
			}
		}

		/// <summary>
		/// Whether a marker can be inspected by user.
		/// </summary>
		public bool Inspectable
		{
			get
			{
				return inspectable;
			}
			set
			{
				inspectable = value;

				// Applies the flag to each pin by index; with an empty collection only the field
				// changes.
				for (int i = 0; i < Collection.Count; i++)
				{
					Collection.SetInspectable(i, value);
				}
			}
		}

		/// <summary>
		/// Whether a marker object can be clicked.
		/// </summary>
		public bool Clickable
		{
			set
			{
				clickable = value;

				// Applies the flag to each pin by index; with an empty collection only the field
				// changes.
				for (int i = 0; i < Collection.Count; i++)
				{
					Collection.SetClickable(i, value);
				}
			}
		}

		/// <summary>
		/// Whether a marker object can be double-clicked.
		/// </summary>
		public bool DoubleClickable
		{
			get
			{
				return doubleClickable;
			}
			set
			{
				doubleClickable = value;

				// Applies the flag to each pin by index; with an empty collection only the field
				// changes.
				for (int i = 0; i < Collection.Count; i++)
				{
					Collection.SetDoubleClickable(i, value);
				}
			}
		}

		/// <summary>
		/// Whether this ball pin is visible.
		/// </summary>
		public override bool Visible
		{
			get
			{
				return visible;
			}
		}

		/// <summary>
		/// Z-index sequence.
		/// </summary>
		public int ZIndex
		{
			set
			{
				if (value < 0) return;
				zIndex = value;

				// With no pins there is nothing to notify, but the new value is still kept for
				// later use.
				if (Collection.Count <= 0) return;
				Collection.SetAllZIndex(zIndex);
			}
		}

		/// <summary>
		/// Whether or not a marker can be dragged.
		/// </summary>
		public bool Draggable
		{
			get
			{
				return draggable;
			}
			set
			{
				draggable = value;

				// Applies the flag to each pin by index; with an empty collection only the field
				// changes.
				for (int i = 0; i < Collection.Count; i++)
				{
					Collection.SetDraggable(i, value);
				}
			}
		}

		/// <summary>
		/// Gets or sets display setting.
		/// </summary>
		public BallPinDisplaySettings DisplaySettings
		{
			get
			{
				return GetDisplaySettings(DisplayModeOption.Normal) as BallPinDisplaySettings;
			}
			set
			{
				// A null value is ignored and the current normal settings stay in place.
				if (value == null) return;
				// Copies into the layer's normal settings before the loop so each pin is refreshed
				// after the new values are stored. With no pins, only the layer settings change.
				CopyDisplaySettings(DisplayModeOption.Normal, value);

				for (int i = 0; i < Collection.Count; i++)
				{
					Collection.SetDisplaySettings(i, DisplayModeOption.Normal, null);
				}
			}
		}

		/// <summary>
		/// Gets or sets highlight display setting.
		/// </summary>
		public BallPinDisplaySettings HighlightDisplaySettings
		{
			set
			{
				// A null value is ignored and the current highlight settings stay in place.
				if (value == null) return;
				CopyDisplaySettings(DisplayModeOption.Highlight, value);

				for (int i = 0; i < Collection.Count; i++)
				{
					Collection.SetDisplaySettings(i, DisplayModeOption.Highlight, null);
				}
			}
		}

		/// <summary>
		/// Cluster display setting.
		/// </summary>
		public ClusterDisplaySettings ClusterDisplaySettings
		{
			get
			{
				return GetClusterDisplaySettings(DisplayModeOption.Normal);
			}
			set
			{
				if (value == null) return;
				// Stores the layer's normal cluster settings first, then rebuilds the cluster
				// styles from them.
				UpdateClusterSettings(DisplayModeOption.Normal, value);

				ClusterBallPinExtensions.RefreshClusterStyles(Clusters);

				// Re-applies Normal only to clusters already shown as Normal, so highlighted
				// clusters keep their look until their mode changes.
				for (int i = 0; i < Clusters.Count; i++)
				{
					if (Clusters.GetDisplayMode(i) !=
						DisplayModeOption.Normal) continue;
					Clusters.SetDisplayModeAsync(i,
						DisplayModeOption.Normal);
				}
			}
		}

		/// <summary>
		/// Cluster display setting.
		/// </summary>
		public ClusterDisplaySettings ClusterHighlightDisplaySettings
		{
			set
			{
				if (value == null) return;
				UpdateClusterSettings(DisplayModeOption.Highlight, value);

				// Only clusters currently highlighted are re-applied; clusters in Normal mode are
				// left unchanged.
				for (int i = 0; i < Clusters.Count; i++)
				{
					if (Clusters.GetDisplayMode(i) !=
						DisplayModeOption.Highlight) continue;
					Clusters.SetDisplayModeAsync(i,
						DisplayModeOption.Highlight);
				}
			}
		}

		/// <summary>
		/// Marker collection.
		/// </summary>
		public ClusterableBallPinCollection Collection
		{
			get => collection;
			private set => collection = value;
		}

		/// <summary>
		/// Cluster collection.
		/// </summary>
		public ClusterableBallPinClusterCollection Clusters
		{
			get => clusters;
			private set => clusters = value;
		}

		#endregion Public properties

		#region Constructors

		/// <summary>
		/// Constructs thie ball pin layer.
		/// </summary>
		internal ClusterableBallPinLayer(MapServiceBase map, string name, object tag = null) : base(map, FeatureLayerTypeOption.Marker, name, tag)
		{
			// Defaults: every interaction flag is on except dragging, and the layer starts visible
			// at z-index 0.
			zIndex = 0;
			clusterClickable = true;
			clusterInspectable = true;
			showDescription = true;
			inspectable = true;
			clickable = true;
			doubleClickable = true;
			visible = true;
			draggable = false;
			
			// Both collections are created with this layer as owner before any display settings
			// are set.
			Collection = new ClusterableBallPinCollection(this);
			Clusters = new ClusterableBallPinClusterCollection(this);

			SetDisplaySettings(DisplayModeOption.Normal, new BallPinDisplaySettings());
			// Highlighted pins differ from normal ones only by a light blue fill.
			SetDisplaySettings(DisplayModeOption.Highlight, new BallPinDisplaySettings()
			{
				FillColor = CalvobexColor.LightBlue,
			});

			SetClusterSettings(DisplayModeOption.Normal, new ClusterDisplaySettings());

			// Highlighted clusters are blue in all five size classes, so a highlight looks the
			// same at every cluster size.
			var highlightClusterSettings = new ClusterDisplaySettings();
			highlightClusterSettings.SetClusterColor(ClusterSizeOption.Small, CalvobexColor.Blue);
			highlightClusterSettings.SetClusterColor(ClusterSizeOption.Medium, CalvobexColor.Blue);
			highlightClusterSettings.SetClusterColor(ClusterSizeOption.Large, CalvobexColor.Blue);
			highlightClusterSettings.SetClusterColor(ClusterSizeOption.VeryLarge, CalvobexColor.Blue);
			highlightClusterSettings.SetClusterColor(ClusterSizeOption.ExterseLarge, CalvobexColor.Blue);
			SetClusterSettings(DisplayModeOption.Highlight, highlightClusterSettings);
		}

		#endregion Constructors
	}
}
