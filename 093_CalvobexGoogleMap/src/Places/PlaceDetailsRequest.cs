/*
 * Builds the query-string fragment for a place-details request. It appends the place id, then an
 * optional region, then any fields to the base PlaceRequest text. Validate only requires PlaceId
 * to be non-null.
 */
using Calvobex.GoogleMap.Cultures;
using System.Collections.Generic;

namespace Calvobex.GoogleMap.Places
{
    public class PlaceDetailsRequest
        : PlaceRequest
    {
        private string _placeId;
        private List<string> _field;
        private string _region;

        public string PlaceId
        {
            get { return _placeId; }
            set { _placeId = value; }
        }

        public List<string> Fields
        {
            get { return _field; }
            set { _field = value; }
        }

        public string Region
        {
            get { return _region; }
            set { _region = value; }
        }

        public PlaceDetailsRequest(string placeId, List<string> fields, string region, ECultureType? preferredCultureInResults = null)
            : base(preferredCultureInResults)
        {
            PlaceId = placeId;
            Fields = fields;
            Region = region;
        }

        public override void Validate()
        {
            ParameterValidations.ValidateNullParameter(PlaceId, "PlaceId");
        }

        internal override string Generate(uint level)
        {
            string result = base.Generate(level);

            // Only placeid ends with '&' here, so the next parameter can follow it directly.
            result += "placeid=" + PlaceId + '&';

            if (Region != null)
                result += "region=" + Region;

            string fields = "";
            if (Fields != null)
            {
                // Here the separator comes before each field, not after it; e.g. PlaceId "X",
                // Region "fr" and Fields ["name","rating"] give
                // placeid=X&region=fr&fields=name&fields=rating, with no trailing '&'.
                for (int i = 0; i < Fields.Count; i++)
                    fields += "&fields=" + Fields[i];
                result += fields;
            }

            return result;
        }
    }
}
