/*
 * Marker is the abstract base for point features that hold a latitude, a longitude, a description
 * and a flag for showing that description. The constructor hands the feature type to
 * PortableFeature, turns a null description into "", and starts with the description hidden.
 * Setters are internal, so only this assembly can move or edit a marker. Equals first checks the
 * base feature, then compares every field in turn.
 */
using System;

namespace Calvobex.GoogleMap.Features.Markers
{
    /// <summary>
    /// Represents a marker <see cref="PortableFeature"/>
    /// </summary>
    public abstract class Marker : PortableFeature
    {
        protected Marker(FeatureTypeOption featureType, double lat, double lng, string description)
            : base(featureType)
        {
            Lat = lat;
            Lng = lng;
            // Null and empty are stored the same way, so two markers built with null and ""
            // descriptions compare equal.
            Description = string.IsNullOrEmpty(description) ? "" : description;
            ShowDescription = false;
        }

        public double Lat
        {
            get;
            internal set;
        }

        public double Lng
        {
            get;
            internal set;
        }

        public string Description
        {
            get;
            internal set;
        }

        public bool ShowDescription
        {
            get;
            internal set;
        }

        public override bool Equals(object obj)
        {
            Marker marker = obj as Marker;
            // A null argument or a non-Marker object fails the cast and returns false.
            if (marker == null)
            {
                return false;
            }

            if (!base.Equals(obj))
            {
                return false;
            }

            // Coordinates use exact double equality, so 51.5 and 51.50000001 count as different
            // markers.
            if (this.Lat != marker.Lat)
            {
                return false;
            }

            if (this.Lng != marker.Lng)
            {
                return false;
            }

            if (this.Description != marker.Description)
            {
                return false;
            }

            // The display flag is part of equality, so showing the description makes a marker
            // unequal to a copy taken before.
            if (this.ShowDescription != marker.ShowDescription)
            {
                return false;
            }

            return true;
        }
    }
}
