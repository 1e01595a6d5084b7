/*
 * Builds the query-string fragment for a find-place-from-text request and appends it to the text
 * the PlaceRequest base produces. Validate only requires Query to be non-null. Generate then adds
 * one pair per field, the query and an optional location bias, and ends each of these pairs with
 * '&'. The location bias is held as a plain object and is matched on its exact runtime type to one
 * of four text forms. Any other type raises DataNotSupportedException.
 */
using Calvobex.GoogleMap.Cultures;
using System;
using System.Collections.Generic;
using System.Globalization;

namespace Calvobex.GoogleMap.Places
{
    public class FindPlaceFromQueryRequest
        : PlaceRequest
    {
        private List<string> _fields;
        private string _query;
        /// <summary>
        /// Held as object rather than as a shared base type. Generate accepts only the four bias
        /// classes it checks for and throws on anything else.
        /// </summary>
        private object _locationBias;

        public List<string> Fields
        {
            get { return _fields; }
            set { _fields = value; }
        }

        public string Query
        {
            get { return _query; }
            set { _query = value; }
        }

        public object LocationBias
        {
            get { return _locationBias; }
            set { _locationBias = value; }
        }

        /// <summary>
        /// Arguments are stored as given, with no checks. The culture goes to the base request.
        /// </summary>
        public FindPlaceFromQueryRequest(List<string> fields, string query, object locationBias, ECultureType? preferredCultureInResults = null)
             : base(preferredCultureInResults)
        {
            Fields = fields;
            Query = query;
            LocationBias = locationBias;
        }

        public override void Validate()
        {
            ParameterValidations.ValidateNullParameter(Query, "Query");
        }

        internal override string Generate(uint level)
        {            
            // The base text comes first, so every parameter below is appended after whatever the
            // base request emits for this level.
            string result = base.Generate(level);

            string fields = "";
            if (Fields != null)
            {
                // Each field becomes its own repeated fields= pair, not a comma list; e.g.
                // ["name","rating"] gives fields=name&fields=rating&. A null or empty list adds
                // nothing.
                for (int i = 0; i < Fields.Count; i++)
                    fields += "fields=" + Fields[i] + "&";
            }

            result += fields;

            // Query is inserted unchanged and is the only parameter this method always writes.
            result += "query=" + Query + "&";

            if (LocationBias != null)
            {
                // The type comparison is exact, so a subclass of a bias type falls through to the
                // exception instead of matching its parent's branch.
                if (LocationBias.GetType() == typeof(PlaceLocationBiasCircleType))
                {
                    PlaceLocationBiasCircleType type = LocationBias as PlaceLocationBiasCircleType;
                    // Coordinates are joined with the invariant number format, so the
                    // current culture does not change the text.
                    result += "locationbias=circle:" + Convert.ToString(type.Radius, CultureInfo.InvariantCulture) + "@" + Convert.ToString(type.Location.Latitude, CultureInfo.InvariantCulture) + ',' + Convert.ToString(type.Location.Longitude, CultureInfo.InvariantCulture) + "&";
                }
                else if (LocationBias.GetType() == typeof(PlaceLocationBiasRectangleType))
                {
                    PlaceLocationBiasRectangleType type = LocationBias as PlaceLocationBiasRectangleType;
                    // The rectangle lists Two before One, separated by an encoded pipe (%7C); e.g.
                    // One = (1,2) and Two = (3,4) give locationbias=rectangle:3,4%7C1,2&.
                    result += "locationbias=rectangle:" + Convert.ToString(type.Two.Latitude, CultureInfo.InvariantCulture) + "," + Convert.ToString(type.Two.Longitude, CultureInfo.InvariantCulture) + "%7C" + Convert.ToString(type.One.Latitude, CultureInfo.InvariantCulture) + ',' + Convert.ToString(type.One.Longitude, CultureInfo.InvariantCulture) + "&";
                }
                else if (LocationBias.GetType() == typeof(PlaceLocationBiasIpBiasType))
                {
                    // IP bias carries no coordinates, so only the keyword is written.
                    result += "locationbias=ipbias" + "&";
                }
                else if (LocationBias.GetType() == typeof(PlaceLocationBiasCoordinatesType))
                {
                    PlaceLocationBiasCoordinatesType type = LocationBias as PlaceLocationBiasCoordinatesType;
                    // Writes a single latitude,longitude pair in invariant format; e.g. (48.5,
                    // 2.25) gives locationbias=point:48.5,2.25&.
                    result += "locationbias=point:" + Convert.ToString(type.Coordinates.Latitude, CultureInfo.InvariantCulture) + ',' + Convert.ToString(type.Coordinates.Longitude, CultureInfo.InvariantCulture) + "&";
                }
                else
                    throw new Exceptions.DataNotSupportedException("Type not found" + LocationBias.GetType().FullName);
            }

            return result;
        }
    }
}
