/*
 * Describes the vehicle serving a transit line: two icon strings, a name and an optional vehicle
 * type. Values come either from the public constructor or from the internal one. The internal
 * constructor splits a map reply with TextFormat at the delimiter for the given level and decodes
 * each field it uses.
 */
using System;

namespace Calvobex.GoogleMap.Directions
{
    public class TransitVehicle
    {
        private string icon = (string)null;
        private string localIcon = (string)null;
        private string name = (string)null;
        /// <summary>
        /// A null type means the reply gave no type or it was never set.
        /// </summary>
        private EVehicleType? type = new EVehicleType?();

        public string Icon
        {
            get
            {
                return this.icon;
            }
            set
            {
                this.icon = value;
            }
        }

        public string LocalIcon
        {
            get
            {
                return this.localIcon;
            }
            set
            {
                this.localIcon = value;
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

        public EVehicleType? Type
        {
            get
            {
                return this.type;
            }
            set
            {
                this.type = value;
            }
        }

        public TransitVehicle(string icon, string localIcon, string name, EVehicleType? type)
        {
            this.Icon = icon;
            this.LocalIcon = localIcon;
            this.Name = name;
            this.Type = type;
        }

        /// <summary>
        /// Reads a vehicle back from a map reply using fields 0, 2, 5 and 6. A field equal to
        /// TextFormat.EmptyValue leaves the matching property null instead of being parsed.
        /// </summary>
        internal TransitVehicle(string data, uint level)
        {
            // Fields 1, 3 and 4 are split out but not read here.
            string[] strArray = TextFormat.SplitMembers(data, TextFormat.GetMemberDelimiter(level));
            this.Icon = !(strArray[0] != TextFormat.EmptyValue) ? (string)null : TextFormat.DecodeString(strArray[0]);
            this.LocalIcon = !(strArray[2] != TextFormat.EmptyValue) ? (string)null : TextFormat.DecodeString(strArray[2]);
            this.Name = !(strArray[5] != TextFormat.EmptyValue) ? (string)null : TextFormat.DecodeString(strArray[5]);
            // The type field is decoded first and then looked up in VehicleUtils. Its dictionary
            // indexer throws KeyNotFoundException for a name it doesn't list, so an unknown
            // vehicle type fails the whole parse.
            EVehicleType? nullable = !(strArray[6] != TextFormat.EmptyValue) ? new EVehicleType?() : new EVehicleType?(VehicleUtils.FromJavaScript(TextFormat.DecodeString(strArray[6])));
            this.Type = nullable;
        }
    }
}
