using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.JavaScript;
using System.Collections.Generic;
using System.Reflection;

namespace Calvobex.GoogleMap.Features
{
    /// <summary>
    /// heatmap
    /// </summary>
    public class Heatmap : Feature
    {
        #region Properties
        #region LatLngCollection

        /// <summary>
        /// The list is held by reference, not copied, so changes the caller makes later show up
        /// here.
        /// </summary>
        private List<LatLng> latLngCollection;
        public List<LatLng> LatLngCollection { get => latLngCollection; internal set { latLngCollection = value; } }

        #endregion
        #endregion

        #region Ctors

        /// <summary>
        /// Heatmap
        /// </summary>
        public Heatmap(List<LatLng> latCollection) : base(EFeatureType.HeatmapLayer) => LatLngCollection = latCollection;

        #endregion

        #region For Heatmap Test

        /// <summary>
        /// Gets the display settings requested (<see cref="Heatmap" />).
        /// </summary>
        /// <param name="displayMode">The display mode.</param>
        /// <returns>The display settings requested (<see cref="Heatmap" />).</returns>
        public HeatmapDisplaySettings GetDisplaySettings(EFeatureDisplayMode displayMode) => (HeatmapDisplaySettings)GetDisplaySettingsOrDefault(displayMode);

        /// <summary>
        /// Clears this instance. 
        /// </summary>
        public void Clear() => latLngCollection.Clear();
        #endregion

        #region Overrides

        /// <summary>
        /// Indicates whether this instance and a specified object are equal.
        /// </summary>
        /// <param name="obj">The object to compare with the current instance.</param>
        /// <returns>
        ///   <see langword="true" /> if <paramref name="obj" /> and this instance are of the
        /// same type and represent the same value; otherwise, <see langword="false" />.
        /// </returns>
        public override bool Equals(object obj)
        {
            // Resolves Equals on the runtime type and takes its declaring type, so obj must be an
            // instance of that type.
            var isSameType = GetType().GetMethod(MethodBase.GetCurrentMethod().Name).
                DeclaringType.IsInstanceOfType(obj);

            // The short-circuit stops a null obj before ToString is called on it.
            return isSameType && obj.ToString().Equals(ToString());
        }

        public override int GetHashCode() => ToString().GetHashCode();

        /// <summary>
        /// Only the type and points take part in equality and hashing; display settings are
        /// ignored.
        /// </summary>
        public override string ToString() => this.StringConstructor(false, "Type", "LatLngCollection");

        #endregion
    }
}
