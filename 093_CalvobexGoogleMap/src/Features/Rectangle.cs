/*
 * Describes a rectangle map feature bounded by a LatLngBounds, with an editable flag that starts
 * false. GetDisplaySettings reads the slot for the requested mode, falling back to the default
 * slot, and casts it to rectangle settings, so a slot holding another settings type throws on the
 * cast. Equality and hashing both derive from ToString.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.JavaScript;
using System.Reflection;

namespace Calvobex.GoogleMap.Features
{
    public class Rectangle : PortableFeature
    {
        #region Editable
        private bool editable;
        /// <summary>The rectangles's editable.</summary>
        public bool Editable { get => editable; internal set { editable = value; } }

        #endregion
        #region Bounds
        private LatLngBounds bounds;
        /// <summary>The rectangles's bounds.</summary>
        public LatLngBounds Bounds { get => bounds; internal set { bounds = value; } }

        #endregion

        #region Ctors
        /// <summary>
        /// Rectangle
        /// </summary>
        public Rectangle(LatLngBounds bounds) : base(EFeatureType.Rectangle)
        {
            Editable = false;
            Bounds = bounds;
        }
        #endregion

        #region For Rectangle Test

        /// <summary>
        /// Gets the display settings requested (<see cref="RectangleDisplaySettings" />).
        /// </summary>
        /// <param name="displayMode">The display mode.</param>
        /// <returns>The display settings requested (<see cref="RectangleDisplaySettings" />).</returns>
        public RectangleDisplaySettings GetDisplaySettings(EFeatureDisplayMode displayMode) => (RectangleDisplaySettings)GetDisplaySettingsOrDefault(displayMode);

        #endregion

        #region Overrides

        public override bool Equals(object obj)
        {
            // GetMethod returns the most derived Equals override of the runtime type, so for a
            // plain Rectangle obj must be a Rectangle or a subclass; null is rejected here.
            var isSameType = GetType().GetMethod(MethodBase.GetCurrentMethod().Name).
                DeclaringType.IsInstanceOfType(obj);

            return isSameType && obj.ToString().Equals(ToString());
        }

        public override int GetHashCode() => ToString().GetHashCode();

        /// <summary>
        /// Only Type, Editable and Bounds are named, so this string decides equality and the hash
        /// code.
        /// </summary>
        public override string ToString() => this.StringConstructor(false, nameof(PortableFeature.Type), nameof(Editable), nameof(Bounds));

        #endregion
    }
}
