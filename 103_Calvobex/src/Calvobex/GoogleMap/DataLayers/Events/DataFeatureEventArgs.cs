/*
 * Event arguments that carry a single DataFeature, which handlers can read or replace through the
 * public setter.
 */
using System;

namespace Calvobex.GoogleMap.DataLayers.Events
{
    public class DataFeatureEventArgs : EventArgs
    {
        public DataFeature DataFeature { get; set; }

        public DataFeatureEventArgs(DataFeature dataFeature)
        {
            this.DataFeature = dataFeature;
        }
    }
}
