using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.JavaScript;
using System.Reflection;

namespace Calvobex.GoogleMap.Features
{
    /// <summary>
    /// Single path line; editable is off by default and only the library can turn it on.
    /// </summary>
    public class Polyline : PortableFeature
    {
        #region Editable
        private bool editable;
        /// <summary>The polyline's editable.</summary>
        public bool Editable { get => editable; internal set { editable = value; } }

        #endregion

        #region Path
        /// <summary>
        /// The path is held by reference, so a later Clear also affects the caller's instance.
        /// </summary>
        private Path path;
        /// <summary>The polyline's path.</summary>
        public Path Path { get => path; internal set { path = value; } }
        #endregion

        #region Ctors

        /// <summary>
        /// Polyline
        /// </summary>
        public Polyline(Path path) : base(EFeatureType.Polyline)
        {
            Editable = false;
            Path = path;
        }
        #endregion

        #region For Polyline Test

        /// <summary>
        /// Gets the display settings requested (<see cref="PolylineDisplaySettings" />).
        /// </summary>
        /// <param name="displayMode">The display mode.</param>
        /// <returns>The display settings requested (<see cref="PolylineDisplaySettings" />).</returns>
        public PolylineDisplaySettings GetDisplaySettings(EFeatureDisplayMode displayMode) => (PolylineDisplaySettings)GetDisplaySettingsOrDefault(displayMode);

        /// <summary>
        /// Clears this instance. 
        /// </summary>
        public void Clear() => Path.Clear();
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
            // The type check runs first, so obj.ToString is only reached for a non-null instance
            // of the matching type.
            var isSameType = GetType().GetMethod(MethodBase.GetCurrentMethod().Name).
                DeclaringType.IsInstanceOfType(obj);

            return isSameType && obj.ToString().Equals(ToString());
        }

        public override int GetHashCode() => ToString().GetHashCode();

        /// <summary>
        /// Type, editable flag and path define identity; the inherited interaction flags are left
        /// out.
        /// </summary>
        public override string ToString() => this.StringConstructor(false, nameof(PortableFeature.Type), nameof(Editable), nameof(Path));

        #endregion
    }
}
