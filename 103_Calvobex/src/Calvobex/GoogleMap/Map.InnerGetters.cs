/*
 * Private async getters for map settings fetch the live value from the data layer client or event
 * router once the map is initialized, store it in the backing field, and otherwise return that
 * field unchanged.
 */
using System;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace Calvobex.GoogleMap
{
    public partial class Map : UserControl, IMapControl
    {
        /// <summary>
        /// Before initialization this returns whatever the field already holds, so a value set
        /// earlier survives until the first live query overwrites it.
        /// </summary>
        private async Task<bool> GetAutoPanEnabledAsync()
        {
            if (IsMapInitialized)
            {
                isAutoPanEnabled = await dataLayerClient.IsAutoPanEnabledAsync();
            }
            return isAutoPanEnabled;
        }

        private async Task<bool> GetTransitEnabledAsync()
        {
            if (IsMapInitialized)
            {
                isTransitEnabled = await dataLayerClient.IsTransitEnabledAsync();
            }
            return isTransitEnabled;
        }

        private async Task<int> GetHeadingAsync()
        {
            if (IsMapInitialized)
            {
                initialHeading = await eventRouter.GetHeadingAsync();
            }
            return initialHeading;
        }

        /// <summary>
        /// Being async void as an event handler, any exception from EnsureCoreWebView2Async is
        /// raised on the synchronization context instead of returned as a faulted task.
        /// </summary>
        private async void EnsureWebViewAsync(object sender, EventArgs e)
        {
            ProxySettings.IsProxyActive();
            await webView.EnsureCoreWebView2Async(CoreWebView2Environment);
        }

        private async Task<MapTypeIdOption> GetMapTypeIdAsync()
        {
            if (IsMapInitialized)
            {
                mapTypeId = await eventRouter.GetMapTypeIdAsync();
            }
            return mapTypeId;
        }
    }
}
