using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Directions
{
    public class TransitStop
    {
        private LatLng location = (LatLng)null;
        private string name = (string)null;

        public LatLng Location
        {
            get
            {
                return this.location;
            }
            set
            {
                this.location = value;
            }
        }

        public string Name
        {
            get
            {
                return this.name;
            }
            set
            {
                this.name = value;
            }
        }

        public TransitStop(LatLng location, string name)
        {
            this.Location = location;
            this.Name = name;
        }

        /// <summary>
        /// Reads a stop back from a map reply. Fields 0 and 2 hold the location and name; a field
        /// equal to TextFormat.EmptyValue leaves that property null.
        /// </summary>
        internal TransitStop(string data, uint level)
        {
            string[] strArray = TextFormat.SplitMembers(data, TextFormat.GetMemberDelimiter(level));
            this.Location = !(strArray[0] != TextFormat.EmptyValue) ? (LatLng)null : new LatLng(strArray[0]);
            this.Name = !(strArray[2] != TextFormat.EmptyValue) ? (string)null : TextFormat.DecodeString(strArray[2]);
        }
    }
}
