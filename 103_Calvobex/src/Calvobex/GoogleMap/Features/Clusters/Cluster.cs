using Calvobex.GoogleMap.DisplaySettings;
using System.Collections.Generic;
using System.Diagnostics;

namespace Calvobex.GoogleMap.Features.Clusters
{
    /// <summary>
    /// A feature which does not appear on a map but holds trigger information about which cluster property methods to call affecting all affiliated Marker objects of the Cluster.
    /// </summary>
    public class Cluster
    {
        #region Elements

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DisplayModeOption displayMode;
        /// <summary>
        /// The display mode of the Cluster object
        /// </summary>
        internal DisplayModeOption DisplayMode
        {
            get
            {
                return this.displayMode;
            }
            set
            {
                this.displayMode = value;
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double lat;
        /// <summary>
        /// Gets or sets the latitude associated with the Cluster in degrees north of the equator.
        /// </summary>
        public double Lat
        {
            get
            {
                return this.lat;
            }
            set
            {
                this.lat = value;
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double lng;
        /// <summary>
        /// Gets or sets the longitude associated with the Cluster in degrees east of the prime meridian.
        /// </summary>
        public double Lng
        {
            get
            {
                return this.lng;
            }
            set
            {
                this.lng = value;
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<int> markerIndices;
        /// <summary>
        /// Gets the indices of the markers affiliated with the Cluster.
        /// </summary>
        public List<int> MarkerIndices
        {
            get
            {
                // Returns the live list rather than a copy, so changes made through it immediately
                // affect Visible.
                return this.markerIndices;
            }
            private set
            {
                this.markerIndices = value;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the cluster is currently visible, in other words should be rendered, on the map.
        /// </summary>
        public bool Visible
        {
            get
            {
                // Visibility is derived rather than stored: a cluster counts as visible exactly
                // when at least one marker index is affiliated with it, and becomes hidden again
                // when the list is emptied.
                return this.MarkerIndices.Count > 0;
            }
        }

        #endregion

        #region Main Functions

        /// <summary>
        /// Initializes a new instance of the Cluster class.
        /// </summary>
        public Cluster()
        {
            // Never null after construction and the setter is private, so Visible can read Count
            // without a null check; callers change membership by editing this list in place.
            this.MarkerIndices = new List<int>();
            // A new cluster starts with no display mode; the collection assigns one only once the
            // cluster is visible and restyled.
            this.DisplayMode = DisplayModeOption.None;
        }

        #endregion
    }
}
