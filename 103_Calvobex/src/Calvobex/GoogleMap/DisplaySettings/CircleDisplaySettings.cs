using Calvobex.GoogleMap.Features;
using System.Diagnostics;

namespace Calvobex.GoogleMap.DisplaySettings
{
    /// <summary>
    /// Class for storing and retrieving Circle display settings specific to Calvobex.GoogleMap.
    /// </summary>
    public class CircleDisplaySettings : DisplaySettings
    {
        #region Private Fields for Backing Store
        private double _strokeOpacity;
        private int _strokeWeight;
        private double _fillOpacity;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private CalvobexColor _strokeColor;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private CalvobexColor _fillColor;
        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the CircleDisplaySettings class with default settings.
        /// </summary>
        public CircleDisplaySettings() : base(FeatureTypeOption.Circle)
        {
            // Set defaults
            this.StrokeColor = CalvobexColor.Orange;
            // The constructor writes the backing fields directly, so the defaults skip the range
            // checks in the setters. These values must stay within the bounds those setters
            // enforce.
            this._strokeWeight = ValueProvider.hyq(4);
            this.FillColor = CalvobexColor.Orange;
            this._strokeOpacity = ValueProvider.iqr(2);
            this._fillOpacity = ValueProvider.iqr(8);
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the stroke (outline) color of the circle.
        /// </summary>
        public CalvobexColor StrokeColor
        {
            get => _strokeColor;
            set => _strokeColor = value;
        }

        /// <summary>
        /// Gets or sets the opacity of the circle's stroke.
        /// Values out of range are replaced by the default.
        /// </summary>
        public double StrokeOpacity
        {
            get => _strokeOpacity;
            set
            {
                // A value below the lower bound or above the upper bound is not clamped. It is
                // replaced by the same value the constructor assigns, so the stored opacity always
                // stays within these bounds.
                if ((value < ValueProvider.iqr(4)) || (value > ValueProvider.iqr(2)))
                {
                    _strokeOpacity = ValueProvider.iqr(2);
                    return;
                }

                _strokeOpacity = value;
            }
        }

        /// <summary>
        /// Gets or sets the width of the circle's stroke in pixels.
        /// Values out of range are replaced by the default.
        /// </summary>
        public int StrokeWeight
        {
            get => _strokeWeight;
            set
            {
                // The lower bound is 1, so a zero or negative width falls back to the
                // constructor's default rather than to the nearest bound.
                if ((value < 1) || (value > ValueProvider.hyq(11)))
                {
                    _strokeWeight = ValueProvider.hyq(4);
                    return;
                }

                _strokeWeight = value;
            }
        }

        /// <summary>
        /// Gets or sets the fill color of the circle.
        /// </summary>
        public CalvobexColor FillColor
        {
            get => _fillColor;
            set => _fillColor = value;
        }

        /// <summary>
        /// Gets or sets the opacity of the circle's fill.
        /// Values out of range are replaced by the default.
        /// </summary>
        public double FillOpacity
        {
            get => _fillOpacity;
            set
            {
                // This uses the same bounds as StrokeOpacity but falls back to the fill default,
                // so the two opacities never share a replacement value.
                if ((value < ValueProvider.iqr(4)) || (value > ValueProvider.iqr(2)))
                {
                    _fillOpacity = ValueProvider.iqr(8);
                    return;
                }

                _fillOpacity = value;
            }
        }

        #endregion

        #region Methods (Copied From, Equals, GetHashCode)

        /// <summary>
        /// Copies the values from the specified CircleDisplaySettings object into this object.
        /// </summary>
        /// <param name="displaySettings">The object containing the display settings to copy.</param>
        /// <returns>True if values were copied successfully, otherwise false.</returns>
        public override bool CopyFrom(DisplaySettings displaySettings)
        {
            // This check comes first so that a null argument or a different DisplaySettings
            // subclass returns false before any field is touched. No partial copy can happen.
            CircleDisplaySettings sourceSettings = displaySettings as CircleDisplaySettings;
            if (sourceSettings == null)
            {
                return false;
            }

            // 1. First, call the base implementation to check if the types match
            if (!base.CopyFrom(displaySettings))
            {
                return false;
            }

            // 2. If types match, copy the specific properties
            this.StrokeColor = sourceSettings.StrokeColor;
            // The source values already passed validation, so the setters store them unchanged.
            // This copy cannot alter the values it carries.
            this.StrokeOpacity = sourceSettings.StrokeOpacity; // Uses validated property setter
            this.StrokeWeight = sourceSettings.StrokeWeight; // Uses validated property setter
            this.FillColor = sourceSettings.FillColor;
            this.FillOpacity = sourceSettings.FillOpacity; // Uses validated property setter

            // A true result means every circle field now equals the source's, so Equals between
            // the two returns true.
            return true; // Indicate copy success
        }

        /// <summary>
        /// Returns a value indicating whether this instance is equal to a specified object.
        /// Compares base class properties and Circle-specific properties.
        /// </summary>
        public override bool Equals(object obj)
        {
            // Both the pattern test and the base call are needed. The base test only checks that
            // the object is a DisplaySettings with the same FeatureType.
            if (obj == null || !(obj is CircleDisplaySettings other))
            {
                return false;
            }

            // Compare base properties first
            if (!base.Equals(obj))
            {
                return false;
            }

            // Compare Circle-specific properties
            return this.StrokeColor.Equals(other.StrokeColor) &&
                   this.StrokeOpacity == other.StrokeOpacity &&
                   this.StrokeWeight == other.StrokeWeight &&
                   this.FillColor.Equals(other.FillColor) &&
                   this.FillOpacity == other.FillOpacity;
        }

        /// <summary>
        /// Returns the hash code for this instance.
        /// Combines base hash code with hash codes of Circle-specific properties.
        /// </summary>
        public override int GetHashCode()
        {
            // XOR combines exactly the fields that Equals compares, so equal instances always hash
            // alike. Swapped equal values, for example stroke and fill colours exchanged, give the
            // same hash.
            int hashCode = base.GetHashCode();
            hashCode ^= StrokeColor.GetHashCode();
            hashCode ^= StrokeOpacity.GetHashCode();
            hashCode ^= StrokeWeight.GetHashCode();
            hashCode ^= FillColor.GetHashCode();
            hashCode ^= FillOpacity.GetHashCode();
            return hashCode;
        }
        #endregion
    }
}
