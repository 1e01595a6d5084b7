using System;
using System.Collections.Generic;
using System.Linq;
using Calvobex.GoogleMap.Places;

namespace Calvobex.GoogleMap.Geocodings.Results
{
    /// <summary>
    /// This class defines a geocoder result.
    /// </summary>
    public class GeocoderResult
    {
        /// <summary>
        /// Unused backing fields; the auto-properties below hold the data.
        /// </summary>
        private List<GeocoderAddressComponent> addressComponents;
        private String formattedAddress;
        private GeocoderGeometry geometry;
        private String placeId;
        private List<String> types;
        private Nullable<Boolean> partialMatch;
        private PlacePlusCode plusCode;
        private List<String> postcodeLocalities;
        
        /// <summary>
        /// Gets or sets an array containing the separate components applicable to this address.
        /// </summary>
        public List<GeocoderAddressComponent> AddressComponents { get; set; }

        /// <summary>
        /// Gets or sets the human-readable address of this location.
        /// </summary>
        public String FormattedAddress { get; set; }

        /// <summary>
        /// Gets or sets geometry information about the result.
        /// </summary>
        public GeocoderGeometry Geometry { get; set; }

        /// <summary>
        /// Gets or sets the place ID.
        /// </summary>
        public String PlaceId { get; set; }

        /// <summary>
        /// Gets or sets the types of the result.
        /// </summary>
        public List<String> Types { get; set; }

        /// <summary>
        /// Gets or sets a boolean indicating whether the geocoder did not return an exact match for the original request,
        /// though it was able to match part of the requested address.
        /// </summary>
        public Nullable<Boolean> PartialMatch { get; set; }

        /// <summary>
        /// Gets or sets plus codes for the result.
        /// </summary>
        public PlacePlusCode PlusCode { get; set; }

        /// <summary>
        /// Gets or sets additional localities for results for certain postcodes.
        /// </summary>
        public List<String> PostcodeLocalities { get; set; }

        /// <summary>
        /// Initializes a new instance of a <c>GeocoderResult</c> object.
        /// </summary>
        /// <param name="addressComponents">An array containing the separate components applicable to this address.</param>
        /// <param name="formattedAddress">The human-readable address of this location.</param>
        /// <param name="geometry">Geometry information about the result.</param>
        /// <param name="placeId">The place ID.</param>
        /// <param name="types">The types of the result.</param>
        /// <param name="partialMatch">A boolean indicating whether the geocoder did not return an exact match for the original request, though it was able to match part of the requested address.</param>
        /// <param name="plusCode">Plus codes for the result.</param>
        /// <param name="postcodeLocalities">Additional localities for results for certain postcodes.</param>
        public GeocoderResult(List<GeocoderAddressComponent> addressComponents, String formattedAddress, GeocoderGeometry geometry, String placeId, List<String> types, Nullable<Boolean> partialMatch, PlacePlusCode plusCode, List<String> postcodeLocalities)
        {
            // The lists are stored as passed in, so later changes to them through the caller's
            // reference show up in this result.
            this.AddressComponents = addressComponents;
            this.FormattedAddress = formattedAddress;
            this.Geometry = geometry;
            this.PlaceId = placeId;
            this.Types = types;
            this.PartialMatch = partialMatch;
            this.PlusCode = plusCode;
            this.PostcodeLocalities = postcodeLocalities;
        }

        /// <summary>
        /// Initializes a new instance of a <c>GeocoderResult</c> object.
        /// </summary>
        /// <param name="json">The <c>string</c> to load from.</param>
        /// <param name="offset">The offset to load from.</param>
        internal GeocoderResult(String json, UInt32 offset)
        {
            String delimiter = Calvobex.GoogleMap.Web.DataSerializer.GetMemberDelimiter(offset);
            String[] members = Calvobex.GoogleMap.Web.DataSerializer.SplitMembers(json, delimiter);

            // Members are read by fixed position: 0 components, 2 formatted address, 4 types, 5
            // geometry, 6 place ID, 9 postcode localities, 15 partial match, 16 plus code. The
            // other positions are ignored. The indexes must stay in step with the layout the
            // sender writes.
            if (members[0] != Calvobex.GoogleMap.Web.DataSerializer.EmptyValue)
            {
                // A present member produces a list that may still be empty, while an absent member
                // leaves AddressComponents null. Callers must handle both cases.
                this.AddressComponents = new List<GeocoderAddressComponent>();
                Calvobex.GoogleMap.Web.DataSerializer.ReadArray(this.AddressComponents, members[0], offset + 2);
            }
            else
            {
                this.AddressComponents = null;
            }

            this.FormattedAddress = members[2] != Calvobex.GoogleMap.Web.DataSerializer.EmptyValue ? Calvobex.GoogleMap.Web.DataSerializer.DecodeString(members[2]) : null;
            this.Geometry = members[5] != Calvobex.GoogleMap.Web.DataSerializer.EmptyValue ? new GeocoderGeometry(members[5], offset + 2) : null;
            this.PlaceId = members[6] != Calvobex.GoogleMap.Web.DataSerializer.EmptyValue ? Calvobex.GoogleMap.Web.DataSerializer.DecodeString(members[6]) : null;

            // Types is at index 4, which comes before geometry at 5, even though it is read after
            // it here; the order of the reads does not matter, only the indexes.
            if (members[4] != Calvobex.GoogleMap.Web.DataSerializer.EmptyValue)
            {
                this.Types = new List<String>();
                Calvobex.GoogleMap.Web.DataSerializer.ReadArray(this.Types, members[4], offset + 2);
            }
            else
            {
                this.Types = null;
            }

            // An absent member gives null, which is different from false, so "unknown" and "exact
            // match" can be told apart.
            this.PartialMatch = members[15] != Calvobex.GoogleMap.Web.DataSerializer.EmptyValue ? Calvobex.GoogleMap.Web.DataSerializer.ReadBoolean(members[15]) : (Nullable<Boolean>)null;
            // Child objects and arrays are parsed at offset + 2 so that their members are split on
            // the deeper delimiter.
            this.PlusCode = members[16] != Calvobex.GoogleMap.Web.DataSerializer.EmptyValue ? new Calvobex.GoogleMap.Places.PlacePlusCode(members[16], offset + 2) : null;

            if (members[9] != Calvobex.GoogleMap.Web.DataSerializer.EmptyValue)
            {
                this.PostcodeLocalities = new List<String>();
                Calvobex.GoogleMap.Web.DataSerializer.ReadArray(this.PostcodeLocalities, members[9], offset + 2);
            }
            else
            {
                this.PostcodeLocalities = null;
            }
        }


    }
}
