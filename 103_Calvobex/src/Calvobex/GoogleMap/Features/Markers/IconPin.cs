/*
 * IconPin is a marker whose appearance is chosen by an IconPinOption value rather than by free
 * text. The constructor passes FeatureTypeOption.IconPin and the shared marker fields to Marker.
 * Equality runs in three stages: the other object must be an IconPin, Marker's field-by-field
 * comparison must pass, and the Icon options must match. The hash combines the base hash with the
 * Icon value.
 */
using System;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.FeatureLayers;

namespace Calvobex.GoogleMap.Features.Markers
{
    /// <summary>
    /// Represents an <see cref="IconPin"/> <see cref="PortableFeature"/>
    /// </summary>
    public class IconPin : Marker
    {
        public IconPin(double lat, double lng, string description, IconPinOption icon)
            : base(FeatureTypeOption.IconPin, lat, lng, description)
        {
            Icon = icon;
        }

        public IconPinOption Icon
        {
            get;
            internal set;
        }

        public IconPinDisplaySettings GetDisplaySettings(DisplayModeOption displayMode)
        {
            IconPinDisplaySettings settings = GetDisplaySettingsFor(displayMode) as IconPinDisplaySettings;
            return settings;
        }

        public override bool Equals(object obj)
        {
            // The as cast turns both null and non-IconPin markers into null, so they are rejected
            // before any base comparison runs.
            IconPin pin = obj as IconPin;

            if (pin == null)
            {
                return false;
            }

            if (!base.Equals(obj))
            {
                return false;
            }

            // Icon is compared only after all the Marker fields have matched.
            return (this.Icon == pin.Icon);
        }

        public override int GetHashCode()
        {
            // XOR joins the base hash with the Icon hash, so two pins that differ only in Icon
            // usually get different hashes.
            int hashCode = base.GetHashCode() ^ this.Icon.GetHashCode();
            return hashCode;
        }
    }
}
