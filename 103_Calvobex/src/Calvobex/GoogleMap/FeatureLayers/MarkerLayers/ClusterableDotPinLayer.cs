/*
 * Manages a map layer of dot pins that can be grouped into clusters. It holds a pin collection
 * (Collection) and a cluster collection (Clusters), and passes layer-wide settings down to them.
 * Most flag setters store the value and then loop over every pin by index, so a value set on an
 * empty layer is kept but reaches no pin. Pin display settings are copied into the base class per
 * display mode, and then each pin is told to reapply that mode. Cluster settings work the same
 * way, but only clusters already in the matching mode are refreshed.
 */
using System.Runtime.CompilerServices;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Collections.ClusterCollections;

namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
	public sealed class ClusterableDotPinLayer : ClusertableMarkerLayer
	{
		bool clusterClickable;

		public bool ClusterClickable
		{
			get
			{
				return clusterClickable;
			}
			set
			{
				clusterClickable = value;
				Clusters.ApplyVisibility(value);
			}
		}

		bool clusterInspectable;

		public bool ClusterInspectable
		{
			get
			{
				return clusterInspectable;
			}
		}

		bool showDescription;

		public bool ShowDescription
		{
			get
			{
				return showDescription;
			}
			set
			{
				showDescription = value;
				for (int i = 0; i < Collection.Count; i++)
				{
					Collection.SetShowDescription(i, value);
				}
			}
		}

		bool inspectable;

		public bool Inspectable
		{
			set
			{
				inspectable = value;
				for (int i = 0; i < Collection.Count; i++)
				{
					Collection.SetInspectable(i, value);
				}
			}
		}

		bool clickable;

		public bool Clickable
		{
			get
			{
				return clickable;
			}
			set
			{
				clickable = value;
				for (int i = 0; i < Collection.Count; i++)
				{
					Collection.SetClickable(i, value);
				}
			}
		}

		bool doubleClickable;

		public bool DoubleClickable
		{
			set
			{
				doubleClickable = value;
				for (int i = 0; i < Collection.Count; i++)
				{
					Collection.SetDoubleClickable(i, value);
				}
			}
		}

		bool visible;

		public override bool Visible
		{
			set
			{
				// Unlike the other setters, this returns before storing the value when there are
				// no pins, so the visible field keeps its old value on an empty layer.
				if (Collection.Count == 0)
				{
					return;
				}
				visible = value;
				Collection.SetVisible(value);
			}
		}

		int zIndex = 0;

		public int ZIndex
		{
			set
			{
				// A negative value is ignored and the stored z-index stays unchanged, while zero
				// is accepted. On an empty layer a valid value is still stored, because the count
				// check comes after the assignment.
				if (value < 0)
				{
					return;
				}
				zIndex = value;
				if (Collection.Count == 0)
				{
					return;
				}
				Collection.SetZIndex(zIndex);
			}
		}

		bool draggable;

		public bool Draggable
		{
			get
			{
				return draggable;
			}
			set
			{
				draggable = value;
				for (int i = 0; i < Collection.Count; i++)
				{
					Collection.SetDraggable(i, value);
				}
			}
		}

		public ClusterableDotPinCollection Collection
		{
			get;
			private set;
		}

		public DotPinDisplaySettings DisplaySettings
		{
			set
			{
				if (value == null)
				{
					return;
				}
				// The layer-level Normal settings are updated first, and then every pin reapplies
				// the Normal mode with a null settings argument, so the pins depend on the copy
				// made here.
				CopyDisplaySettings(DisplayModeOption.Normal, value);
				for (int i = 0; i < Collection.Count; i++)
				{
					Collection.SetDisplaySettings(i, DisplayModeOption.Normal, null);
				}
			}
		}

		public DotPinDisplaySettings HighlightDisplaySettings
		{
			get
			{
				return GetDisplaySettings(DisplayModeOption.Highlight) as DotPinDisplaySettings;
			}
			set
			{
				if (value == null)
				{
					return;
				}
				CopyDisplaySettings(DisplayModeOption.Highlight, value);
				for (int i = 0; i < Collection.Count; i++)
				{
					Collection.SetDisplaySettings(i, DisplayModeOption.Highlight, null);
				}
			}
		}

		public ClusterableDotPinClusterCollection Clusters
		{
			get;
			private set;
		}

		public ClusterDisplaySettings ClusterDisplaySettings
		{
			set
			{
				if (value == null)
				{
					return;
				}
				UpdateClusterSettings(DisplayModeOption.Normal, value);
				// This runs before the refresh loop, and only in the Normal setter; the Highlight
				// setter does not call it.
				DotPinClusterExtensions.PushDotClusterSizeOptionNames(Clusters);
				for (int i = 0; i < Clusters.Count; i++)
				{
					// A cluster currently in another mode is skipped. For example, a highlighted
					// cluster keeps its highlight look until it switches back to Normal.
					if (Clusters.GetDisplayMode(i) != DisplayModeOption.Normal)
					{
						continue;
					}
					Clusters.SetDisplayModeAsync(i, DisplayModeOption.Normal);
				}
			}
		}

		public ClusterDisplaySettings ClusterHighlightDisplaySettings
		{
			set
			{
				if (value == null)
				{
					return;
				}
				UpdateClusterSettings(DisplayModeOption.Highlight, value);
				for (int i = 0; i < Clusters.Count; i++)
				{
					if (Clusters.GetDisplayMode(i) != DisplayModeOption.Highlight)
					{
						continue;
					}
					Clusters.SetDisplayModeAsync(i, DisplayModeOption.Highlight);
				}
			}
		}

		internal ClusterableDotPinLayer(
			MapServiceBase owner,
			string name,
			object tag = null)
			:
			base(
				owner,
				FeatureLayerTypeOption.ClusterableDotPinLayer,
				name,
				tag)
		{
			Collection = new ClusterableDotPinCollection(this);
			// By default every interaction and display flag is on except dragging, and the z-index
			// starts at zero.
			clusterClickable = true;
			clusterInspectable = true;
			showDescription = true;
			inspectable = true;
			clickable = true;
			doubleClickable = true;
			visible = true;
			zIndex = 0;
			draggable = false;
			Clusters = new ClusterableDotPinClusterCollection(this);
			// These settings become the Highlight cluster settings, with all five size options set
			// to the default color. The Normal mode instead gets a fresh ClusterDisplaySettings
			// with no colors set here.
			var clusterSettings = new ClusterDisplaySettings();
			clusterSettings.SetClusterColor(
				ClusterSizeOption.Default,
				ClusterSizeLookup.DefaultColor);
			clusterSettings.SetClusterColor(
				ClusterSizeOption.Small,
				ClusterSizeLookup.DefaultColor);
			clusterSettings.SetClusterColor(
				ClusterSizeOption.Medium,
				ClusterSizeLookup.DefaultColor);
			clusterSettings.SetClusterColor(
				ClusterSizeOption.Large,
				ClusterSizeLookup.DefaultColor);
			clusterSettings.SetClusterColor(
				ClusterSizeOption.VeryLarge,
				ClusterSizeLookup.DefaultColor);
			SetClusterSettings(
				DisplayModeOption.Normal,
				new ClusterDisplaySettings());
			SetClusterSettings(
				DisplayModeOption.Highlight,
				clusterSettings);
			SetDisplaySettings(
				DisplayModeOption.Normal,
				new DotPinDisplaySettings());
			// Highlighted pins differ from normal pins only by a light blue fill; every other
			// field keeps the DotPinDisplaySettings default.
			SetDisplaySettings(
				DisplayModeOption.Highlight,
				new DotPinDisplaySettings
				{
					FillColor = CalvobexColor.LightBlue
				});
		}
	}
}
