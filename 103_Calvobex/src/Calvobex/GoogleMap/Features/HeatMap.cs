/*
 * Heatmap is a feature of the heatmap type that carries a list of weighted coordinates. It looks
 * up its display settings for a given display mode and casts them to the heatmap-specific type.
 * Its hash code mixes the base feature's hash with the hash of the list object.
 */
using System.Collections.Generic;
using System.Diagnostics;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.GeoData;
namespace Calvobex.GoogleMap.Features
{
    public class Heatmap : Feature
    {
        [DebuggerBrowsable( DebuggerBrowsableState.Never )]
        List<WeightedLatLng> weightedLatLngCollection;

        public List<WeightedLatLng> WeightedLatLngCollection
        {
            get { return weightedLatLngCollection; }
            internal set { weightedLatLngCollection = value; }
        }

        public Heatmap( List<WeightedLatLng> weightedLatCollection )
            : base( FeatureTypeOption.Heatmap )
        {
            WeightedLatLngCollection = weightedLatCollection;
        }

        /// <summary>
        /// Returns null when the settings stored for this mode are missing or are not
        /// HeatmapDisplaySettings, because of the `as` cast.
        /// </summary>
        public HeatmapDisplaySettings GetDisplaySettings( DisplayModeOption displayMode )
        {
            return this.GetDisplaySettingsFor( displayMode ) as HeatmapDisplaySettings;
        }

        public override int GetHashCode()
        {
            int hashcode = base.GetHashCode();
            // Despite its name, this flag only checks for null, so an empty list still changes the
            // hash. List<T> uses reference hashing, so the hash follows which list instance is
            // held, not its contents.
            bool weightedLatLngCollectionIsEmpty = ( this.weightedLatLngCollection == null );
            if( !weightedLatLngCollectionIsEmpty )
            {
                hashcode ^= this.weightedLatLngCollection.GetHashCode();
            }
            return hashcode;
        }
    }
}
