using System;

using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
	/// <summary>
	/// Represents a feature layer collection.
	/// </summary>
	public sealed partial class FeatureLayerCollection
	{
		#region Events

		#region Clusterable Bubble Pin

		/// <summary>
		/// Occurs when the mouse pointer leaves a clusterable bubble pin feature.
		/// </summary>
		public event EventHandler<FeatureMouseEventArgs> ClusterableBubblePinMouseOut
		{
			// Subscribers are stored in this delegate field, so the same handler added twice runs
			// twice per mouse-out, and removing it once leaves one call.
			add { FeatureMouseHandler24 += value; }
			// Removing a handler that was never added leaves the list unchanged; removing the last
			// one sets the field to null.
			remove { FeatureMouseHandler24 -= value; }
		}

		/// <summary>
		/// Occurs when the mouse button is clicked on a clusterable bubble pin feature.
		/// </summary>
		public event EventHandler<FeatureMouseClickEventArgs> ClusterableBubblePinMouseClick
		{
			add { featureMouseClickEvent142 += value; }
			remove { featureMouseClickEvent142 -= value; }
		}

		/// <summary>
		/// Occurs when the mouse button is double-clicked on a clusterable bubble pin feature.
		/// </summary>
		public event EventHandler<FeatureMouseDoubleClickEventArgs> ClusterableBubblePinMouseDoubleClick
		{
			add { featureMouseDoubleClickEvent143 += value; }
			remove { featureMouseDoubleClickEvent143 -= value; }
		}

		/// <summary>
		/// Occurs at the start of dragging a clusterable bubble pin feature.
		/// </summary>
		public event EventHandler<FeatureDragEventArgs> ClusterableBubblePinDragStart
		{
			// Drag start and drag share an argument type but use separate fields, so a handler
			// added here is not called during the drag itself.
			add { dragStartHandler3 += value; }
			remove { dragStartHandler3 -= value; }
		}

		/// <summary>
		/// Occurs during the dragging of a clusterable bubble pin feature.
		/// </summary>
		public event EventHandler<FeatureDragEventArgs> ClusterableBubblePinDrag
		{
			add { dragHandler4 += value; }
			remove { dragHandler4 -= value; }
		}

		#endregion

		#endregion
	}
}
