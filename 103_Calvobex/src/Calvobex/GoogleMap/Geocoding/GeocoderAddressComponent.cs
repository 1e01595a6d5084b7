/*
 * Data holder for one address component: a long name, a short name and a list of type strings.
 */
using System.Collections.Generic;

namespace Calvobex.GoogleMap.Geocoding
{
    public class GeocoderAddressComponent
    {
        public string LongName { get; set; }

        public string ShortName { get; set; }

        public List<string> Types { get; set; }
    }
}
