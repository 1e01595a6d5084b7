using System;

using Calvobex.GoogleMap.FeatureLayers.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
	public sealed partial class FeatureLayerCollection
	{
/////*==================================================================*/
		#region Part 1 - Public Events For Clusterable Text Feature Pins
/*--------------------------------------------------------------------*/

		/// <summary>
		/// If set through a FeatureLayerCollection object's "+=" event handler, this
		/// event is raised for all <see cref="ClusterableTextPin"/>'s a user's mouse
		/// hovers over while inside any <see cref="FeatureLayer{TFeature}"/> object
		/// of feature type <see cref="ClusterableTextPin"/>.  NOTE: No event handler
		/// is set for this event by default.
		/// </summary>
		public event EventHandler<FeatureMouseEventArgs> ClusterableTextPinMouseOver;

		/// <summary>
		/// If set through a FeatureLayerCollection object's "+=" event handler, this
		/// event is raised for all <see cref="ClusterableTextPin"/>'s a user's mouse
		/// hovers away from while inside any <see cref="FeatureLayer{TFeature}"/> object
		/// of feature type <see cref="ClusterableTextPin"/>.  NOTE: No event handler is
		/// set for this event by default.
		/// </summary>
		public event EventHandler<FeatureMouseEventArgs> ClusterableTextPinMouseOut;

		/// <summary>
		/// If set through a FeatureLayerCollection object's "+=" event handler, this
		/// event is raised for all <see cref="ClusterableTextPin"/>'s a user's mouse
		/// single-clicks on while inside any <see cref="FeatureLayer{TFeature}"/> object
		/// of feature type <see cref="ClusterableTextPin"/>.  NOTE: No event handler is
		/// set for this event by default.
		/// </summary>
		public event EventHandler<FeatureMouseClickEventArgs> ClusterableTextPinMouseClick;

		/// <summary>
		/// If set through a FeatureLayerCollection object's "+=" event handler, this
		/// event is raised for all <see cref="ClusterableTextPin"/>'s a user's mouse
		/// double-clicks while inside any <see cref="FeatureLayer{TFeature}"/> object
		/// of feature type <see cref="ClusterableTextPin"/>.  NOTE: No event handler is
		/// set for this event by default.
		/// </summary>
		public event EventHandler<FeatureMouseDoubleClickEventArgs> ClusterableTextPinMouseDoubleClick;

		/// <summary>
		/// If set through a FeatureLayerCollection object's "+=" event handler, this
		/// event is raised for all <see cref="ClusterableTextPin"/>'s a user starts
		/// dragging while inside any <see cref="FeatureLayer{TFeature}"/> object
		/// of feature type <see cref="ClusterableTextPin"/>.  NOTE: No event handler is
		/// set for this event by default.
		/// </summary>
		public event EventHandler<FeatureDragEventArgs> ClusterableTextPinDragStart;
		#endregion
	}
}
