/*
 * Wraps the points string of a directions polyline; the value is stored exactly as passed, with no
 * decoding or checking here.
 */
using Calvobex.GoogleMap.JavaScript;

namespace Calvobex.GoogleMap.Directions
{
    public class DirectionsPolyline
    {
        #region Declares

        private string points;

        public string Points
        {
            get { return this.points; }
            set { this.points = value; }
        }

        #endregion

        #region Constructors & Destructor

        public DirectionsPolyline(string points)
        {
            this.Points = points;
        }

        #endregion
    }
}
