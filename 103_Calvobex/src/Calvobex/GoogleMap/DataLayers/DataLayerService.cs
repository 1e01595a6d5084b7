/*
 * Holds a data layer client and store and exposes a DataLayer built over the same store that is
 * passed to the base class.
 */
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.DataLayers
{
    public class DataLayerService : DataLayerServiceBase
    {
        public DataLayer DataLayer { get; private set; }

        internal DataLayerService(DataLayerClient client, DataLayerStore store) : base(client, store)
        {
            this.DataLayer = new DataLayer(store);
        }
    }
}
