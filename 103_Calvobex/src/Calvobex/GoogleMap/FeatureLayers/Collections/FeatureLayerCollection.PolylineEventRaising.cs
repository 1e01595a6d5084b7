/*
 * Turns pointer notifications, each given as a layer key, a feature id, client coordinates and a
 * latitude/longitude pair, into typed event arguments and passes them to the delegate fields of
 * this partial class. Each Raise method returns early when its delegate field is null, so no
 * argument objects are built when nothing subscribes. Drag notifications and SetPolylinePath also
 * parse a path string with ToGeoPath and write the result into the polyline layer that
 * GetPolylineLayer finds for the key. This keeps the stored geometry in step with the shape on the
 * map. The sender of every event is this collection, not the individual layer.
 */
using System;
using System.Drawing;

using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.FeatureLayers.Events;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.GeoData.Extensions;

namespace Calvobex.GoogleMap.FeatureLayers.Collections
{
    public sealed partial class FeatureLayerCollection
    {
        internal void RaiseMouseDown(string layerKey, int id, double clientX, double clientY, double latitude, double longitude)
        {
            if (featureMouseEvent1 == null)
                return;

            // Unlike the other methods here, mouse down and mouse up keep fractional client
            // coordinates by casting to float, so a clientX of 10.75 stays 10.75.
            PointF pointF = new PointF((float)clientX, (float)clientY);
            LatLng geoPoint = new LatLng(latitude, longitude);

            featureMouseEvent1(this, new FeatureMouseEventArgs(layerKey, id, pointF, geoPoint));
        }

        internal void RaiseMouseUp(string layerKey, int id, double clientX, double clientY, double latitude, double longitude)
        {
            if (featureMouseEvent2 == null)
                return;

            PointF pointF = new PointF((float)clientX, (float)clientY);
            LatLng geoPoint = new LatLng(latitude, longitude);

            featureMouseEvent2(this, new FeatureMouseEventArgs(layerKey, id, pointF, geoPoint));
        }

        /// <summary>
        /// Enter, leave, hover and wheel all build the same FeatureMouseEventArgs and differ only
        /// in which delegate field receives it.
        /// </summary>
        internal void RaiseMouseEnter(string layerKey, int id, double clientX, double clientY, double latitude, double longitude)
        {
            if (featureMouseEvent3 == null)
                return;

            // The int casts truncate toward zero, so a clientX of 12.7 becomes 12 and -3.9 becomes
            // -3.
            Point point = new Point((int)clientX, (int)clientY);
            LatLng geoPoint = new LatLng(latitude, longitude);

            featureMouseEvent3(this, new FeatureMouseEventArgs(layerKey, id, point, geoPoint));
        }

        internal void RaiseClick(string layerKey, int id, double clientX, double clientY, double latitude, double longitude, int button)
        {
            if (clickHandler == null)
            {
                return;
            }

            Point point = new Point((int)clientX, (int)clientY);
            LatLng geoPoint = new LatLng(latitude, longitude);

            // The enum cast does no range check, so any int becomes a MouseButtonOption, including
            // values with no named member.
            MouseButtonOption btnOption = (MouseButtonOption)button;

            clickHandler(this, new FeatureMouseClickEventArgs(layerKey, id, point, geoPoint, btnOption));
        }

        internal void RaiseDoubleClick(string layerKey, int id, double clientX, double clientY, double latitude, double longitude)
        {
            if (doubleClickHandler == null)
                return;

            Point point = new Point((int)clientX, (int)clientY);
            LatLng geoPoint = new LatLng(latitude, longitude);   

            doubleClickHandler(this, new FeatureMouseDoubleClickEventArgs(layerKey, id, point, geoPoint));
        }

