/*
 * Polygon is a portable feature made of a list of paths plus an editable flag. Clear empties every
 * path and then the list itself. Equals checks, in order, the runtime type, base feature equality,
 * the editable flag and the paths compared element by element. It returns at the first mismatch.
 */
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Features
{
    public class Polygon : PortableFeature
    {
        [DebuggerBrowsable( DebuggerBrowsableState.Never )]
        bool editable;

        [DebuggerBrowsable( DebuggerBrowsableState.Never )]
        List<Path> paths;

        public bool Editable
        {
            get { return this.editable; }
            internal set { this.editable = value; }
        }

        public List<Path> Paths
        {
            get { return this.paths; }
            internal set { this.paths = value; }
        }

        public Polygon( List<Path> paths )
            : base( FeatureTypeOption.Polygon )
        {
            this.Paths = paths;
        }

        public PolygonDisplaySettings GetDisplaySettings( DisplayModeOption displayMode )
        {
            return this.GetDisplaySettingsFor( displayMode ) as PolygonDisplaySettings;
        }

        /// <summary>
        /// Does nothing when paths is null. Otherwise each Path's own Clear runs before the list is
        /// emptied, so a Path object that is also referenced elsewhere is affected too.
        /// </summary>
        public void Clear()
        {
            bool pathsIsEmpty = ( this.paths == null );
            if( pathsIsEmpty )
            {
                return;
            }

            foreach( Path path in this.Paths )
            {
                path.Clear();
            }

            this.Paths.Clear();
        }

        public override bool Equals( object obj )
        {
            // Null or any non-Polygon object, including a Polyline, yields false before base
            // equality is consulted.
            Polygon polygon = obj as Polygon;
            bool polygonIsEmpty = ( polygon == null );
            if( polygonIsEmpty )
            {
                return false;
            }

            bool baseEquals = base.Equals( obj );
            if( !baseEquals )
            {
                return false;
            }

            if( this.editable != polygon.editable )
            {
                return false;
            }

            // Equal when both lists are null and unequal when only one is. Otherwise SequenceEqual
            // compares paths pairwise in order using Path.Equals, so [A, B] and [B, A] are not
            // equal.
            bool pathsEqualityCheck = ( this.paths == null ) &&
                ( polygon.paths == null );

            return pathsEqualityCheck ?
                true :
                this.paths != null && polygon.paths != null && this.paths.SequenceEqual( polygon.paths );
        }
    }
}
