/*
 * Declares two exceptions with fixed messages: one for a non-point data layer used as a cluster
 * layer, one for using the map before OnMapInitialized is raised.
 */
using System;

namespace Calvobex.GoogleMap.Exceptions
{
    public class FeatureLayerNotSupportedException : Exception
    {
        public FeatureLayerNotSupportedException()
            : base(@"Only point data layers are supported as a cluster layer.")
        {
        }
    }

    public class MapNotInitializedException : Exception
    {
        public MapNotInitializedException()
            : base(@"Map not loaded. Please ensure that the OnMapInitialized event has been raised before interacting with the map.")
        {
        }
    }
}
