using System.Drawing;
using System.Drawing.Drawing2D;
using Calvobex.GoogleMap.Resources;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    public static partial class PointIconDrawingUtility
    {
        /// <summary>
        /// Draws a pin of the settings' size: the outer shape (round head, tip at the bottom centre)
        /// in the fill and border colours, the inner circle of a bubble pin, and the text inside
        /// bounds (left, top, right, bottom of the text box in a 24-unit wide head) scaled to the size. outerKey/innerKey name the shape ("BM.36"); the pin is drawn
        /// as a plain shape. unitSize is the size of the shapes' drawing in its own units.
        /// </summary>
        private static Bitmap DrawInternal(GraphicsPath gp, string outerKey, string innerKey, Point anchor, Rectangle bounds,
            DrawableMarkerDisplaySettings settings, string text, double unitSize)
        {
            var size = settings.Size == EMarkerSize.Square ? 28 : (int)settings.Size;
            var width = size * 3 / 4;
            var scale = width / 24f;
            var bitmap = new Bitmap(width + 2, size + 2);
            using (var graphics = Graphics.FromImage(bitmap))
            {
                graphics.SmoothingMode = SmoothingMode.AntiAlias;
                gp.AddArc(1, 1, width, width, 150, 240);
                gp.AddLine(width / 2f + 1, size, width / 2f + 1, size);
                gp.CloseFigure();
                using (var fill = new SolidBrush(ToDrawingColor(settings.FillColor)))
                using (var border = new Pen(ToDrawingColor(settings.BorderColor), 1))
                {
                    graphics.FillPath(fill, gp);
                    graphics.DrawPath(border, gp);
                }
                if (!string.IsNullOrEmpty(innerKey) && settings is BubblePinDisplaySettings bubble)
                {
                    using (var circle = new SolidBrush(ToDrawingColor(bubble.CircleFillColor)))
                        graphics.FillEllipse(circle, width / 4f + 1, width / 4f + 1, width / 2f, width / 2f);
                }
                graphics.ScaleTransform(scale, scale);
                if (settings is BubblePinDisplaySettings b) AdjustTextPosition(graphics, b);
                else if (settings is FoamPinDisplaySettings f) AdjustTextPosition(graphics, f);
                else if (settings is BallPinDisplaySettings l) AdjustTextPosition(graphics, l);
                ImageDrawer.DrawText(graphics, RectangleF.FromLTRB(bounds.X, bounds.Y, bounds.Width, bounds.Height), text, settings.TextPosition, settings.TextFontFamily, settings.TextFontSize,
                    settings.TextFontStyle, ToDrawingColor(settings.TextColor));
            }
            return bitmap;
        }
    }
}
