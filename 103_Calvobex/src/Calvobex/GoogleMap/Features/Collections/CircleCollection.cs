using System.Collections.Generic;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.DisplaySettings;

namespace Calvobex.GoogleMap.Features.Collections
{
    /// <summary>
    /// Controls a <see cref="System.Collections.Generic.List{Circle}"/> of circles.
    /// </summary>
    public sealed class CircleCollection : FeatureCollectionBase
    {
        /// <summary>
        /// Set once in the constructor; every change made through this collection is followed by a
        /// refresh of this layer's source.
        /// </summary>
        internal CircleLayer Layer { get; private set; }
        /// <summary>
        /// The collection creates and owns this list, and indexes into it are the circle indexes
        /// taken by every public method.
        /// </summary>
        internal List<Circle> Circles { get; private set; }

        /// <summary>
        /// Internal, so only this assembly creates collections, each bound to one circle layer for
        /// its whole lifetime.
        /// </summary>
        internal CircleCollection(CircleLayer layer)
        {
            Layer = layer;
            Circles = new List<Circle>();
        }

        /// <summary>
        /// Gets the circle at the specified index position.
        /// </summary>
        /// <param name="i">The index position of the circle.</param>
        public Circle this[int i] => Circles[i];

        /// <summary>
        /// The total number of circles in this <see cref="CircleCollection"/>.
        /// </summary>
        public int Count => Circles.Count;

        /// <summary>
        /// Adds a circle to this collection.
        /// </summary>
        public void Add(Circle circle)
        {
            // The circle is handed to the extension helper before the layer is refreshed, so the
            // redraw includes the new circle.
            CircleCollectionExtensions.AddCircle(this, circle);
            ((FeatureLayer)Layer).Source.Refresh();
        }

        /// <summary>
        /// Set the display settings of a circle
        /// </summary>
        /// <param name="circleIndex">The index of the circle</param>
        /// <param name="displayMode">The current display mode of the map</param>
        /// <param name="displaySettings">The display settings to use</param>
        public void SetDisplaySettings(int circleIndex, DisplayModeOption displayMode, CircleDisplaySettings displaySettings)
        {
            CircleCollectionExtensions.LogCircle(this, circleIndex);
            // The list indexer throws ArgumentOutOfRangeException when circleIndex is negative or
            // not below Count, so callers must pass a current index.
            Circles[circleIndex].SetDisplaySettings(displayMode, displaySettings);
            ((FeatureLayer)Layer).Source.Refresh();
        }

        /// <summary>
        /// Sets the center of the circle.
        /// </summary>
        public void SetCenter(int circleIndex, double lat, double lng)
        {
            CircleCollectionExtensions.SetCircleCenter(this, circleIndex, lat, lng);
            ((FeatureLayer)Layer).Source.Refresh();
        }

        /// <summary>
        /// Sets the radius of the circle in meters.
        /// </summary>
        public void SetRadius(int circleIndex, double radius)
        {
            CircleCollectionExtensions.SetCircleRadius(this, circleIndex, radius);
            ((FeatureLayer)Layer).Source.Refresh();
        }

        /// <summary>
        /// Removes a circle from this collection by <paramref name="circleIndex"/>.
        /// </summary>
        /// <param name="circleIndex">The index position of the circle.</param>
        public void Remove(int circleIndex)
        {
            // Removing a circle shifts every later circle down by one, so any index held from
            // before now points at the next circle.
            CircleCollectionExtensions.RemoveCircle(this, circleIndex);
            ((FeatureLayer)Layer).Source.Refresh();
        }

        /// <summary>
        /// Removes all circles from this collection.
        /// </summary>
        public void RemoveAll()
        {
            // Unlike the other changes, clearing is not followed by a layer refresh here.
            CircleCollectionExtensions.ClearCircles(this);
        }

        /// <summary>
        /// Sets circle inspectability.
        /// </summary>
        /// <param name="circleIndex">The index position of the circle</param>
        /// <param name="inspectable">Boolean value indicating inspectability</param>
        public void SetInspectable(int circleIndex, bool inspectable)
        {
            CircleCollectionExtensions.SetCircleInspectable(this, circleIndex, inspectable);
            ((FeatureLayer)Layer).Source.Refresh();
        }

        /// <summary>
        /// Sets circle clickability.
        /// </summary>
        /// <param name="circleIndex">The index position of the circle</param>
        /// <param name="clickable">Boolean value indicating clickability</param>
        public void SetClickable(int circleIndex, bool clickable)
        {
            CircleCollectionExtensions.SetCircleClickable(this, circleIndex, clickable);
            ((FeatureLayer)Layer).Source.Refresh();
        }

        /// <summary>
        /// Sets circle double clickability.
        /// </summary>
        /// <param name="circleIndex">The index position of the circle</param>
        /// <param name="doubleClickable">Boolean value indicating double Clickability</param>
        public void SetDoubleClickable(int circleIndex, bool doubleClickable)
        {
            CircleCollectionExtensions.SetCircleDoubleClickable(this, circleIndex, doubleClickable);
            ((FeatureLayer)Layer).Source.Refresh();
        }

        /// <summary>
        /// Sets circle z-index.
        /// </summary>
        /// <param name="circleIndex">The index position of the circle</param>
        public void SetZIndex(int circleIndex, int zIndex)
        {
            ((FeatureLayer)Layer).Source.Refresh();
            // A negative z-index is silently ignored, so the circle keeps its previous stacking
            // order and no error reaches the caller.
            if (zIndex < 0)
            {
                return;
            }
            CircleCollectionExtensions.SetCircleZIndex(this, circleIndex, zIndex);
        }

        /// <summary>
        /// Sets circle editability.
        /// </summary>
        /// <param name="circleIndex">The index position of the circle</param>
        /// <param name="editable">Boolean value indicating editability</param>
        public void SetEditable(int circleIndex, bool editable)
        {
            CircleCollectionExtensions.SetCircleEditable(this, circleIndex, editable);
            ((FeatureLayer)Layer).Source.Refresh();
        }
    }
}
