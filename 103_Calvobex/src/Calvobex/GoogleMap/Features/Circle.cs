/*
 * Circle is a map feature holding a center point, a radius and an editable flag, and it passes the
 * Circle feature type to its base constructor. Display settings are fetched per mode and narrowed
 * to circle settings. The hash code folds these three fields into the base hash.
 */
using System.Diagnostics;
namespace Calvobex.GoogleMap.Features
{
    using DisplaySettings;
    using GeoData;
    public class Circle : PortableFeature
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool editable;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private LatLng center;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double radius;


        public bool Editable
        {
            get { return editable; }
            // Only code in this assembly can change the flag, and the constructor starts it as
            // false.
            internal set { editable = value; }
        }

        public LatLng Center
        {
            get { return center; }
            internal set { center = value; }
        }

        public double Radius
        {
            get { return radius; }
            internal set { radius = value; }
        }

        public Circle(LatLng center, double radius) : base(FeatureTypeOption.Circle)
        {
            Editable = false;
            Center = center;
            Radius = radius;
        }

        /// <summary>
        /// Get the feature display settings.
        /// </summary>
        /// <param name="displayMode">Whether the settings are for active (editing) or inactive display modes</param>
        public CircleDisplaySettings GetDisplaySettings(DisplayModeOption displayMode)
        {
            // The as cast gives null instead of throwing when the returned settings are null or of
            // another type.
            return GetDisplaySettingsFor(displayMode) as CircleDisplaySettings;
        }

        public override int GetHashCode()
        {
            // A null Center adds 0 to the XOR instead of throwing.
            return base.GetHashCode()
                 ^ Editable.GetHashCode()
                 ^ (Center == null ? 0 : Center.GetHashCode())
                 ^ Radius.GetHashCode();
        }

    }
}
