using System.Threading.Tasks;
using System.Windows.Forms;

namespace Calvobex.GoogleMap
{
    public partial class Map : UserControl, IMapControl
    {
        /// <summary>
        /// Returns whether dragging is enabled on the map. The last known value is returned
        /// when the map is not initialized.
        /// </summary>
        /// <returns>True or False response from the Javascript page</returns>
        public async Task<bool> IsDraggingEnabled()
        {
            // The page is queried only after the map reports initialized, and each answer is
            // cached in a field so later calls made before initialization, or after it is lost,
            // still return the most recent value instead of failing.
            if (this.IsMapInitialized)
                this.isDragging = await this.dataLayerClient.IsDragging();

            // Before the first successful query this is the field's initial value, so callers
            // cannot tell a cached answer from one never read.
            return this.isDragging;
        }

        /// <summary>
        /// Returns whether relaying is enabled on the map. The last known value is returned
        /// when the map is not initialized.
        /// </summary>
        /// <returns>True or False response from the Javascript page</returns>
        public async Task<bool> IsRelayEnabled()
        {
            // A failed or faulted page call leaves the cached field untouched, since the
            // assignment happens only after the await completes.
            if (this.IsMapInitialized)
                this.isRelayEnabled = await this.dataLayerClient.IsRelayEnabled();

            return this.isRelayEnabled;
        }

        /// <summary>
        /// Returns whether double click zoom is enabled on the map. The last known value is returned
        /// when the map is not initialized.
        /// </summary>
        /// <returns>True or False response from the Javascript page</returns>
        public async Task<bool> IsDoubleClickZoomEnabled()
        {
            // Each call makes a fresh round trip to the page while initialized; callers polling
            // often pay that cost every time.
            if (this.IsMapInitialized)
                this.isDoubleClickZoom = await this.dataLayerClient.IsDoubleClickZoom();

            return this.isDoubleClickZoom;
        }

        /// <summary>
        /// Returns whether the map type control is enabled on the map. The last known value is returned
        /// when the map is not initialized.
        /// </summary>
        /// <returns>True or False response from the Javascript page</returns>
        public async Task<bool> IsMapTypeControlEnabled()
        {
            if (this.IsMapInitialized)
                this.isMapTypeControl = await this.dataLayerClient.IsMapTypeControl();

            return this.isMapTypeControl;
        }

        /// <summary>
        /// Returns whether the scale control is enabled on the map. The last known value is returned
        /// when the map is not initialized.
        /// </summary>
        /// <returns>True or False response from the Javascript page</returns>
        public async Task<bool> IsScaleControlEnabled()
        {
            if (this.IsMapInitialized)
                this.isScaleControlEnabled = await this.dataLayerClient.IsScaleControlEnabled();

            return this.isScaleControlEnabled;
        }

        /// <summary>
        /// Returns whether scroll wheel zoom is enabled on the map. The last known value is returned
        /// when the map is not initialized.
        /// </summary>
        /// <returns>True or False response from the Javascript page</returns>
        public async Task<bool> IsScrollWheelEnabled()
        {
            if (this.IsMapInitialized)
                this.isScrollWheelEnabled = await this.dataLayerClient.IsScrollWheelEnabled();

            return this.isScrollWheelEnabled;
        }

        /// <summary>
        /// Returns whether the bicycle layer is enabled on the map. The last known value is returned
        /// when the map is not initialized.
        /// </summary>
        /// <returns>True or False response from the Javascript page</returns>
        public async Task<bool> IsBicycleEnabled()
        {
            // The cache is written only here, so a layer toggled through other code is reflected
            // only after this method runs again.
            if (this.IsMapInitialized)
                this.isBicycleEnabled = await this.dataLayerClient.IsBicycleEnabled();

            return this.isBicycleEnabled;
        }
    }
}