        internal void RaiseDrag(string layerKey, int id, double clientX, double clientY, double latitude, double longitude, string path)
        {
            Point point = new Point((int)clientX, (int)clientY);
            LatLng geoPoint = new LatLng(latitude, longitude);

            // The path is written before the subscribers are checked, so the stored geometry
            // follows the drag even when no handler is attached. If the key does not name a
            // polyline layer, the update is skipped but the event is still raised.
            PolylineLayer polyLayer = GetPolylineLayer(layerKey);
            if (polyLayer != null)
            {
                Path newPath = path.ToGeoPath();         
                polyLayer.Collection.SetPath(id, newPath);
            }

            // Copying the field to a local means the null check and the call see the same
            // delegate, even if a handler is removed between them.
            EventHandler<FeatureDragEventArgs> handler = dragHandler;
            if (handler == null)
                return;

            handler(this, new FeatureDragEventArgs(layerKey, id, point, geoPoint));
        }

        /// <summary>
        /// Replaces the stored path of feature id in the named polyline layer without raising any
        /// event; an unknown layer key makes the call do nothing.
        /// </summary>
        internal void SetPolylinePath(string layerKey, int id, bool editable, string path)
        {
            PolylineLayer polyLayer = GetPolylineLayer(layerKey);
            if (polyLayer == null)
                return;

            Path newPath = path.ToGeoPath();
            polyLayer.Collection.SetPath(id, newPath);
        }

        internal void RaiseMouseLeave(string layerKey, int id, double clientX, double clientY, double latitude, double longitude)
        {
            if (featureMouseEvent9 == null)
                return;

            Point point = new Point((int)clientX, (int)clientY);
            LatLng geoPoint = new LatLng(latitude, longitude);

            featureMouseEvent9(this, new FeatureMouseEventArgs(layerKey, id, point, geoPoint));
        }

        internal void RaiseMouseHover(string layerKey, int id, double clientX, double clientY, double latitude, double longitude)
        {
            if (featureMouseEvent10 == null)
                return;

            Point point = new Point((int)clientX, (int)clientY);
            LatLng geoPoint = new LatLng(latitude, longitude);

            featureMouseEvent10(this, new FeatureMouseEventArgs(layerKey, id, point, geoPoint));
        }

        /// <summary>
        /// No scroll amount is passed in or forwarded, so wheel handlers receive only the position,
        /// layer key and id.
        /// </summary>
        internal void RaiseMouseWheel(string layerKey, int id, double clientX, double clientY, double latitude, double longitude)
        {
            if (featureMouseEvent11 == null)
                return;

            Point point = new Point((int)clientX, (int)clientY);
            LatLng geoPoint = new LatLng(latitude, longitude);

            featureMouseEvent11(this, new FeatureMouseEventArgs(layerKey, id, point, geoPoint));
        }

        /// <summary>
        /// Right click reuses FeatureMouseClickEventArgs and converts the button number the same
        /// way as RaiseClick. It uses its own delegate field, so click and right-click subscribers
        /// are kept separate.
        /// </summary>
        internal void RaiseRightClick(string layerKey, int id, double clientX, double clientY, double latitude, double longitude, int button)
        {
            if (featureMouseClickEvent12 == null)
                return;

            Point point = new Point((int)clientX, (int)clientY);
            LatLng geoPoint = new LatLng(latitude, longitude);

            MouseButtonOption btnOption = (MouseButtonOption)button;

            featureMouseClickEvent12(this, new FeatureMouseClickEventArgs(layerKey, id, point, geoPoint, btnOption));
        }

        /// <summary>
        /// Right double click shares FeatureMouseDoubleClickEventArgs with RaiseDoubleClick but is
        /// raised through its own delegate field.
        /// </summary>
        internal void RaiseRightDoubleClick(string layerKey, int id, double clientX, double clientY, double latitude, double longitude)
        {
            if (featureMouseDoubleClickEvent13 == null)
                return;

            Point point = new Point((int)clientX, (int)clientY);
            LatLng geoPoint = new LatLng(latitude, longitude);

            featureMouseDoubleClickEvent13(this, new FeatureMouseDoubleClickEventArgs(layerKey, id, point, geoPoint));
        }
    }
}
