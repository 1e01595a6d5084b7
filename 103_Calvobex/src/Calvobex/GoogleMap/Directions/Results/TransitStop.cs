using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Directions.Results
{
    /// <summary> Transit Stop </summary>
    public class TransitStop
    {

        /// <summary> The name of the stop </summary>
        public string Name { get; set; }

        /// <summary> The location of the stop </summary>
        public LatLng Location { get; set; }
    }
}
