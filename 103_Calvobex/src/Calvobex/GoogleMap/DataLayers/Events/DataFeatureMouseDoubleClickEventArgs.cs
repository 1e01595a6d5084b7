/*
 * Event arguments for a mouse double-click on a data feature. They hold the feature, its index,
 * the PointF screen position and the LatLng location, and unlike the click arguments they carry no
 * mouse button.
 */
using Calvobex.GoogleMap.GeoData;
using System;
using System.Drawing;

namespace Calvobex.GoogleMap.DataLayers.Events
{
    public class DataFeatureMouseDoubleClickEventArgs : EventArgs
    {
        public DataFeature DataFeature { get; set; }
        public int DataFeatureIndex { get; set; }
        public PointF Position { get; set; }
        public LatLng Location { get; set; }

        public DataFeatureMouseDoubleClickEventArgs(DataFeature dataFeature, int dataFeatureIndex, PointF position, LatLng location)
        {
            this.DataFeature = dataFeature;
            this.DataFeatureIndex = dataFeatureIndex;
            this.Position = position;
            this.Location = location;
        }
    }
}
