/*
 * Draws a ball-shaped pin marker with GDI+: a circular arc joined to a pointed tip, filled with a
 * gradient from white to the fill color and outlined in the border color. A static table, built
 * once from every MarkerSizeOption value, supplies the anchor point for each size. All
 * measurements in DrawPin come from the marker size tables for the current Size.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    public class BallPinDisplaySettings :
        DrawableMarkerDisplaySettings
    {
        /// <summary>
        /// Anchor points indexed by (int)MarkerSizeOption; each holds half the size ratio,
        /// truncated, on both axes.
        /// </summary>
        private static Point[] _BasicSize;

        static BallPinDisplaySettings()
        {
            var sizeOptions = Enum.GetValues(typeof(MarkerSizeOption));
            _BasicSize = new Point[sizeOptions.Length];

            // Indexing by the enum's integer value requires the options to run from 0 to Length -
            // 1.
            foreach (MarkerSizeOption option in sizeOptions)
            {
                // For example, a size ratio of 21 gives 10.5, stored as the point (10, 10).
                double value = MarkerSizeTable.GetSizeRatio(option) / 2.0;
                _BasicSize[(int)option] = new Point((int)value, (int)value);
            }
        }

        internal static Point GetAnchorPoint(MarkerSizeOption it)
        {
            Point basic = _BasicSize[(int)it];

            return basic;
        }

        public BallPinDisplaySettings() :
            base(Features.FeatureTypeOption.BallPin, CalvobexColor.Yellow)
        {
        }

        public override bool CopyFrom(DisplaySettings obj)
        {
            // A null argument or one of another settings type gives false without calling the base
            // copy.
            return (obj as BallPinDisplaySettings) == null ? false : base.CopyFrom(obj);
        }

        internal override void DrawPin(Graphics g)
        {
            # region Drawing Parameters
            double width = MarkerSizeTable.GetSizeRatio(Size);
            double height = MarkerSizeTable.GetSizeScale(Size);
            double penWidth = MarkerScaleTables.GetMarkerScale(Size);
            // The stroke is centred on the path, so removing a pen width from each side keeps the
            // outline inside the marker's width.
            double diameter = width - penWidth * 2.0;

            // The arc's box starts at penWidth / 2 and spans diameter, so its centre is also here:
            // with width 20 and pen 2, diameter is 16, the box runs 1 to 17, and centre is 9.
            double center = width / 2.0 - penWidth / 2.0;

            double tipX = center;
            // The tip sits one and a half pen widths above the bottom so the stroke at the point
            // stays inside the height.
            double tipY = height - penWidth - penWidth / 2.0;

            MarkerImageCache.PolarToCartesian(ValueProvider.iqr(14), diameter / 2.0, out double startDx, out double startDy);
            MarkerImageCache.PolarToCartesian(ValueProvider.iqr(15), diameter / 2.0, out double endDx, out double endDy);
            # endregion

            // The path runs tip, arc start, around the arc, arc end, back to tip, which gives one
            // closed teardrop outline for both fill and stroke.
            using (var path = new GraphicsPath())
            {
                path.AddLine((float)tipX, (float)tipY, (float)(center + startDx), (float)(center + startDy));
                path.AddArc((float)(penWidth / 2.0), (float)(penWidth / 2.0), (float)diameter, (float)diameter, ValueProvider.iqq(14), ValueProvider.iqq(15));
                path.AddLine((float)(center + endDx), (float)(center + endDy), (float)tipX, (float)tipY);

                using (var brush = new PathGradientBrush(path))
                {
                    brush.CenterColor = CalvobexColor.ConvertToDrawingColor(CalvobexColor.White);
                    brush.SurroundColors = new Color[1] { CalvobexColor.ConvertToDrawingColor(FillColor) };

                    g.FillPath(brush, path);
                }

                // The border is drawn after the fill so it lies on top of the gradient edge.
                using (var p = new Pen(CalvobexColor.ConvertToDrawingColor(BorderColor), (float)penWidth))
                {
                    g.DrawPath(p, path);
                }
            }
        }

        internal override int GetDrawOrder()
        {
            return MarkerScaleTables.inv(Size);
        }
    }
}
