/*
 * Holds a path elevation request: a list of points and a sample count that the setter keeps
 * between 2 and 512. CopyFrom rebuilds this request's points from another request as new LatLng
 * objects and takes its count, and GetHashCode combines the list instance with the count.
 */
namespace Calvobex.GoogleMap.Elevation
{
    using System.Collections.Generic;
    using System.Diagnostics;
    using GeoData;

    public class PathElevationRequest
    {
        #region Fields
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<LatLng> pathCollection;
        private int sampleCount;
        #endregion

        #region Public Properties
        public List<LatLng> PathCollection { get => pathCollection; private set => pathCollection = value; }

        public int SampleCount
        {
            get => sampleCount;
            set
            {
                // Values below 2 are ignored and the previous count stays, so setting 1 on a new
                // request leaves it at 2.
                if(value < 2)
                {
                    return;
                }

                // Larger values are clamped rather than rejected, so 600 becomes 512.
                if(value > 512)
                {
                    sampleCount = 512;
                    return;
                }

                sampleCount = value;
            }
        }
        #endregion
        #region Constructors
        public PathElevationRequest()
        {
            // This goes through the setter, which accepts 2, so the count starts at the minimum
            // instead of 0.
            this.SampleCount = 2;
            this.PathCollection = new List<LatLng>();
        }
        #endregion

        public void CopyFrom(object obj)
        {
            var request = obj as PathElevationRequest;
            var nullObject = request == null;

            // A null argument, or an object of any other type, leaves this request unchanged.
            if(nullObject == true)
            {
                return;
            }

            this.PathCollection.Clear();
            
            foreach (var point in request.PathCollection)
            {
                this.PathCollection.Add(new LatLng(point));
            }

            this.SampleCount = request.SampleCount;
        }

        public override int GetHashCode()
        {
            // List<T> keeps the default reference-based hash, so two requests holding equal points
            // in different lists usually hash differently.
            var hash = this.PathCollection.GetHashCode() ^ this.SampleCount.GetHashCode();

            return hash;
        }
    }
}
