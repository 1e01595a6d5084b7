/*
 * Draws a pin-shaped marker and supplies per-size pixel offsets and draw order for it. Draw builds
 * one closed outline from the tip up to a circle, around an arc of that circle and back to the
 * tip. It fills the outline with a gradient from white to FillColor and strokes it with
 * BorderColor. Every dimension is read from MarkerSizeTable and MarkerSizeLookup for the current
 * Size, so both tables must have an entry for each MarkerSizeOption.
 */
using Calvobex.GoogleMap.Features;
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    public class FoamPinDisplaySettings : DrawableMarkerDisplaySettings
    {
        #region Static Fields
        /// <summary>
        /// One entry per MarkerSizeOption, each holding half the size ratio in both X and Y; filled
        /// once by the static constructor.
        /// </summary>
        private static readonly Point[] SIZE_DICTIONARY;
        #endregion



        #region Static Constructors
        /// <summary>
        /// <see cref="FoamPinDisplaySettings"/>のインスタンスを初期化します。
        /// </summary>
        static FoamPinDisplaySettings()
        {
            var codes = Enum.GetValues(typeof(MarkerSizeOption));
            SIZE_DICTIONARY = new Point[codes.Length];

            // Indexing by (int)code relies on MarkerSizeOption values running from 0 to
            // codes.Length - 1; a gap or a negative value would throw IndexOutOfRangeException.
            foreach (MarkerSizeOption code in codes)
            {
                double r = MarkerSizeTable.GetSizeRatio(code) / 2;
                // The int casts truncate, so a ratio of 25 gives r = 12.5 and Point(12, 12).
                SIZE_DICTIONARY[(int)code] = new Point((int)r, (int)r);
            }
        }
        #endregion



        #region Internal Static Methods        
        internal static Point GetPixelSize(MarkerSizeOption option)
            => SIZE_DICTIONARY[(int)option];
        #endregion



        #region Constructors
        /// <summary>
        /// <see cref="FoamPinDisplaySettings"/> クラスの新しいインスタンスを初期化します。
        /// </summary>
        public FoamPinDisplaySettings() : base(FeatureTypeOption.Marker, CalvobexColor.Red)
        {            
        }
        #endregion



        #region Internal Methods
        internal override void Draw(Graphics graphics)
        {
            double size = MarkerSizeTable.GetSizeRatio(Size);
            double height = MarkerSizeTable.GetSizeScale(Size);
            double borderWidth = MarkerSizeLookup.GetBorderWidth(Size);
            // The circle is shrunk by the border on both sides so the centred pen stroke stays
            // near the marker bounds: size 20 with border 2 gives diameter 16.
            var diameter = size - borderWidth * 2;
            // Both offsets use radius diameter / 2 and are added to the circle centre below,
            // placing the path's joins on the arc's circle.
            MarkerImageCache.PolarToCartesian(ValueProvider.iqr(16), diameter / 2, out var markerCoordinateX, out var markerCoordinateY);
            MarkerImageCache.PolarToCartesian(ValueProvider.iqr(17), diameter / 2, out var returnCoordinateX, out var returnCoordinateY);
            // The tip's X equals the circle centre: the arc box starts at borderWidth / 2 and is
            // diameter wide, so for size 20 and border 2 the centre is 1 + 8 = 9 = 10 - 1.
            var x = size / 2 - borderWidth / 2;
            // The tip sits one and a half border widths above the scaled height, e.g. height - 3
            // for border 2.
            var g = height - borderWidth - borderWidth / 2;

            using (var path = new GraphicsPath())
            {
                path.AddLine((float)x, (float)g, (float)((size / 2 - borderWidth / 2) + markerCoordinateX), (float)((size / 2 - borderWidth / 2) + markerCoordinateY));
                // GraphicsPath joins the previous line's end to the arc start with a straight
                // segment, and the next line starts at the arc's end, so the three pieces form one
                // figure.
                path.AddArc((float)(borderWidth / 2), (float)(borderWidth / 2), (float)diameter, (float)diameter, ValueProvider.iqq(14), ValueProvider.iqq(15));
                // Ending at the tip (x, g) closes the figure, so FillPath and DrawPath see a
                // single outline.
                path.AddLine((float)((size / 2 - borderWidth / 2) + returnCoordinateX), (float)((size / 2 - borderWidth / 2) + returnCoordinateY), (float)x, (float)g);

                using (var brush = new PathGradientBrush(path))
                {
                    brush.CenterColor = CalvobexColor.ConvertToDrawingColor(CalvobexColor.White);
                    // A single surround colour applies to every boundary point, giving a radial
                    // blend from white at the path centre to FillColor at the edge.
                    brush.SurroundColors = new Color[] { CalvobexColor.ConvertToDrawingColor(FillColor) };
                    graphics.FillPath(brush, path);
                }
                using (var pen = new Pen(CalvobexColor.ConvertToDrawingColor(BorderColor), (float)borderWidth))
                {
                    graphics.DrawPath(pen, path);
                }
            }
        }

        internal override int GetDrawOrder()
        {
            // MarkerSizeLookup stores the order as a double and truncates it to int.
            var order = MarkerSizeLookup.GetDrawOrder(Size);

            return order;
        }
        #endregion
    }
}
