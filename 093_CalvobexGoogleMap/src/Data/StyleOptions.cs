using System;
using System.Text.RegularExpressions;
using Calvobex.GoogleMap.CalvobexData;
using Calvobex.GoogleMap.JavaScript;

namespace Calvobex.GoogleMap.Data
{
    /// <summary>
    /// Provides a web message creator for polygon styles.
    /// </summary>
    public class StyleOptions : WebMessage
    {
        /// <summary>
        /// Gets an optional fill color of the polygon.
        /// </summary>
        public CalvobexColor? FillColor
        {
            get
            {
                return fillColor;
            }
            set
            {
                fillColor = value;
            }
        }

        /// <summary>
        /// Gets an optional fill opacity of the polygon.
        /// </summary>
        public double? FillOpacity
        {
            get
            {
                return fillOpacity;
            }
            set
            {
                fillOpacity = value;
            }
        }

        /// <summary>
        /// Gets an optional stroke color of the polygon.
        /// </summary>
        public CalvobexColor? StrokeColor
        {
            get
            {
                return strokeColor;
            }
            set
            {
                strokeColor = value;
            }
        }

        /// <summary>
        /// Gets an optional stroke opacity of the polygon.
        /// </summary>
        public double? StrokeOpacity
        {
            get
            {
                return strokeOpacity;
            }
            set
            {
                strokeOpacity = value;
            }
        }

        /// <summary>
        /// Gets an optional stroke width of the polygon.
        /// </summary>
        public int? StrokeWeight
        {
            get
            {
                return strokeWeight;
            }
            set
            {
                strokeWeight = value;
            }
        }

        private CalvobexColor? fillColor;
        private double? fillOpacity;
        private CalvobexColor? strokeColor;
        private double? strokeOpacity;
        private int? strokeWeight;

        /// <summary>
        /// Creates a new instance of the StyleOptions class.
        /// </summary>
        /// <param name="fillColor">Fill color.</param>
        /// <param name="fillOpacity">Fill opacity.</param>
        /// <param name="strokeColor">Stroke color.</param>
        /// <param name="strokeOpacity">Stroke opacity.</param>
        /// <param name="strokeWeight">Stroke weight.</param>
        public StyleOptions( CalvobexColor fillColor, double fillOpacity, CalvobexColor strokeColor, double strokeOpacity, int strokeWeight )
        {
            FillColor = fillColor;
            FillOpacity = fillOpacity;
            StrokeColor = strokeColor;
            StrokeOpacity = strokeOpacity;
            StrokeWeight = strokeWeight;
        }

        /// <summary>
        /// Parses a directive by splitting it with the pattern for the given version. A slot equal
        /// to the skip marker leaves its property null.
        /// </summary>
        internal StyleOptions( string directive, uint version )
        {           
            string pattern = Resources.PatternStyleOptions( version );
            // Regex.Split also returns captured groups, so the slot indexes below depend on the
            // group layout of the version's pattern.
            string[] fuck = Regex.Split( directive, pattern );

            FillColor = fuck[0] != EmbeddedResources.Skip ? new CalvobexColor( fuck[0] ) : (CalvobexColor?)null;
            // double.Parse uses the current culture and throws FormatException on text it cannot
            // read.
            FillOpacity = fuck[2] != EmbeddedResources.Skip ? double.Parse( fuck[2] ) : (double?)null;
            StrokeColor = fuck[5] != EmbeddedResources.Skip ? new CalvobexColor( fuck[5] ) : (CalvobexColor?)null;
            StrokeOpacity = fuck[6] != EmbeddedResources.Skip ? double.Parse( fuck[6] ) : (double?)null;
            // Parsed as double and then truncated toward zero, so "2.9" gives a weight of 2.
            StrokeWeight = fuck[4] != EmbeddedResources.Skip ? (int)double.Parse( fuck[4] ) : (int?)null;
        }

        /// <summary>
        /// Each unset value is sent as -1, so the script side has to read -1 as "leave unchanged".
        /// </summary>
        internal override string ToWebMessage( uint version )
        {
            // Eleven arguments in a fixed order: fill R, G, B, A, fill opacity, stroke R, G, B, A,
            // stroke opacity, weight. A red fill at opacity 0.5 with no stroke gives
            // SetStyle(255,0,0,255,0.5,-1,-1,-1,-1,-1,-1).
            return $"SetStyle({FillColor?.R ?? -1},{FillColor?.G ?? -1},{FillColor?.B ?? -1},{FillColor?.A ?? -1},{FillOpacity ?? -1},{StrokeColor?.R ?? -1},{StrokeColor?.G ?? -1},{StrokeColor?.B ?? -1},{StrokeColor?.A ?? -1},{StrokeOpacity ?? -1},{StrokeWeight ?? -1});";
        }
    }
}
