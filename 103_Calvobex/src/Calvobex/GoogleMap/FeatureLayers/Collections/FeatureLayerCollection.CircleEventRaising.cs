/*
 * Turns low-level feature notifications, which carry a layer name, a feature id, pixel x/y and a
 * latitude/longitude as doubles, into typed event arguments. It passes them to the collection's
 * handler delegates, with the collection as the sender. Most methods return early when their
 * delegate is null, so no arguments are built without a subscriber. The drag and update methods
 * first write the reported center and radius into the named circle layer's collection. If no
 * circle layer has that name, the write is skipped and the drag handlers still run.
 */
using Calvobex.GoogleMap.FeatureLayers.CircleCollections;
using Calvobex.GoogleMap.FeatureLayers.CircleCollections.Events;
using Calvobex.GoogleMap.FeatureLayers.Events;
using Calvobex.GoogleMap.GeoData;
using System.Drawing;
using System.Windows.Forms;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Events;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {

        #region Internal methods

        /// <summary>
        /// Pixel coordinates arrive as doubles and are narrowed with an int cast, which truncates
        /// toward zero: x = 12.9 and y = -3.7 give Point(12, -3).
        /// </summary>
        internal void RaiseFeatureMouseMove(string layerName, int id, double x, double y, double lat, double lng)
        {
            // Checking the delegate before building the Point and LatLng means no event arguments
            // are allocated when nobody is listening.
            if (circleMouseMoveHandler == null)
                return;

            Point point = new Point((int)x, (int)y);
            LatLng latLng = new LatLng(lat, lng);

            circleMouseMoveHandler(this, new FeatureMouseEventArgs(layerName, id, point, latLng));
        }

        internal void RaiseFeatureMouseOver(string layerName, int id, double x, double y, double lat, double lng)
        {
            if (circleMouseOutHandler == null)
                return;

            Point point = new Point((int)x, (int)y);
            LatLng latLng = new LatLng(lat, lng);

            circleMouseOutHandler(this, new FeatureMouseEventArgs(layerName, id, point, latLng));
        }

        internal void RaiseFeatureMouseOut(string layerName, int id, double x, double y, double lat, double lng)
        {
            if (circleMouseOverHandler == null)
                return;

            Point point = new Point((int)x, (int)y);
            LatLng latLng = new LatLng(lat, lng);

            circleMouseOverHandler(this, new FeatureMouseEventArgs(layerName, id, point, latLng));
        }

        /// <summary>
        /// buttons arrives as a raw integer and is cast directly to MouseButtonOption, so its value
        /// must follow that enum's values.
        /// </summary>
        internal void RaiseFeatureClick(string layerName, int id, double x, double y, double lat, double lng, int buttons)
        {
            if (circleMouseClickHandler == null)
                return;

            Point point = new Point((int)x, (int)y);
            LatLng latLng = new LatLng(lat, lng);

            circleMouseClickHandler(this, new FeatureMouseClickEventArgs(layerName, id, point, latLng, (MouseButtonOption)buttons));
        }

        internal void RaiseFeatureDoubleClick(string layerName, int id, double x, double y, double lat, double lng)
        {
            if (circleMouseDoubleClickHandler == null)
                return;

            Point point = new Point((int)x, (int)y);
            LatLng latLng = new LatLng(lat, lng);

            circleMouseDoubleClickHandler(this, new FeatureMouseDoubleClickEventArgs(layerName, id, point, latLng));
        }

        /// <summary>
        /// cx, cy and radius describe the circle's new geometry. They are separate from the pointer
        /// position (x/y and lat/lng) that goes into the event arguments.
        /// </summary>
        internal void RaiseFeatureDrag(string layerName, int id, double x, double y, double lat, double lng, double cx, double cy, double radius)
        {
            Point point = new Point((int)x, (int)y);
            LatLng latLng = new LatLng(lat, lng);

            CircleLayer circleLayer = GetCircleLayer(layerName);

            if (circleLayer != null)
            {
                // The geometry is stored before the handler is invoked, so a handler that reads
                // the circle during the drag sees the updated center and radius.
                circleLayer.Collection.SetCenter(id, cx, cy);
                circleLayer.Collection.SetRadius(id, radius);
            }

            // ?.Invoke reads the delegate once, so no separate null check is needed. Unlike the
            // mouse methods, the collection update above runs even when there is no subscriber.
            circleDragStartHandler?.Invoke(this, new FeatureDragEventArgs(layerName, id, point, latLng));
        }

        /// <summary>
        /// Follows the same steps as RaiseFeatureDrag when the drag ends, so the final center and
        /// radius are stored before circleDragEndHandler runs.
        /// </summary>
        internal void RaiseFeatureDragEnd(string layerName, int id, double x, double y, double lat, double lng, double cx, double cy, double radius)
        {
            Point point = new Point((int)x, (int)y);
            LatLng latLng = new LatLng(lat, lng);

            CircleLayer circleLayer = GetCircleLayer(layerName);

            if (circleLayer != null)
            {
                circleLayer.Collection.SetCenter(id, cx, cy);
                circleLayer.Collection.SetRadius(id, radius);
            }

            circleDragEndHandler?.Invoke(this, new FeatureDragEventArgs(layerName, id, point, latLng));
        }

        /// <summary>
        /// Stores a circle's radius and center without raising any event. It does nothing when
        /// GetCircleLayer finds no layer with that name.
        /// </summary>
        internal void UpdateCircleLayer(string layerName, int id, bool entering, double lat, double lng, double radius)
        {
            CircleLayer circleLayer = GetCircleLayer(layerName);

            if (circleLayer != null)
            {
                circleLayer.Collection.SetRadius(id, radius);
                circleLayer.Collection.SetCenter(id, lat, lng);
            }
        }

        /// <summary>
        /// Builds the same point and coordinate arguments as the other mouse methods, but reports
        /// through featureMouseDown.
        /// </summary>
        internal void RaiseFeatureMouseDown(string layerName, int id, double x, double y, double lat, double lng)
        {
            if (featureMouseDown == null)
                return;

            Point point = new Point((int)x, (int)y);
            LatLng latLng = new LatLng(lat, lng);

            featureMouseDown(this, new FeatureMouseEventArgs(layerName, id, point, latLng));
        }

        internal void RaiseFeatureMouseUp(string layerName, int id, double x, double y, double lat, double lng)
        {
            if (featureMouseEvent26 == null)
                return;

            Point point = new Point((int)x, (int)y);
            LatLng latLng = new LatLng(lat, lng);

            featureMouseEvent26(this, new FeatureMouseEventArgs(layerName, id, point, latLng));
        }

        internal void RaiseFeatureMouseLeave(string layerName, int id, double x, double y, double lat, double lng)
        {
            if (featureMouseEvent27 == null)
                return;

            Point point = new Point((int)x, (int)y);
            LatLng latLng = new LatLng(lat, lng);

            featureMouseEvent27(this, new FeatureMouseEventArgs(layerName, id, point, latLng));
        }

        /// <summary>
        /// Has the same shape as RaiseFeatureClick, including the raw buttons cast, but reports
        /// through featureButtonClick.
        /// </summary>
        internal void RaiseFeatureButtonClick(string layerName, int id, double x, double y, double lat, double lng, int buttons)
        {
            if (featureButtonClick == null)
                return;

            Point point = new Point((int)x, (int)y);
            LatLng latLng = new LatLng(lat, lng);

            featureButtonClick(this, new FeatureMouseClickEventArgs(layerName, id, point, latLng, (MouseButtonOption)buttons));
        }

        #endregion
    }
}
