/*
 * Connects the map script hosted in the control to .NET code. The script calls the internal On*
 * methods with raw numbers, which are packed into LatLng, LatLngBounds and Point values and raised
 * as events, while result callbacks pass JSON on to the directions, places and KML layer objects.
 * FitBounds and PanToBounds work the other way, initializing the canvas before handing bounds to
 * eventRouter. IsMapInitialized is cleared by StartOver before a reload and set again when the
 * init callback arrives.
 */
using System.Drawing;
using System.Windows.Forms;
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap
{
    /// <summary>
    /// Google Map component.
    /// </summary>
    public partial class Map : UserControl, IMapControl
    {
        /// <summary>
        /// Reset all settings and show the default settings.
        /// </summary>
        public void StartOver()
        {
            // The reset runs only while IsLoading is true; at any other time the call does
            // nothing.
            if (!IsLoading)
                return;

            FeatureLayerCollection.RemoveAll();
            KmlLayerCollection.RemoveAll();
            // The flag is cleared before ReloadMap, so it stays false until OnMapInitialized
            // reports the reloaded map.
            IsMapInitialized = false;
            ReloadMap();
        }

        public void FitBounds(GeoData.LatLngBounds bounds)
        {
            // FitBounds goes through SetBounds and PanToBounds through SetViewBounds, and both
            // call canvas.EnsureInitialized first.
            canvas.EnsureInitialized();
            eventRouter.SetBounds(bounds);
        }

        public void PanToBounds(GeoData.LatLngBounds bounds)
        {
            canvas.EnsureInitialized();
            eventRouter.SetViewBounds(bounds);
        }

        /// <summary>
        /// Update proxy settings and restart related internal processes.
        /// </summary>
        public bool RefreshProxySettings()
        {
            return ProxySettings.Refresh();
        }

#region Map - JavaScript Event Listeners
        internal void OnMapInitialized(double latitude, double longitude, int zoom,
            double north, double south, double east, double west)
        {
            // The flag is set before the subscriber check, so the map counts as initialized even
            // when no handler is attached.
            IsMapInitialized = true;

            // With no subscriber, the method returns before building the center and bounds
            // objects; bounds are always passed in north, south, east, west order.
            if (MapInitialized2 == null)
                return;

            var center = new GeoData.LatLng(latitude, longitude);
            var bounds = new GeoData.LatLngBounds(north, south, east, west);
            MapInitialized2?.Invoke(this, new MapInitializedEventArgs(center, zoom, bounds));
        }

        internal void OnMapIdle(double latitude, double longitude, int zoom,
            double north, double south, double east, double west)
        {
            if (MapIdle2 == null)
                return;

            var center = new GeoData.LatLng(latitude, longitude);
            var bounds = new GeoData.LatLngBounds(north, south, east, west);
            MapIdle2?.Invoke(this, new MapIdleEventArgs(center, zoom, bounds));
        }

        internal void OnCenterChanged(double latitude, double longitude)
        {
            if (CenterChanged == null)
                return;

            var center = new GeoData.LatLng(latitude, longitude);
            CenterChanged?.Invoke(this, new MapCenterChangedEventArgs(center));
        }

        internal void OnZoomChanged(int zoom)
        {
            ZoomChanged?.Invoke(this, new MapZoomChangedEventArgs(zoom));
        }

        internal void OnBoundsChanged(double north, double south, double east, double west)
        {
            if (mapBoundsChangedHandler == null)
                return;

            var bounds = new GeoData.LatLngBounds(north, south, east, west);
            mapBoundsChangedHandler?.Invoke(this, new MapBoundsChangedEventArgs(bounds));
        }

        internal void OnMouseMove(double x, double y, double latitude, double longitude)
        {
            // The int casts truncate pixel positions toward zero: 12.9 becomes 12 and -0.5 becomes
            // 0.
            MouseMove?.Invoke(this, new MapMouseEventArgs(new Point((int)x, (int)y), new GeoData.LatLng(latitude, longitude)));
        }

        internal void OnMouseDown(double x, double y, double latitude, double longitude)
        {
            MouseDown?.Invoke(this, new MapMouseEventArgs(new Point((int)x, (int)y), new GeoData.LatLng(latitude, longitude)));
        }

        internal void OnMouseUp(double x, double y, double latitude, double longitude)
        {
            MouseUp?.Invoke(this, new MapMouseEventArgs(new Point((int)x, (int)y), new GeoData.LatLng(latitude, longitude)));
        }

        internal void OnMouseClick(double x, double y, double latitude, double longitude, int button)
        {
            // The script's button number is cast straight to MouseButtonOption, so the values it
            // sends must match the enum's numeric values.
            mapMouseClickHandler?.Invoke(this, new MapMouseClickEventArgs(new Point((int)x, (int)y), new GeoData.LatLng(latitude, longitude), (MouseButtonOption)button));
        }

        internal void OnMouseDoubleClick(double x, double y, double latitude, double longitude)
        {
            mapMouseDoubleClickHandler?.Invoke(this, new MapMouseEventArgs(new Point((int)x, (int)y), new GeoData.LatLng(latitude, longitude)));
        }
#endregion

#region JS Result Callback
        internal void CalculateRoute(int resultCode, string json)
        {
            DirectionsService.OnDirectionsResult(resultCode, json);
        }

        internal void SearchPlaces(int resultCode, string json, bool isSingleResult)
        {
            PlacesService.OnPlaceTextSearch(resultCode, json, isSingleResult);
        }

        internal void FindPlacesNearby(int resultCode, string json)
        {
            // Nearby results go through the same text-search handler, using the overload that
            // takes no single-result flag.
            PlacesService.OnPlaceTextSearch(resultCode, json);
        }

        internal void AddKmlLayer(string url, string metadata)
        {
            KmlLayerCollection.Add(url, metadata);
        }

        internal void AddKmlLayer(string url)
        {
            KmlLayerCollection.Add(url);
        }

#endregion

#region CCallbacks

        internal void InvokeRefresh()
        {
            // BeginInvoke queues actionHandler on the control's thread and returns at once; the
            // call is skipped when ControlHelper.CanInvoke reports false.
            if (ControlHelper.CanInvoke(this))
                this.BeginInvoke(this.actionHandler);
        }

        internal void InvokeResize()
        {
            if (ControlHelper.CanInvoke(this))
                this.BeginInvoke(this.renderer);
        }
#endregion

#region Api Key

        internal void SetApiKey(string key)
        {
            // The key is written as text to the temp file identified by apiKey.
            TempFileHelper.WriteText(apiKey, key);
        }

        internal void LoadApi()
        {
            // Loading the API deletes that temp file, so the key stays on disk only between
            // SetApiKey and LoadApi.
            TempFileHelper.DeleteFile(apiKey);
        }
#endregion
    }
}
