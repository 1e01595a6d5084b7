namespace Calvobex.GoogleMap.Kml.Data
{
    /// <summary>
    /// Represents the data of the KML-Layer.
    /// </summary>
    public class KmlFeatureData
    {
        /// <summary>
        /// Gets or sets the Author of the KmlLayer feature.
        /// </summary>
        public KmlAuthor Author { get; set; }
        /// <summary>
        /// Gets or sets the description of KmlLayer feature.
        /// </summary>
        public string Description { get; set; }
        /// <summary>
        /// Gets or sets the ID of KmlLayer feature.
        /// </summary>
        public string Id { get; set; }
        /// <summary>
        /// Gets or sets the info window content for KmlLayer feature.
        /// </summary>
        public string InfoHtml { get; set; }
        /// <summary>
        /// Gets or sets the name of KmlLayer feature.
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// Gets or sets the snippet of KmlLayer feature.
        /// </summary>
        public string Snippet { get; set; }
    }
}
