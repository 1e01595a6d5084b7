using System;

namespace Calvobex.GoogleMap.Geocodings
{
    /// <summary>
    /// This class defines the geocode component restrictions.
    /// </summary>
    public class GeocoderComponentRestrictions : Calvobex.GoogleMap.JavaScript.WebMessage
    {
        /// <summary>
        /// These fields are never used; the values live in the auto-properties below.
        /// </summary>
        private String administrativeArea;
        private String country;
        private String locality;
        private String postalCode;
        private String route;
     
        /// <summary>
        /// Gets or sets the administrative area filter.
        /// </summary>
        public string AdministrativeArea { get; set; }

        /// <summary>
        /// Gets or sets the country filter.
        /// </summary>
        public String Country { get; set; }

        /// <summary>
        /// Gets or sets the locality filter.
        /// </summary>
        public string Locality { get; set; }

        /// <summary>
        /// Gets or sets the postal code filter.
        /// </summary>
        public String PostalCode { get; set; }

        /// <summary>
        /// Gets or sets the route filter.
        /// </summary>
        public String Route { get; set; }

        /// <summary>
        /// Initializes a new instance of a <c>GeocoderComponentRestrictions</c> object.
        /// </summary>
        public GeocoderComponentRestrictions()
        {
            // All filters start null, so a fresh instance writes no members and restricts nothing.
            this.AdministrativeArea = null;
            this.Country = null;
            this.Locality = null;
            this.PostalCode = null;
            this.Route = null;
        }

        /// <summary>
        /// Returns the current instance as a <c>string</c> in the JSON format.
        /// </summary>
        /// <param name="offset">The offset of json format.</param>
        /// <returns>String containing the current instance in the JSON format.</returns>
        internal override String GetJson(UInt32 offset)
        {
            // A null filter is written as the serializer's empty value instead of being dropped,
            // so every filter keeps its slot in a fixed order: administrative area, country,
            // locality, postal code, route. The reader depends on that order, so adding or
            // reordering filters changes what each slot means. An empty string is not null and is
            // still sent as a filter.
            return Calvobex.GoogleMap.Web.DataSerializer.WriteClassHead(offset) +
                (this.AdministrativeArea != null ? Calvobex.GoogleMap.Web.DataSerializer.WriteMember("administrativeArea", this.AdministrativeArea, offset + Calvobex.GoogleMap.Web.DataSerializer.MemberOffset) : Calvobex.GoogleMap.Web.DataSerializer.EmptyValue) +
                (this.Country != null ? Calvobex.GoogleMap.Web.DataSerializer.WriteMember("country", this.Country, offset + Calvobex.GoogleMap.Web.DataSerializer.MemberOffset) : Calvobex.GoogleMap.Web.DataSerializer.EmptyValue) +
                (this.Locality != null ? Calvobex.GoogleMap.Web.DataSerializer.WriteMember("locality", this.Locality, offset + Calvobex.GoogleMap.Web.DataSerializer.MemberOffset) : Calvobex.GoogleMap.Web.DataSerializer.EmptyValue) +
                (this.PostalCode != null ? Calvobex.GoogleMap.Web.DataSerializer.WriteMember("postalCode", this.PostalCode, offset + Calvobex.GoogleMap.Web.DataSerializer.MemberOffset) : Calvobex.GoogleMap.Web.DataSerializer.EmptyValue) +
                (this.Route != null ? Calvobex.GoogleMap.Web.DataSerializer.WriteMember("route", this.Route, offset + Calvobex.GoogleMap.Web.DataSerializer.MemberOffset) : Calvobex.GoogleMap.Web.DataSerializer.EmptyValue) +
                 Calvobex.GoogleMap.Web.DataSerializer.WriteClassFoot(offset);
        }
    }
}
