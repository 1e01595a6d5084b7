/*
 * Holds an author's email, name and URI as strings. They can be set directly or filled by an
 * internal constructor that splits a delimited text record and decodes the members it picks. Every
 * property get and set goes to ojgsz.clpts with this instance and a numeric key; setters pass the
 * value in a one-element array.
 */
using System;

namespace Calvobex.GoogleMap.Kml
{
    public class KmlAuthor
    {
        private string email;

        private string name;

        private string uri;

        public string Email
        {
            get => (string)ojgsz.clpts(5585456, null, this, null);
            set => ojgsz.clpts(5585448, null, this, new object[] { value });
        }

        public string Name
        {
            get => (string)ojgsz.clpts(5585421, null, this, null);
            set => ojgsz.clpts(5585381, null, this, new object[] { value });
        }

        public string Uri
        {
            get => (string)ojgsz.clpts(5585350, null, this, null);
            set => ojgsz.clpts(5585342, null, this, new object[] { value });
        }

        /// <summary>
        /// Starts all three properties as empty strings, whereas the parsing constructor can leave
        /// them null.
        /// </summary>
        public KmlAuthor()
        {
            this.Email = string.Empty;
            this.Name = string.Empty;
            this.Uri = string.Empty;
        }

        internal KmlAuthor(string data, uint level)
        {
            // The separator depends on level, so the same record text splits differently at
            // different nesting depths. Any member equal to TextFormat.EmptyValue becomes null,
            // and any other member is decoded.
            var separator = TextFormat.GetMemberDelimiter(level);
            var parts = TextFormat.SplitMembers(data, separator);
            this.Email = parts[ojgss.clpts(0)] == TextFormat.EmptyValue ? null : TextFormat.DecodeString(parts[ojgss.clpts(0)]);
            this.Name = parts[ojgss.clpts(2)] == TextFormat.EmptyValue ? null : TextFormat.DecodeString(parts[ojgss.clpts(2)]);
            this.Uri = parts[ojgss.clpts(5)] == TextFormat.EmptyValue ? null : TextFormat.DecodeString(parts[ojgss.clpts(5)]);
        }
    }
}
