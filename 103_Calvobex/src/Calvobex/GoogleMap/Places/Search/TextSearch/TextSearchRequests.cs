/*
 * Defines text search requests. The abstract base holds the query and optional place types, and
 * its Validate demands a non-empty query. The location-radius subtype adds a center point and a
 * radius clamped to 1..50000.
 */
using System;
using System.Collections.Generic;
using System.Data;
using Calvobex.Communications.Http;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Places.Search.TextSearch
{
    public abstract class TextSearchRequest
    {
        public string Query { get; set; }
        public List<PlaceTypeOption> Types { get; set; }

        protected TextSearchRequest() { }

        public virtual void Validate()
        {
            // Both null and "" throw here, but a whitespace-only query such as " " passes.
            if (String.IsNullOrEmpty(Query)) throw new NoNullAllowedException(Message.GoogleMapMissingQueryArgument);
        }

    }
    public class TextSearchLocationRadiusRequest : TextSearchRequest
    {
        public LatLng Location { get; set; }
        public int Radius
        {
            get { return _radius; }
            set
            {
                // Examples: 0 is stored as 1 and 75000 as 50000. An unset radius reads 0.
                if (value < 1) _radius = 1;
                else if (value > 50000) _radius = 50000;
                else _radius = value;
            }
        }
        private int _radius;
        public TextSearchLocationRadiusRequest() { }
    }
}
