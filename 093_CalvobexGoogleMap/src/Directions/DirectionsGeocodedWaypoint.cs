/*
 * Holds one geocoded waypoint of a directions result: a nullable partial-match flag, a place id
 * and a list of type strings. The values come either from the caller or from a delimited message
 * parsed through WebMessageParser at a given nesting level.
 */
using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.JavaScript;

namespace Calvobex.GoogleMap.Directions
{
    public class DirectionsGeocodedWaypoint
    {
        #region Declares

        private bool? partialMatch;

        private string placeId;

        private List<string> types;

        public bool? PartialMatch
        {
            get { return this.partialMatch; }
            set { this.partialMatch = value; }
        }

        public string PlaceId
        {
            get { return this.placeId; }
            set { this.placeId = value; }
        }

        public List<string> Types
        {
            get { return this.types; }
            set { this.types = value; }
        }

        #endregion

        #region Constructors & Destructor

        public DirectionsGeocodedWaypoint(bool? partialMatch, string placeId, List<string> types)
        {
            this.PartialMatch = partialMatch;
            this.PlaceId = placeId;
            this.Types = types;
        }

        /// <summary>
        /// Reads fields by fixed position: part 0 is the partial-match flag, 2 the place id and 5
        /// the type list, and other positions are not read. If the split yields fewer than six
        /// parts, the indexing throws IndexOutOfRangeException.
        /// </summary>
        internal DirectionsGeocodedWaypoint(string message, uint level)
        {
            string separator = WebMessageParser.GetSeparator(level);
            string[] parts = WebMessageParser.Split(message, separator);
            this.PartialMatch = (parts[0] != WebMessageParser.NullValue) ? (bool?)WebMessageParser.ParseBool(parts[0]) : null;
            this.PlaceId = (parts[2] != WebMessageParser.NullValue) ? WebMessageParser.ParseString(parts[2]) : null;
            if (parts[5] != WebMessageParser.NullValue)
            {
                this.Types = new List<string>();
                // Passes level + 2 so the nested list is split with the separator for a deeper
                // level, not this one.
                WebMessageParser.FillList(this.Types, parts[5], level + 2);
            }
            else this.Types = null;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Empties the type list in place and leaves PartialMatch and PlaceId unchanged; a null
        /// list stays null.
        /// </summary>
        public void Clear()
        {
            if (this.Types != null)
            {
                this.Types.Clear();
            }
        }

        #endregion
    }
}
