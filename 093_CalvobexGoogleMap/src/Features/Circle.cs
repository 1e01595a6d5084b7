using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.JavaScript;
using System;

namespace Calvobex.GoogleMap.Features
{
    /// <summary>
    /// circle
    /// </summary>
    public class Circle : PortableFeature
    {
        #region Properties

        #region Editable
        /// <summary>
        /// Editable is false by default and only settable inside the library.
        /// </summary>
        private bool editable;
        /// <summary>The circle's editable.</summary>
        public bool Editable { get => editable; internal set { editable = value; } }

        #endregion

        #region Center
        private LatLng center;
        /// <summary>The circle's center.</summary>
        public LatLng Center { get => center; internal set { center = value; } }
        #endregion

        #region Radius
        /// <summary>
        /// Radius is in meters; no range is checked here, so zero or negative values pass through.
        /// </summary>
        private double radius;
        /// <summary>The circle's radius, in meters.</summary>
        public double Radius { get => radius; internal set { radius = value; } }

        #endregion

        #endregion

        #region Ctors

        /// <summary>
        /// Circle
        /// </summary>
        public Circle(LatLng center, double radius) : base(EFeatureType.Circle)
        {
            Editable = false;
            Center = center;
            Radius = radius;
        }

        #endregion

        #region For circle Test

        /// <summary>
        /// Gets the display settings requested (<see cref="CircleDisplaySettings" />).
        /// </summary>
        /// <param name="displayMode">The display mode.</param>
        /// <returns>The display settings requested (<see cref="CircleDisplaySettings" />).</returns>
        public CircleDisplaySettings GetDisplaySettings(EFeatureDisplayMode displayMode)
        {
            // Circles keep settings for the default mode only; any other mode throws instead of
            // falling back.
            if (displayMode != EFeatureDisplayMode.Default)
                throw new DataNotSupportedException("Circle supports only default display mode!");

            // The cast assumes the stored settings are CircleDisplaySettings; another settings
            // type would throw InvalidCastException.
            return (CircleDisplaySettings)GetDisplaySettingsOrDefault(displayMode);
        }

        #endregion

        #region Overrides

        /// <summary>
        /// equals as object
        /// </summary>
        public override bool Equals(object obj)
        {
            // Equality rests on the ToString text, so two circles with the same type, radius,
            // editable flag and center are equal even if they differ in display settings or other
            // state.
            if ((this == null && obj == null)
             || (this == obj)
             || (this is null && obj is null)
             || (this != null && obj != null && ToString() == obj.ToString()))
                return true;

            // A null obj reaches here, since "this" is never null in an instance call.
            return false;
        }

        /// <summary>
        /// gets hashcode based on ToString()
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode() => ToString().GetHashCode();

        /// <summary>
        /// Serves as a <see cref="T:System.String" /> that represents the current <see cref="T:System.Object" />.
        /// </summary>
        /// <returns>the formatted <c>string</c>...</returns>
        public override string ToString() => this.StringConstructor(false, nameof(PortableFeature.Type), nameof(Radius), nameof(Editable), nameof(Center));

        #endregion
    }
}
