using static Calvobex.HelperFunctionsData.InternalHelperFunctions;

namespace Calvobex.GoogleMap.Kml
{
    /// <summary>
    /// Holds the metadata of one KML layer; every member may be null, since the serialized form can
    /// mark any field as absent.
    /// </summary>
    public class KmlLayerMetadata
    {
        private KmlAuthor author;

        private string description;

        private bool? hasScreenOverlays;

        private string name;

        private string snippet;
        public KmlAuthor Author
        {
            get
            {
                return this.author;
            }

            set
            {
                this.author = value;
            }
        }
        public string Description
        {
            get
            {
                return this.description;
            }

            set
            {
                this.description = value;
            }
        }
        public bool? HasScreenOverlays
        {
            get
            {
                return this.hasScreenOverlays;
            }

            set
            {
                this.hasScreenOverlays = value;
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
        public string Snippet
        {
            get
            {
                return this.snippet;
            }

            set
            {
                this.snippet = value;
            }
        }
        /// <summary>
        /// Stores metadata associated with a KML layer.  <see cref="KmlLayer"/> objects contain KmlLayerMetadata instances (<see cref="KmlLayer.Metadata"/>).
        /// </summary>
        /// <param name="author">Information about the creator of the KML file or feed.</param>
        /// <param name="description">The content of the description element of the KML file or feed. This may or may not be the same text that is rendered by the info window.</param>
        /// <param name="hasScreenOverlays">If true, the KML layer has screen overlays.</param>
        /// <param name="name">The name of the KML file or feed.</param>
        /// <param name="snippet">The snippet string shown for this geometry in the side panel.</param>
        public KmlLayerMetadata(KmlAuthor author, string description, bool? hasScreenOverlays, string name, string snippet)
        {
            this.Author = author;
            this.Description = description;
            this.HasScreenOverlays = hasScreenOverlays;
            this.Name = name;
            this.Snippet = snippet;
        }

        /// <summary>
        /// Rebuilds the metadata from a serialized string whose nesting level is given by depth, so
        /// each level splits on its own separator.
        /// </summary>
        internal KmlLayerMetadata(string data, uint depth)
        {
            var separator = GetSeparator(depth);
            // Field positions come from IndexTable rather than fixed numbers, so the order of
            // reads below does not follow the order of fields in the string.
            var fields = SplitFields(data, separator);
            // The author is nested one level deeper, so it gets a larger depth and splits on a
            // separator of its own without breaking this level's fields.
            this.Author = (fields[IndexTable.Get(0)] == NullValue) ? null : new KmlAuthor(fields[IndexTable.Get(0)], depth + (uint)IndexTable.Get(2));
            // String fields are decoded only when they are not the null marker, which keeps a
            // missing value distinct from an empty one.
            this.Description = (fields[IndexTable.Get(2)] == NullValue) ? null : DecodeString(fields[IndexTable.Get(2)]);
            // A missing flag stays null instead of false, so "unknown" can be told apart from "no
            // screen overlays".
            this.HasScreenOverlays = (fields[IndexTable.Get(5)] == NullValue) ? null : (bool?)ParseBool(fields[IndexTable.Get(5)]);
            this.Name = (fields[IndexTable.Get(6)] == NullValue) ? null : DecodeString(fields[IndexTable.Get(6)]);
            this.Snippet = (fields[IndexTable.Get(4)] == NullValue) ? null : DecodeString(fields[IndexTable.Get(4)]);
        }
    }
}
