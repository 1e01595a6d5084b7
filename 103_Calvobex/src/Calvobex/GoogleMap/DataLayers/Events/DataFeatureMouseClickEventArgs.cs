/*
 * Event arguments for a mouse click on a data feature: the feature, its index, the screen position
 * as a PointF, the geographic LatLng location and which mouse button was pressed.
 */
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.GeoData;
using System;
using System.Drawing;

namespace Calvobex.GoogleMap.DataLayers.Events
{
    public class DataFeatureMouseClickEventArgs : EventArgs
    {
        public DataFeature DataFeature { get; set; }
        public int DataFeatureIndex { get; set; }
        public PointF Position { get; set; }
        public LatLng Location { get; set; }
        public MouseButtonOption Button { get; set; }

        /// <summary>
        /// Copies each argument into its property without checks, so a null feature or location is
        /// kept as given.
        /// </summary>
        public DataFeatureMouseClickEventArgs(DataFeature dataFeature, int dataFeatureIndex, PointF position, LatLng location, MouseButtonOption button)
        {
            this.DataFeature = dataFeature;
            this.DataFeatureIndex = dataFeatureIndex;
            this.Position = position;
            this.Location = location;
            this.Button = button;
        }
    }
}
