/*
 * Holds descriptive metadata for a KML layer: an author, a name, a description, a snippet and an
 * optional screen-overlay flag. Each one is a plain get/set property over a backing field.
 */
namespace Calvobex.GoogleMap.Kml.Data
{
    using System.Diagnostics;

    public class KmlLayerMetadata
    {
        /// <summary>
        /// Backing fields are hidden from debugger variable windows, so only the properties show
        /// there.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private KmlAuthor author;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string description;

        /// <summary>
        /// Nullable, so an unknown value stays distinct from false.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool? hasScreenOverlays;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string name;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string snippet;
        public KmlAuthor Author { get => author; set => author = value; }
        public string Description { get => description; set => description = value; }
        public bool? HasScreenOverlays { get => hasScreenOverlays; set => hasScreenOverlays = value; }
        public string Name { get => name; set => name = value; }
        public string Snippet { get => snippet; set => snippet = value; }
    }
}
