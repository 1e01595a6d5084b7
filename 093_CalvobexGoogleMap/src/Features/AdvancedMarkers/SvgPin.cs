/*
 * Defines an advanced marker tagged with the SvgPin feature type. Its constructors cover each mix
 * of optional collision behaviour and altitude, and it gives a typed display-settings view.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.AdvancedMarkers;

namespace Calvobex.GoogleMap.Features.AdvancedMarkers {
    public class SvgPin : AdvancedMarker {

        /// <summary>
        /// Constructor
        /// </summary>
        public SvgPin(double lat, double lng, string description) : base(EFeatureType.SvgPin, lat, lng, description, ECollisionBehavior.RequiredAndHidesOptional) { }

        /// <summary>
        /// Without a collision behaviour, as in the three-argument form, the pin uses
        /// RequiredAndHidesOptional.
        /// </summary>
        public SvgPin(double lat, double lng, string description, ECollisionBehavior collisionBehavior) : base(EFeatureType.SvgPin, lat, lng, description, collisionBehavior) { }


        /// <summary>
        /// Without an altitude, the base default of 0 applies.
        /// </summary>
        public SvgPin(double lat, double lng, string description, double altitude) : base(EFeatureType.SvgPin, lat, lng, description, ECollisionBehavior.RequiredAndHidesOptional, altitude) { }

        public SvgPin(double lat, double lng, string description, ECollisionBehavior collisionBehavior, double altitude) : base(EFeatureType.SvgPin, lat, lng, description, collisionBehavior, altitude) { }

        /// <summary>
        /// Casts the base result; a non-null object of another type throws InvalidCastException.
        /// </summary>
        public SvgPinDisplaySettings GetDisplaySettings(EFeatureDisplayMode displayMode) {
            return (SvgPinDisplaySettings)GetFeatureDisplaySettings(displayMode);
        }
    }
}
