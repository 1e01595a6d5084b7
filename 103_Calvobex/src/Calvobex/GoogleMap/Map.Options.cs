/*
 * Map options are read and written through pairs of members on the map control. Each getter passes
 * a reader method to GetOptionAsync and returns the resulting task. Each setter first calls
 * canvas.EnsureInitialized, then stores the value in a field, then forwards that field to
 * dataLayerClient through a numbered SetFlag call. The center setter instead updates centerPoint
 * and hands it to eventRouter.
 */
using System.Threading.Tasks;
using System.Windows.Forms;

using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.FeatureLayers.ShapeLayers;
using Calvobex.GoogleMap.FeatureLayers.ShapeLayers.DataLayers;
using Calvobex.GoogleMap.FeatureLayers.ShapeLayers.DataLayers.ShapeData;
using Calvobex.GoogleMap.FeatureLayers.ShapeLayers.DataLayers.ShapeData.Impl;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.GeoData.Extensions;
using Calvobex.GoogleMap.JsonSerializer.Impl;
using Calvobex.GoogleMap.LatLngSettings;
using Calvobex.GoogleMap.LatLngSettings.Impl;
using Calvobex.GoogleMap.LicenseSettings;
using Calvobex.GoogleMap.MapControl.Events;
using Calvobex.GoogleMap.MapControl.Events.Delegates;
using Calvobex.GoogleMap.MapSettings;
using Calvobex.Runtime.Environment.OperatingSystem;

namespace Calvobex.GoogleMap
{
    public partial class Map : UserControl, IMapControl
    {
        public Task<LatLng> GetMapCenterAsync()
        {
            // The task from GetOptionAsync is returned without being awaited, so callers await the
            // center read themselves.
            return GetOptionAsync<LatLng>(_latLngMapControlLogic.GetCenterAsync);
        }

        /// <summary>
        /// The center position of the map is moved to the specified coordinate.
        /// </summary>
        public void SetMapCenter(LatLng mapCenter)
        {
            // Initialization runs before the null check, so even a null argument brings the canvas
            // up.
            canvas.EnsureInitialized();

            if (mapCenter == null)
            {
                // A null center returns quietly, leaving centerPoint and the event router
                // unchanged.
                return;
            }

            // centerPoint is updated in place, not reassigned, so the router receives the same
            // object the control keeps.
            centerPoint.CopyFrom(
                mapCenter);

            eventRouter.SetLatLng(
                centerPoint);
        }

        public Task<bool> GetMap45DegreeImageryEnableAsync()
        {
            return GetOptionAsync<bool>(ReadMap45DegreeImageryEnableAsync);
        }

        /// <summary>
        /// Set whether or not to use the map of gmap45.
        /// </summary>
        public void SetMap45DegreeImageryEnable(bool enable)
        {
            canvas.EnsureInitialized();

            // The setting is kept in isReady, and that field, not the argument, is what SetFlagOne
            // receives.
            isReady = enable;

            dataLayerClient.SetFlagOne(
                isReady);
        }

        public Task<bool> GetMapDoubleClickZoomEnableAsync()
        {
            return GetOptionAsync<bool>(ReadMapDoubleClickZoomEnableAsync);
        }

        /// <summary>
        /// Set whether or not to allow zoom operation with double click on the map..
        /// </summary>
        public void SetMapDoubleClickZoomEnable(bool enable)
        {
            canvas.EnsureInitialized();

            doubleClickZoomEnabled = enable;

            dataLayerClient.SetFlagTwo(
                doubleClickZoomEnabled);
        }

        public Task<bool> GetMapDraggableAsync()
        {
            return GetOptionAsync<bool>(ReadMapDraggableAsync);
        }

        /// <summary>
        /// Set whether or not to allow drag operation on the map.
        /// </summary>
        public void SetMapDraggable(bool draggable)
        {
            canvas.EnsureInitialized();

            // The this. qualifier is required because the parameter shadows the field with the
            // same name.
            this.draggable = draggable;

            dataLayerClient.SetFlagThree(
                this.draggable);
        }

        public Task<bool> GetMapKeyboardShortcutsEnableAsync()
        {
            return GetOptionAsync<bool>(ReadMapKeyboardShortcutsEnableAsync);
        }

        public Task<bool> GetMapTypeControlEnableAsync()
        {
            return GetOptionAsync<bool>(ReadMapTypeControlEnableAsync);
        }

        /// <summary>
        /// Set whether the MapType ID will be displayed.
        /// </summary>
        public void SetMapTypeControlEnable(bool enable)
        {
            canvas.EnsureInitialized();

            // This setter stores the value in isAutoPanEnabled and sends it as flag five.
            isAutoPanEnabled = enable;

            dataLayerClient.SetFlagFive(
                isAutoPanEnabled);
        }

        public Task<bool> GetMapOverviewControlEnableAsync()
        {
            return GetOptionAsync<bool>(ReadMapOverviewControlEnableAsync);
        }

        /// <summary>
        /// Set whether the Pan Control icon will be displayed.
        /// </summary>
        public void SetMapPanControlEnable(bool enable)
        {
            canvas.EnsureInitialized();

            // The pan control setting is stored in isDoubleClickZoom and sent as flag seven. This
            // field is separate from doubleClickZoomEnabled, which SetMapDoubleClickZoomEnable
            // uses with flag two.
            isDoubleClickZoom = enable;

            dataLayerClient.SetFlagSeven(
                isDoubleClickZoom);
        }
    }
}
