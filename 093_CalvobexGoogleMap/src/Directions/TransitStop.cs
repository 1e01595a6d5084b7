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
        /// equal to ojgou.closs leaves that property null.
        /// </summary>
        internal TransitStop(string data, uint level)
        {
            string[] strArray = ojgou.closx(data, ojgou.closw(level));
            this.Location = !(strArray[0] != ojgou.closs) ? (LatLng)null : new LatLng(strArray[0]);
            this.Name = !(strArray[2] != ojgou.closs) ? (string)null : ojgou.clotg(strArray[2]);
        }
    }
}
