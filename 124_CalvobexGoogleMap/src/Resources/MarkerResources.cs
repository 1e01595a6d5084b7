/*
 * Provides the shared pieces for marker images: the kinds of drawing, cache file names, lookup of
 * embedded resources, colour conversion and text drawing. UseSynchronized is where a drawing
 * function runs. The function gets a fresh GraphicsPath, the settings and the text, and its bitmap
 * is saved as PNG, all under one static lock. DrawText places a marker's text in a box by its
 * position code. DrawMarker paints an icon file and uses DrawText on top of it.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using Calvobex.GoogleMap.CalvobexData;
using Calvobex.GoogleMap.DisplaySettings.Markers;

namespace Calvobex.GoogleMap.Resources
{
    /// <summary>The kinds of marker image that PointIconDrawingUtility draws.</summary>
    public enum EDrawType
    {
        Point,
        Bubble,
        Fill,
        Ball,
        Icon
    }

    public static class CommonConst
    {
        /// <summary>Longer side of a preview image in pixels.</summary>
        public const double PreviewDefaultSize = 64;

        /// <summary>Cache file name of a marker image: kind, text and settings hash.</summary>
        public static string GetMarkerFileName(EDrawType drawType, string text, int hash)
        {
            // Characters invalid in file names become '_'. For example, Point, "a/b" and hash 255
            // give "Point_a_b_000000FF.png"; null text gives "Point__000000FF.png".
            var safeText = new string((text ?? "").Select(c => Path.GetInvalidFileNameChars().Contains(c) ? '_' : c).ToArray());
            return $"{drawType}_{safeText}_{hash:X8}.png";
        }
    }

    /// <summary>Reads the embedded resources of an assembly by name (the name's end is enough).</summary>
    public sealed class ResourcesReader : IDisposable
    {
        private readonly Assembly assembly;

        public ResourcesReader(Assembly assembly)
        {
            this.assembly = assembly;
        }

        public Stream GetStreamByName(string name)
        {
            // Takes the first manifest name equal to the name or ending in "." plus the name, so
            // "pin.png" matches "X.Images.pin.png"; returns null when none matches.
            var fullName = assembly.GetManifestResourceNames().FirstOrDefault(n => n == name || n.EndsWith("." + name, StringComparison.Ordinal));
            return fullName == null ? null : assembly.GetManifestResourceStream(fullName);
        }

        /// <summary>
        /// The reader holds nothing to release; each stream returned by GetStreamByName is the
        /// caller's to dispose.
        /// </summary>
        public void Dispose()
        {
        }
    }

    public static class ImageDrawer
    {
        /// <summary>
        /// Static, so all drawing and saving through UseSynchronized runs one at a time across
        /// every caller and thread.
        /// </summary>
        private static readonly object Locker = new object();

        /// <summary>
        /// Lets draw make the image on a fresh path and saves it as the PNG file tempFile, one
        /// drawing at a time. False when draw gave no image.
        /// </summary>
        public static bool UseSynchronized<T>(Func<GraphicsPath, T, string, Bitmap> draw, T settings, string tempFile, string text)
        {
            lock (Locker)
            {
                using (var gp = new GraphicsPath())
                using (var image = draw(gp, settings, text))
                {
                    // A null image writes no file; the using statement accepts null without error.
                    if (image == null) return false;
                    image.Save(tempFile, ImageFormat.Png);
                    return true;
                }
            }
        }

        /// <summary>
        /// Copies the four channels one to one, with no colour-space conversion.
        /// </summary>
        public static Color ToDrawingColor(this CalvobexColor color)
        {
            return Color.FromArgb(color.A, color.R, color.G, color.B);
        }

        public static CalvobexColor ToCalvobexColor(this Color color)
        {
            return new CalvobexColor(color.A, color.R, color.G, color.B);
        }

        /// <summary>Draws the image at iconPath with the text at the given position.</summary>
        public static Bitmap DrawMarker(this GraphicsPath gp, string iconPath, string text, EMarkerTextPosition position, string fontFamily, int fontSize, ECalvobexFontStyle fontStyle, Color textColor)
        {
            // The icon is disposed once it has been copied; the new bitmap, the size of the icon,
            // belongs to the caller.
            using (var icon = Image.FromFile(iconPath))
            {
                var bitmap = new Bitmap(icon.Width, icon.Height);
                using (var graphics = Graphics.FromImage(bitmap))
                {
                    graphics.DrawImage(icon, 0, 0, icon.Width, icon.Height);
                    DrawText(graphics, new RectangleF(0, 0, icon.Width, icon.Height), text, position, fontFamily, fontSize, fontStyle, textColor);
                }
                return bitmap;
            }
        }

        internal static void DrawText(Graphics graphics, RectangleF bounds, string text, EMarkerTextPosition position, string fontFamily, int fontSize, ECalvobexFontStyle fontStyle, Color textColor)
        {
            if (string.IsNullOrEmpty(text)) return;
            // RT and RB align right and CM centres, and everything else aligns left. LB and RB sit
            // at the bottom and CM in the middle, and everything else at the top. So RB gives
            // bottom-right.
            var format = new StringFormat
            {
                Alignment = position == EMarkerTextPosition.RT || position == EMarkerTextPosition.RB ? StringAlignment.Far : position == EMarkerTextPosition.CM ? StringAlignment.Center : StringAlignment.Near,
                LineAlignment = position == EMarkerTextPosition.LB || position == EMarkerTextPosition.RB ? StringAlignment.Far : position == EMarkerTextPosition.CM ? StringAlignment.Center : StringAlignment.Near
            };
            // The size is in pixels, and the style is cast by numeric value to FontStyle.
            using (var font = new Font(fontFamily, fontSize, (FontStyle)fontStyle, GraphicsUnit.Pixel))
            using (var brush = new SolidBrush(textColor))
            {
                graphics.DrawString(text, font, brush, bounds, format);
            }
        }
    }
}
