using System;
using Calvobex.GoogleMap.Cultures;

namespace Calvobex.GoogleMap.Geocodings.Requests
{
    /// <summary>
    /// This class defines a geocoder address request.
    /// </summary>
    public class GeocoderAddressRequest : GeocoderRequest
    {
        /// <summary>
        /// Unused backing field; the auto-property holds the address.
        /// </summary>
        private String address;

        /// <summary>
        /// Gets or sets the formatted address. 
        /// </summary>
        public String Address { get; set; }

        /// <summary>
        /// Initializes a new instance of a <c>GeocoderAddressRequest</c> object.
        /// </summary>
        /// <param name="address">The formatted address.</param>
        /// <param name="preferredCultureInResults">The preferred culture type.</param>
        public GeocoderAddressRequest(String address, Nullable<ECultureType> preferredCultureInResults = null) : base(EGeocoderRequestType.Address, preferredCultureInResults)
        {
            this.Address = address;
        }

        /// <summary>
        /// Validates this instance.
        /// </summary>
        public override void Validate()
        {
            // Only a null address is rejected. An empty or blank string passes validation and is
            // sent as it is.
            Calvobex.GoogleMap.Data.NullAssertion.IsNotNull(this.Address, nameof(this.Address));
        }

        /// <summary>
        /// Returns the current instance as a <c>string</c> in the JSON format.
        /// </summary>
        /// <param name="offset">The offset of json format.</param>
        /// <returns>String containing the current instance in the JSON format.</returns>
        internal override String GetJson(UInt32 offset)
        {
            // Members are written at the request member offset, not at the general member offset
            // used elsewhere. The request type key and value come from the base class and are sent
            // with every address request. Language is always written, even when no preferred
            // culture was given, using whatever its string representation gives for null.
            return Calvobex.GoogleMap.Web.DataSerializer.WriteClassHead(offset) +
                Calvobex.GoogleMap.Web.DataSerializer.WriteMember("address", this.Address, offset + Calvobex.GoogleMap.Web.DataSerializer.RequestMemberOffset) +
                Calvobex.GoogleMap.Web.DataSerializer.WriteMember(GeocoderRequest.RequestTypeKey, GeocoderRequest.RequestTypeValue, offset + Calvobex.GoogleMap.Web.DataSerializer.RequestMemberOffset) +
                Calvobex.GoogleMap.Web.DataSerializer.WriteMember("language", this.PreferredCultureInResults.GetStringRepesentation(), offset + Calvobex.GoogleMap.Web.DataSerializer.RequestMemberOffset) +
                Calvobex.GoogleMap.Web.DataSerializer.WriteClassFoot(offset);
        }
    }
}
