using System.Collections.Generic;
using Calvobex.GoogleMap.DisplaySettings;

namespace Calvobex.GoogleMap.Directions.Results
{
    /// <summary> Transit line </summary>
    public class TransitLine
    {
        /// <summary> The full name of this transit line. E.g. "8 Avenue Local" </summary>
        public string Name { get; set; }

        /// <summary> The short name of this transit line. This will normally be a line number, such as "M7" or "355" </summary>
        public string ShortName { get; set; }

        /// <summary> Collection of transit agency</summary>
        public List<TransitAgency> TransitAgencyCollection { get; set; }

        /// <summary> The URL for this transit line as provided by the transit agency </summary>
        public string Url { get; set; }

        /// <summary> The icon for this transit line </summary>
        public string Icon { get; set; }

        /// <summary> The color commonly used in signage for this transit line </summary>
        public CalvobexColor Color { get; set; }

        /// <summary> The color commonly used in text on signage for this transit line </summary>
        public CalvobexColor TextColor { get; set; }

        /// <summary> The type of vehicle that runs on this transit line </summary>
        public TransitVehicle Vehicle { get; set; }
    }
}
