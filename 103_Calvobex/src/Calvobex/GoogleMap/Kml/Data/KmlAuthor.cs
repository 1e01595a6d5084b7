using System;

namespace Calvobex.GoogleMap.Kml.Data
{
    /// <summary>
    /// Represents the data of the author of KML-Layer.
    /// </summary>
    public class KmlAuthor
    {
        /// <summary>
        /// Gets or sets the email address of the Author of the KmlLayer feature.
        /// </summary>
        public string Email { get; set; }
        /// <summary>
        /// Gets or sets the name of the Author of the KmlLayer feature.
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// Gets or sets the link to the web page for the author of the KmlLayer feature.
        /// </summary>
        public string Uri { get; set; }

        /// <summary>
        /// Initialise a new instance of the KmlAuthor class.
        /// </summary>
        public KmlAuthor()
        {
            Email = string.Empty;
            Name = string.Empty;
            Uri = string.Empty;
        }
    }
}
