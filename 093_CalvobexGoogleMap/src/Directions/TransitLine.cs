using System.Collections.Generic;
using System.Linq;
using System.Security;
namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    ///  This class defines an transit line object that describes the line that will be taken on the
    /// transit step.
    /// </summary>
    ///
    public class TransitLine
    {
        #region Private
        private List<TransitAgency> _agencies = null;

        private string _color = null;

        private string _icon = null;

        private string _name = null;

        private string _shortName = null;

        private string _textColor = null;

        private string _url = null;

        private TransitVehicle _vehicle = null;
        #endregion
        /// <summary>
        /// 	The transit agency that operates this line.
        /// </summary>
        ///
        public List<TransitAgency> Agencies
        {
            get
            {
                return _agencies;
            }

            set
            {
                _agencies = value;
            }
        }

        /// <summary>
        /// 	The hex value of the bus color used on this transit line.
        /// </summary>
        ///
        public string Color
        {
            get
            {
                return _color;
            }

            set
            {
                _color = value;
            }
        }

        /// <summary>
        /// 	The URI for this line's icon associated with the vehicle that operates on it.
        /// </summary>
        ///
        public string Icon
        {
            get
            {
                return _icon;
            }

            set
            {
                _icon = value;
            }
        }

        /// <summary>
        /// 	The full name of this transit line, e.g. Toei Subway Route 6.
        /// </summary>
        ///
        public string Name
        {
            get
            {
                return _name;
            }

            set
            {
                _name = value;
            }
        }

        /// <summary>
        /// 	The short name of this transit line, e.g. E 14th.
        /// </summary>
        ///
        public string ShortName
        {
            get
            {
                return _shortName;
            }

            set
            {
                _shortName = value;
            }
        }

        /// <summary>
        /// 	The hex value of the text color used for the name of this transit line.
        /// </summary>
        ///
        public string TextColor
        {
            get
            {
                return _textColor;
            }

            set
            {
                _textColor = value;
            }
        }

        /// <summary>
        /// 	The URI for this transit line as provided by the transit agency.
        /// </summary>
        ///
        public string Url
        {
            get
            {
                return _url;
            }

            set
            {
                _url = value;
            }
        }

        /// <summary>
        /// 	The vehicle that operates on this transit line.
        /// </summary>
        ///
        public TransitVehicle Vehicle
        {
            get
            {
                return _vehicle;
            }

            set
            {
                _vehicle = value;
            }
        }

        /// <summary>
        /// Builds a line from one delimited record; parts equal to StringParser.NullValue leave
        /// their property null.
        /// </summary>
        internal TransitLine(string data, uint level)
        {
            // Parts are read at indexes 0, 2, 4, 5, 6, 9, 15 and 16, so a record needs at least 17
            // parts.
            string separator = StringParser.GetSeparator(level);
            string[] parts = StringParser.SplitData(data, separator);
            // The list is created only when the agencies part is present, so Agencies is null for
            // a missing part and a list (filled by ParseStringToList at level + 2) otherwise.
            Agencies = (parts[0] != StringParser.NullValue) ? new List<TransitAgency>() : null;
            if (Agencies != null)
            {
                StringParser.ParseStringToList(Agencies, parts[0], level + 2);
            }

            Color = (parts[2] != StringParser.NullValue) ? parts[2].Unescape() : null;
            Icon = (parts[5] != StringParser.NullValue) ? parts[5].Unescape() : null;
            Name = (parts[6] != StringParser.NullValue) ? parts[6].Unescape() : null;
            ShortName = (parts[4] != StringParser.NullValue) ? parts[4].Unescape() : null;
            TextColor = (parts[15] != StringParser.NullValue) ? parts[15].Unescape() : null;
            Url = (parts[16] != StringParser.NullValue) ? parts[16].Unescape() : null;
            // Unlike the nested objects in TransitDetails, the vehicle part is unescaped before it
            // is parsed at level + 2.
            Vehicle = (parts[9] != StringParser.NullValue) ? new TransitVehicle(parts[9].Unescape(), level + 2) : null;
        }

        /// <summary>
        /// 	A TransitLine object contains information about the bus, subway or train line that will
        /// be taken on the transit step.
        /// </summary>
        ///
        public TransitLine(List<TransitAgency> agencies, string color, string icon, string name, string shortName, string textColor, string url, TransitVehicle vehicle)
        {
            Agencies = agencies;
            ShortName = shortName;
            Color = color;
            Url = url;
            Icon = icon;
            Name = name;
            Vehicle = vehicle;
            TextColor = textColor;
        }

        /// <summary>
        /// 	Removes all elements from the <see cref= "TransitLine"/>
        /// </summary>
        ///
        public void Clear()
        {
            Agencies = null;
            ShortName = null;
            Color = null;
            Url = null;
            Icon = null;
            Name = null;
            Vehicle = null;
            TextColor = null;
        }
    }

}
