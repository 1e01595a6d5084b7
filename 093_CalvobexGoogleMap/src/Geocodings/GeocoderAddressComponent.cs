using System;
using System.Collections.Generic;
using System.Linq;

namespace Calvobex.GoogleMap.Geocodings
{
    /// <summary>
    /// This class defines an address component.
    /// </summary>
    public class GeocoderAddressComponent
    {
        /// <summary>
        /// These backing fields are never read or written; the auto-properties below hold the
        /// values, so setting a field here has no effect on the object.
        /// </summary>
        private String longName;
        private String shortName;
        private List<String> types;

        /// <summary>
        /// Gets or sets the full text description or name of the address component.
        /// </summary>
        public String LongName { get; set; }

        /// <summary>
        /// Gets or sets the abbreviated textual name for the address component.
        /// </summary>
        public String ShortName { get; set; }

        /// <summary>
        /// Gets or sets the types of the address component.
        /// </summary>
        public List<String> Types { get; set; }

        /// <summary>
        /// Initialize a new instance of a <c>GeocoderAddressComponent</c> object.
        /// </summary>
        /// <param name="longName">Gets the full text description or name of the address component.</param>
        /// <param name="shortName">Gets the abbreviated textual name for the address component.</param>
        /// <param name="types">Gets an array indicating the type of the address component.</param>
        public GeocoderAddressComponent(String longName, String shortName, List<String> types)
        {
            this.LongName = longName;
            this.ShortName = shortName;
            this.Types = types;
        }

        /// <summary>
        /// Initialize a new instance of a <c>GeocoderAddressComponent</c> object.
        /// </summary>
        /// <param name="json">The <c>string</c> to load from.</param>
        /// <param name="offset">The offset to load from.</param>
        internal GeocoderAddressComponent(String json, UInt32 offset)
        {
            String delimiter = Calvobex.GoogleMap.Web.DataSerializer.GetMemberDelimiter(offset);
            String[] members = Calvobex.GoogleMap.Web.DataSerializer.SplitMembers(json, delimiter);

            // Members are read by fixed position in the split payload: 0 is the long name, 2 the
            // short name, 5 the types. Moving a member on the sending side shifts these indexes
            // and reads the wrong text.
            this.LongName = members[0] != Calvobex.GoogleMap.Web.DataSerializer.EmptyValue ? Calvobex.GoogleMap.Web.DataSerializer.DecodeString(members[0]) : null;
            this.ShortName = members[2] != Calvobex.GoogleMap.Web.DataSerializer.EmptyValue ? Calvobex.GoogleMap.Web.DataSerializer.DecodeString(members[2]) : null;

            // An empty types member leaves Types null rather than an empty list, so callers must
            // check for null before enumerating.
            if (members[5] != Calvobex.GoogleMap.Web.DataSerializer.EmptyValue)
            {
                this.Types = new List<String>();
                // Nested arrays are read two offset levels deeper, matching the delimiter depth
                // used for child values.
                Calvobex.GoogleMap.Web.DataSerializer.ReadArray(this.Types, members[5], offset + 2);
            }
            else
            {
                this.Types = null;
            }
        }
    }
}
