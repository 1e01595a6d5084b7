/*
 * Holds fill and stroke styling settings; by default both colors are black at 0.2 opacity and the
 * stroke weight is 1.
 */
using Calvobex.GoogleMap.DisplaySettings;

namespace Calvobex.GoogleMap.DataLayers
{
    public class StyleOptions
    {
        public CalvobexColor FillColor { get; set; } = CalvobexColor.Black;
        public double FillOpacity { get; set; } = 0.2;
        public CalvobexColor StrokeColor { get; set; } = CalvobexColor.Black;
        public double StrokeOpacity { get; set; } = 0.2;
        public int StrokeWeight { get; set; } = 1;
    }
}
