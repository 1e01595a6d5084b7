/*
 * Adds a collision behaviour and an altitude to the base marker for every advanced pin type.
 * Subclasses pass their feature type to the protected constructor, which hands position and
 * description to the base and stores the two new values. Equality and hashing build on the base
 * results, so both values take part in comparisons.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.Features.Markers;
using System;

namespace Calvobex.GoogleMap.Features.AdvancedMarkers {
    public abstract class AdvancedMarker : Marker {
        /// <summary>
        /// CollisionBehavior
        /// </summary>
        private ECollisionBehavior _collisionBehavior;
        public ECollisionBehavior CollisionBehavior { get => _collisionBehavior; set => _collisionBehavior = value; }

        /// <summary>
        /// Altitude
        /// </summary>
        private double _altitude;
        public double Altitude { get => _altitude; set => _altitude = value; }

        /// <summary>
        /// Constructor
        /// </summary>
        protected AdvancedMarker(EFeatureType type, double lat, double lng, string description, ECollisionBehavior collisionBehavior, double altitude = 0) : base(type, lat, lng, description) {
            this.CollisionBehavior = collisionBehavior;
            this.Altitude = altitude;
        }

        /// <summary>
        /// Both the base comparison and the type test must pass, so a non-AdvancedMarker is never
        /// equal; collision behaviour and altitude must then match exactly.
        /// </summary>
        public override bool Equals(object obj) {
            return base.Equals(obj) && obj is AdvancedMarker marker &&
                   this.CollisionBehavior == marker.CollisionBehavior &&
                   this.Altitude == marker.Altitude;
        }

        public override int GetHashCode() {
            // Folds the base hash, collision behaviour and altitude into a seed by
            // multiply-and-add, hashing the same fields Equals compares; overflow wraps in the
            // default unchecked context.
            int hashCode = -1802310545;
            hashCode = hashCode * -1521134295 + base.GetHashCode();
            hashCode = hashCode * -1521134295 + this.CollisionBehavior.GetHashCode();
            hashCode = hashCode * -1521134295 + this.Altitude.GetHashCode();
            return hashCode;
        }

        public override string ToString() {
            // F7 prints seven decimals, so a latitude of 48.1 appears as 48.1000000.
            return $"{this.Type} [Lat: {this.Lat:F7}, Lng:{this.Lng:F7}, CollisionBehavior: {this.CollisionBehavior} Description: {this.Description}]";
        }
    }
}
