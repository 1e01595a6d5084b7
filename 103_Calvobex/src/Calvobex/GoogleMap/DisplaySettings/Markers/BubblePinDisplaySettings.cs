/*
 * Draws a bubble-shaped pin marker with GDI+ and holds the settings that shape it. Sizes for the
 * chosen MarkerSizeOption come from MarkerSizeTable and PinScaleTables. Draw builds a closed
 * outline from a tip point and an arc, fills it with a white-centered gradient, strokes its border
 * and then paints a circle on top. CopyFrom, GetHashCode and DescribeSettings each extend the base
 * behavior with CircleFillColor.
 */
namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    using System;
    using System.Diagnostics;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Text;
    using Calvobex.GoogleMap.DisplaySettings;
    using Calvobex.GoogleMap.Features;

    public class BubblePinDisplaySettings : DrawableMarkerDisplaySettings
    {
        /// <summary>
        /// One icon anchor per size option, indexed by the option's integer value and filled once
        /// by the static constructor.
        /// </summary>
        private static readonly Point[] markerOffSets;

        static BubblePinDisplaySettings()
        {
            Array values = Enum.GetValues(typeof(MarkerSizeOption));
            // The array length is the number of enum members, so indexing by (int)marker assumes
            // the members run 0..n-1 without gaps; otherwise the store throws
            // IndexOutOfRangeException.
            markerOffSets = new Point[values.Length];
            foreach (var i in values)
            {
                MarkerSizeOption marker = (MarkerSizeOption)i;
                double result = MarkerSizeTable.GetSizeRatio(marker) / 2.0;
                // The anchor is half the size ratio on both axes, truncated by the int cast: a
                // ratio of 21 gives 10.5 and so Point(10, 10).
                markerOffSets[(int)marker] = new Point((int)result, (int)result);
            }
        }

        internal static Point GetIconAnchor(MarkerSizeOption sizeOption)
        {
            return BubblePinDisplaySettings.markerOffSets[(int)sizeOption];
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private CalvobexColor _circleFillColor;

        /// <summary>
        /// The base receives FeatureTypeOption.Unknown and Purple; the inner circle defaults to
        /// LightGray.
        /// </summary>
        public BubblePinDisplaySettings() : base(FeatureTypeOption.Unknown, CalvobexColor.Purple)
        {
            this.CircleFillColor = CalvobexColor.LightGray;
        }

        internal override void Draw(Graphics graphics)
        {
            double size = MarkerSizeTable.GetSizeRatio(this.Size);
            double height = MarkerSizeTable.GetSizeScale(this.Size);
            // The pin table's opacity column is used here as the stroke width of the border.
            double borderWidth = PinScaleTables.GetPinOpacity(this.Size);
            double circleRadius = PinScaleTables.GetPinScale(this.Size);
            // The arc is inset by the border on both sides so the stroke stays inside the size
            // box; with size 20 and border 2, arcSize is 16, tipX and center are 9, and a height
            // of 34 puts tipY at 31.
            double arcSize = size - (borderWidth * 2.0);
            double tipX = (size / 2.0) - (borderWidth / 2.0);
            double tipY = (height - borderWidth) - (borderWidth / 2.0);
            double center = (size / 2.0) - (borderWidth / 2.0);
            // These are offsets from center at radius arcSize / 2, used to join the two straight
            // edges to the ends of the arc.
            MarkerImageCache.PolarToCartesian((double)180.0, arcSize / 2.0, out double arcStartX, out double arcStartY);
            MarkerImageCache.PolarToCartesian((double)2.0, arcSize / 2.0, out double arcEndX, out double arcEndY);

            using (GraphicsPath path = new GraphicsPath())
            {
                path.AddLine((float)tipX, (float)tipY, (float)(center + arcStartX), (float)(center + arcStartY));
                // The bounding box starts at borderWidth / 2, so with the numbers above it spans 1
                // to 17 and its middle is center, 9.
                path.AddArc((float)(borderWidth / 2.0), (float)(borderWidth / 2.0), (float)arcSize, (float)arcSize, -90, 90);
                path.AddLine((float)(center + arcEndX), (float)(center + arcEndY), (float)tipX, (float)tipY);

                // Fill the area within the curve with the primary color and a fade effect
                using (PathGradientBrush brush = new PathGradientBrush(path))
                {
                    // The brush blends from CenterColor at the path's center point out to
                    // SurroundColors at the outline; a single surround color applies to the whole
                    // boundary.
                    brush.CenterColor = CalvobexColor.ConvertToDrawingColor(CalvobexColor.White);
                    brush.SurroundColors = new Color[] { CalvobexColor.ConvertToDrawingColor(this.FillColor) };
                    graphics.FillPath(brush, path);
                }

                // Border
                using (Pen pen = new Pen(CalvobexColor.ConvertToDrawingColor(this.BorderColor), (float)borderWidth))
                {
                    // The border is stroked after the fill so it lies on top of the gradient.
                    graphics.DrawPath(pen, path);
                }
            }

            // Circle
            using (SolidBrush solidBrush = new SolidBrush(CalvobexColor.ConvertToDrawingColor(this.CircleFillColor)))
            {
                // The circle is drawn last so it covers the gradient; it is centered on (center,
                // center) with radius GetPinScale.
                graphics.FillEllipse(solidBrush, (float)(center - circleRadius), (float)(center - circleRadius), (float)(circleRadius * 2.0), (float)(circleRadius * 2.0));
            }
        }

        public CalvobexColor CircleFillColor
        {
            get => _circleFillColor;
            set => _circleFillColor = value;
        }

        public override bool CopyFrom(DisplaySettings obj)
        {
            // The as cast yields null for any other settings type, and the method then returns
            // false with nothing copied.
            var newslideShowColor = obj as BubblePinDisplaySettings;

            if (newslideShowColor == null)
            {
                return false;
            }

            // Base fields are copied first; if the base refuses, CircleFillColor is left
            // unchanged.
            if (!base.CopyFrom(obj))
            {
                return false;
            }

            this.CircleFillColor = newslideShowColor.CircleFillColor;

            return true;
        }

        public override int GetHashCode()
        {
            // XOR folds the circle color into the base hash, so settings that differ only in that
            // color usually hash differently.
            return base.GetHashCode() ^ this.CircleFillColor.GetHashCode();
        }

        internal override string DescribeSettings()
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(base.DescribeSettings());
            // The output continues the base description with one more assignment, the circle color
            // rendered as a code statement.
            builder.Append(@".CircleFillColor = ");
            builder.Append(this.CircleFillColor.BuildCodeStatementString());
            return builder.ToString();
        }
    }
}
