/*
 * Represents one map data feature (an id, an optional geometry and string properties) and moves it
 * both ways across the script boundary. ToScriptObject writes it as a JavaScript object literal,
 * with every text value passed through Quote. The internal constructor rebuilds a feature from a
 * reply split by TextFormat. Equality and hashing rest on the id and geometry only, so two
 * features that differ just in their properties count as equal.
 */
using Calvobex.GoogleMap.JavaScript;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Calvobex.GoogleMap.Data
{
    public class DataFeature : WebMessage
    {
        private static readonly string NullValue = "null";
        private static readonly string IdKey = "id";
        private static readonly string GeometryKey = "geometry";
        private static readonly string PropertiesKey = "properties";
        private Geometry geometry = (Geometry)null;
        private string id = (string)null;
        private Dictionary<string, string> properties = (Dictionary<string, string>)null;

        public Geometry Geometry
        {
            get
            {
                return this.geometry;
            }
            private set
            {
                this.geometry = value;
            }
        }

        public string Id
        {
            get
            {
                return this.id;
            }
            private set
            {
                this.id = value;
            }
        }

        /// <summary>
        /// The setter is private, but the dictionary itself is handed out, so callers change
        /// properties by editing it in place.
        /// </summary>
        public Dictionary<string, string> Properties
        {
            get
            {
                return this.properties;
            }
            private set
            {
                this.properties = value;
            }
        }

        public DataFeature(Geometry geometry, string id)
        {
            this.Geometry = geometry;
            this.Id = id;
            this.Properties = new Dictionary<string, string>();
        }

        /// <summary>
        /// Parses a feature from a map reply. Field 0 is the id, field 2 the geometry and field 5
        /// the properties. Nested values are read with level + 2, one level deeper than this record.
        /// </summary>
        internal DataFeature(string data, uint level)
        {
            string[] strArray = TextFormat.SplitMembers(data, TextFormat.GetMemberDelimiter(level));
            this.Id = TextFormat.DecodeString(strArray[0]);
            this.Geometry = strArray[2] == ojgpk.EmptyValue ? (Geometry)null : TextFormat.ReadGeometry(strArray[2], level + 2U);
            this.Properties = new Dictionary<string, string>();
            // With an empty field 5 the constructor returns early. Properties is then an empty
            // dictionary rather than null, so Count and Clear still work.
            if (strArray[5] == ojgpk.EmptyValue)
                return;
            TextFormat.ReadProperties(this.Properties, strArray[5], level + 2U);
        }

        public override bool Equals(object obj)
        {
            DataFeature other = obj as DataFeature;
            if (other == null)
                return false;
            if (object.ReferenceEquals(this, other))
                return true;
            // Properties are left out of the comparison. This matches GetHashCode, which uses only
            // Id, so equal features always hash alike.
            return object.Equals(this.Geometry, other.Geometry) && this.Id == other.Id;
        }

        public override int GetHashCode()
        {
            return this.Id != null ? this.Id.GetHashCode() : 0;
        }

        public override string ToString()
        {
            return "id: " + this.Id + ", geometry: " + this.Geometry + ", properties: " + this.Properties.Count;
        }

        public void Clear()
        {
            this.Properties.Clear();
        }

        internal object GetKey()
        {
            return (object)this.Id;
        }

        internal override string ToScriptObject(uint level)
        {
            // For example, Id "a" with no geometry and one property k=v gives { 'id': 'a',
            // 'geometry': null, 'properties': { 'k': 'v' } }. The level argument is only passed on
            // to the geometry.
            return "{ '" + DataFeature.IdKey + "': " + DataFeature.Quote(this.Id) + ", '" + DataFeature.GeometryKey + "': " + (this.Geometry == null ? DataFeature.NullValue : this.Geometry.ToScriptObject(level)) + ", '" + DataFeature.PropertiesKey + "': { " + string.Join(", ", this.Properties.Select(p => DataFeature.Quote(p.Key) + ": " + DataFeature.Quote(p.Value))) + " } }";
        }

        private static string Quote(string value)
        {
            if (value == null)
                return DataFeature.NullValue;
            // Backslashes are doubled first so that the escapes added after them aren't doubled
            // again; it's becomes 'it\'s'. A null value yields an unquoted null instead.
            return "'" + value.Replace("\\", "\\\\").Replace("'", "\\'").Replace("\r", "\\r").Replace("\n", "\\n") + "'";
        }
    }
}
