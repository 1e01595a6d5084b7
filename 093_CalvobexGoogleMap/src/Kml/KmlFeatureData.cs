/*
 * Carries a KML feature's author, description, id, info-window HTML, name and snippet, built
 * either from caller values or by parsing a delimited text record. When parsing, the record is
 * split with the delimiter for its level. Each member equal to TextFormat.EmptyValue becomes null,
 * and string members are decoded with TextFormat.DecodeString. The author member is passed whole
 * to the KmlAuthor parsing constructor at a deeper level. Property gets and sets all go through
 * ojgsz.clpts with a numeric key.
 */
using Calvobex.GoogleMap.Exceptions;

namespace Calvobex.GoogleMap.Kml
{
    public class KmlFeatureData
    {
        private KmlAuthor author;

        private string description;

        private string id;

        private string infoWindowHtml;

        private string name;

        private string snippet;

        public KmlAuthor Author
        {
            get => (KmlAuthor)ojgsz.clpts(5585299, null, this, null);
            set => ojgsz.clpts(5585288, null, this, new object[] { value });
        }

        public string Description
        {
            get => (string)ojgsz.clpts(5585261, null, this, null);
            set => ojgsz.clpts(5573616, null, this, new object[] { value });
        }

        public string Id
        {
            get => (string)ojgsz.clpts(5571778, null, this, null);
            set => ojgsz.clpts(5631564, null, this, new object[] { value });
        }

        public string InfoWindowHtml
        {
            get => (string)ojgsz.clpts(5631793, null, this, null);
            set => ojgsz.clpts(5631785, null, this, new object[] { value });
        }

        public string Name
        {
            get => (string)ojgsz.clpts(5631754, null, this, null);
            set => ojgsz.clpts(5631714, null, this, new object[] { value });
        }

        public string Snippet
        {
            get => (string)ojgsz.clpts(5631687, null, this, null);
            set => ojgsz.clpts(5631679, null, this, new object[] { value });
        }

        /// <summary>
        /// Stores each argument as given, without checks, so any of them may be null.
        /// </summary>
        public KmlFeatureData(
          KmlAuthor author,
          string description,
          string id,
          string infoWindowHtml,
          string name,
          string snippet)
        {
            this.Author = author;
            this.Description = description;
            this.Id = id;
            this.InfoWindowHtml = infoWindowHtml;
            this.Name = name;
            this.Snippet = snippet;
        }

        internal KmlFeatureData(string data, uint level)
        {
            var separator = TextFormat.GetMemberDelimiter(level);
            var parts = TextFormat.SplitMembers(data, separator);
            // The author text stays encoded and goes to KmlAuthor with the level raised by
            // ojgss.clpts(2), so it is split with the delimiter for that deeper level rather than
            // this record's.
            this.Author = parts[ojgss.clpts(0)] == TextFormat.EmptyValue ? null : new KmlAuthor(parts[ojgss.clpts(0)], level + (uint)ojgss.clpts(2));
            // Every member index comes from ojgss.clpts, so changing one changes which record
            // member fills which property.
            this.Description = parts[ojgss.clpts(2)] == TextFormat.EmptyValue ? null : TextFormat.DecodeString(parts[ojgss.clpts(2)]);
            this.Id = parts[ojgss.clpts(5)] == TextFormat.EmptyValue ? null : TextFormat.DecodeString(parts[ojgss.clpts(5)]);
            this.InfoWindowHtml = parts[ojgss.clpts(6)] == TextFormat.EmptyValue ? null : TextFormat.DecodeString(parts[ojgss.clpts(6)]);
            this.Name = parts[ojgss.clpts(4)] == TextFormat.EmptyValue ? null : TextFormat.DecodeString(parts[ojgss.clpts(4)]);
            this.Snippet = parts[ojgss.clpts(15)] == TextFormat.EmptyValue ? null : TextFormat.DecodeString(parts[ojgss.clpts(15)]);
        }
    }
}
