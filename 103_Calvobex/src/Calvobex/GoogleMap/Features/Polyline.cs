/*
 * Polyline is a portable feature built from one path plus an editable flag. Clear empties that
 * path in place. Equals compares the runtime type, base equality, the flag and the path.
 * GetHashCode XORs the base hash with the path hash and the flag hash, so objects that Equals
 * considers equal produce matching inputs.
 */
using System.Diagnostics;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Features
{
    public class Polyline : PortableFeature
    {
        [DebuggerBrowsable( DebuggerBrowsableState.Never )]
        bool editable;

        [DebuggerBrowsable( DebuggerBrowsableState.Never )]
        Path path;

        public bool Editable
        {
            get { return this.editable; }
            internal set { this.editable = value; }
        }

        public Path Path
        {
            get { return this.path; }
            internal set { this.path = value; }
        }

        public Polyline( Path path )
            : base( FeatureTypeOption.Polyline )
        {
            this.Path = path;
        }

        /// <summary>
        /// Returns null if the stored settings for the mode are absent or of another settings type.
        /// </summary>
        public PolylineDisplaySettings GetDisplaySettings( DisplayModeOption displayMode )
        {
            return this.GetDisplaySettingsFor( displayMode ) as PolylineDisplaySettings;
        }

        /// <summary>
        /// A null path makes this a no-op. Otherwise the same Path object is kept and only emptied
        /// through Path.Clear.
        /// </summary>
        public void Clear()
        {
            bool pathIsEmpty = ( this.path == null );
            if( pathIsEmpty )
            {
                return;
            }

            this.Path.Clear();
        }

        public override bool Equals( object obj )
        {
            // A null argument or a non-Polyline object, including a Polygon, gives false.
            Polyline polyline = obj as Polyline;
            bool polylineIsEmpty = ( polyline == null );
            if( polylineIsEmpty )
            {
                return false;
            }

            bool baseEquals = base.Equals( obj );
            if( !baseEquals )
            {
                return false;
            }

            if( this.editable != polyline.editable )
            {
                return false;
            }

            // Two null paths count as equal and a single null path as unequal. Otherwise the
            // result comes from Path.Equals.
            bool pathEqualityCheck = ( this.path == null ) &&
                ( polyline.path == null );

            return pathEqualityCheck ?
                true :
                this.path != null && polyline.path != null && this.path.Equals( polyline.path );
        }

        public override int GetHashCode()
        {
            int hashcode = base.GetHashCode();

            // A null path contributes nothing to the hash.
            bool pathIsEmpty = ( this.path == null );
            if( !pathIsEmpty )
            {
                hashcode ^= this.path.GetHashCode();
            }

            // bool hashes to 1 for true and 0 for false, so toggling Editable flips only the
            // lowest bit of the result.
            hashcode ^= this.Editable.GetHashCode();

            return hashcode;
        }
    }
}
