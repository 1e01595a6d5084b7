/*
 * Describes a polygon map feature made of a list of paths plus an editable flag, on top of the
 * inherited click, drag and z-order settings. GetDisplaySettings takes the slot for the requested
 * mode, or the default slot when that one is empty, and casts it to polygon settings. Equality and
 * hashing both use the ToString text, so equal objects hash alike.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.JavaScript;
using System.Collections.Generic;
using System.Reflection;

namespace Calvobex.GoogleMap.Features
{
    /// <summary>
    /// polygon
    /// </summary>
    public class Polygon : PortableFeature
    {
        #region Editable
        private bool editable;
        /// <summary>The polygon's editable.</summary>
        public bool Editable { get => editable; internal set { editable = value; } }

        #endregion

        #region Paths
        private List<Path> paths;
        /// <summary>The polygon's paths.</summary>
        public List<Path> Paths { get => paths; internal set { paths = value; } }

        #endregion
        #region Ctors

        /// <summary>
        /// Polygon
        /// </summary>
        public Polygon(List<Path> paths) : base(EFeatureType.Polygon)
        {
            // The list reference is stored, not copied, so Clear also empties the caller's list.
            Editable = false;
            Paths = paths;
        }
        #endregion

        #region For Polygon Test

        /// <summary>
        /// Gets the display settings requested (<see cref="PolygonDisplaySettings" />).
        /// </summary>
        /// <param name="displayMode">The display mode.</param>
        /// <returns>The display settings requested (<see cref="PolygonDisplaySettings" />).</returns>
        public PolygonDisplaySettings GetDisplaySettings(EFeatureDisplayMode displayMode) => (PolygonDisplaySettings)GetDisplaySettingsOrDefault(displayMode);

        /// <summary>
        /// Clears this instance. 
        /// </summary>
        public void Clear() => paths.Clear();

        #endregion

        #region Overrides

        /// <summary>
        /// Requires obj to be an instance of the class declaring the runtime type's Equals, then
        /// compares ToString texts; a null obj fails the type check before obj.ToString() is
        /// reached.
        /// </summary>
        public override bool Equals(object obj)
            => ((GetType().GetMethod(MethodBase.GetCurrentMethod().Name).
                    DeclaringType.IsInstanceOfType(obj)) && obj.ToString() == ToString());

        public override int GetHashCode() => ToString().GetHashCode();

        public override string ToString() => this.StringConstructor(false, nameof(PortableFeature.Type), nameof(Editable), nameof(Paths));

        #endregion
    }
}
