/*
 * Defines an advanced marker tagged with the AdvancedPin feature type. Its constructors cover each
 * mix of optional collision behaviour and altitude, and it gives a typed view of its display
 * settings.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.AdvancedMarkers;

namespace Calvobex.GoogleMap.Features.AdvancedMarkers {
    public class AdvancedPin : AdvancedMarker {

        /// <summary>The description a pin added without one gets.</summary>
        internal static string DefaultFormatDescription() => "";

        /// <summary>
        /// Constructor
        /// </summary>
        public AdvancedPin(double lat, double lng, string description) : base(EFeatureType.AdvancedPin, lat, lng, description, ECollisionBehavior.RequiredAndHidesOptional) { }

        /// <summary>
        /// Without this argument, as in the three-argument form, the pin uses
        /// RequiredAndHidesOptional.
        /// </summary>
        public AdvancedPin(double lat, double lng, string description, ECollisionBehavior collisionBehavior) : base(EFeatureType.AdvancedPin, lat, lng, description, collisionBehavior) { }


        /// <summary>
        /// Forms without an altitude leave it at the base constructor's default of 0.
        /// </summary>
        public AdvancedPin(double lat, double lng, string description, double altitude) : base(EFeatureType.AdvancedPin, lat, lng, description, ECollisionBehavior.RequiredAndHidesOptional, altitude) { }

        public AdvancedPin(double lat, double lng, string description, ECollisionBehavior collisionBehavior, double altitude) : base(EFeatureType.AdvancedPin, lat, lng, description, collisionBehavior, altitude) { }


        /// <summary>
        /// Casts whatever the base returns for the mode; a non-null object of another type throws
        /// InvalidCastException.
        /// </summary>
        public AdvancedPinDisplaySettings GetDisplaySettings(EFeatureDisplayMode displayMode) {
            return (AdvancedPinDisplaySettings)GetFeatureDisplaySettings(displayMode);
        }
    }
}
