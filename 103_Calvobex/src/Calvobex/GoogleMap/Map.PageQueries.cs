/*
 * Reads map state asynchronously through two collaborators, but only once IsMapInitialized is
 * true. The boolean queries and the center query store each result in a field, so calls made
 * before initialization return the last stored value without awaiting anything. The bounds and
 * image queries keep no field and return null instead.
 */
using System;
using System.Drawing;
using System.Threading.Tasks;
using System.Windows.Forms;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.GeoData.Extensions;

namespace Calvobex.GoogleMap
{
    public partial class Map : UserControl, IMapControl
    {
        private async Task<bool> RefreshIsReadyAsync()
        {
            if (IsMapInitialized) {
                isReady = await dataLayerClient.wn();
            }
            return isReady;
        }

        /// <summary>
        /// Returns null rather than a stored value when the map is not initialized, so callers must
        /// handle null.
        /// </summary>
        private async Task<LatLngBounds> FetchBoundsAsync()
        {
            if (IsMapInitialized) {
                LatLngBounds bounds = await eventRouter.iml();
                return bounds;
            }
            return null;
        }

        private async Task<LatLng> FetchCenterAsync()
        {
            if (IsMapInitialized) {
                LatLng center = await eventRouter.imk();
                // Updates centerPoint in place instead of replacing the reference, so the method
                // always returns the same centerPoint object.
                centerPoint.CopyFrom(center);
            }
            return centerPoint;
        }

        private async Task<bool> RefreshDoubleClickZoomEnabledAsync()
        {
            if (IsMapInitialized) {
                doubleClickZoomEnabled = await dataLayerClient.wo();
            }
            return doubleClickZoomEnabled;
        }

        private async Task<bool> RefreshDraggableAsync()
        {
            if (IsMapInitialized) {
                draggable = await dataLayerClient.wp();
            }
            return draggable;
        }

        private async Task<bool> RefreshFullScreenControlEnabledAsync()
        {
            if (IsMapInitialized) {
                isFullScreenControlEnabled = await dataLayerClient.wz();
            }
            return isFullScreenControlEnabled;
        }

        /// <summary>
        /// Like FetchBoundsAsync, this yields null before initialization.
        /// </summary>
        private async Task<Image> FetchImageAsync()
        {
            if (IsMapInitialized) {
                Image image = await eventRouter.imn();
                return image;
            }
            return null;
        }
    }
}
