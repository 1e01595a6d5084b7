/*
 * Produces image files for map markers and caches them on disk. GetIconPath builds a file name
 * from the draw type, the label text and the settings' hash code. If that file already exists
 * under the root folder, it returns it at once. Otherwise it hands ImageDrawer.UseSynchronized a
 * drawing callback and a path in a shared temp folder, then copies the temp file into the root
 * folder. For pin markers the callback picks shape resource keys, an anchor from the per-size
 * coordinate tables and a text rectangle before calling DrawInternal; GetEmr returns a named
 * embedded resource as bytes.
 */
using System;
using System.Drawing;
using System.IO;
using System.Resources;
using Calvobex.GoogleMap.CalvobexData;
using Calvobex.GoogleMap.Resources;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    public static partial class PointIconDrawingUtility
    {
        private static readonly string TempFolderName = "calvobex_temp";
        /// <summary>
        /// Resolved once when the class is initialised, under the directory returned by
        /// Path.GetTempPath. Both GetIconPath overloads share it.
        /// </summary>
        internal static readonly string TempFolderPath = Path.Combine(Path.GetTempPath(), TempFolderName);
        private static readonly object MarkerImageDictLocker = new object();
        private static readonly Random ThreadSafeRandom = new Random();

        #region Utility Functions

        private static Color ToDrawingColor(CalvobexColor calvobexColor)
        {
            return calvobexColor.ToDrawingColor();
        }

        private static CalvobexColor ToCalvobexColor(Color drawingColor)
        {
            return drawingColor.ToCalvobexColor();
        }

        /// <summary>
        /// Fits a width and height into a square of CommonConst.PreviewDefaultSize while keeping
        /// the aspect ratio. 200 × 100 gives ratio 2, so the width becomes the full size and the
        /// height half of it; 100 × 200 gives ratio 0.5 and the reverse. A zero height makes the
        /// ratio infinite and the height 0, and zero for both gives a NaN height.
        /// </summary>
        private static void GetResizedSize(double originWidth, double originHeight, out double calWidth, out double calHeight)
        {
            var ratio = originWidth / originHeight;
            if (originWidth >= originHeight)
            {
                calWidth = CommonConst.PreviewDefaultSize;
                calHeight = CommonConst.PreviewDefaultSize / ratio;
            }
            else
            {
                calWidth = CommonConst.PreviewDefaultSize * ratio;
                calHeight = CommonConst.PreviewDefaultSize;
            }
        }

        #endregion

        #region Marker Drawing Methods

        /// <summary>
        /// Shifts the drawing origin by one unit toward the corner named by TextPosition: left or
        /// right on X, top or bottom on Y. CM and any value without a case leave the transform as
        /// it is. The shift stays on the Graphics object for every later draw until the caller
        /// resets it.
        /// </summary>
        private static void AdjustTextPosition(Graphics graphics, BubblePinDisplaySettings markerDisplaySettings)
        {
            switch (markerDisplaySettings.TextPosition)
            {
                case EMarkerTextPosition.LT:
                    graphics.TranslateTransform(-1, -1);
                    break;
                case EMarkerTextPosition.RT:
                    graphics.TranslateTransform(1, -1);
                    break;
                case EMarkerTextPosition.LB:
                    graphics.TranslateTransform(-1, 1);
                    break;
                case EMarkerTextPosition.CM:
                    break;
                case EMarkerTextPosition.RB:
                    graphics.TranslateTransform(1, 1);
                    break;
            }
        }

        /// <summary>
        /// Same one-unit corner shift as the bubble pin overload; the compiler picks the overload
        /// from the settings type.
        /// </summary>
        private static void AdjustTextPosition(Graphics graphics, FoamPinDisplaySettings markerDisplaySettings)
        {
            switch (markerDisplaySettings.TextPosition)
            {
                case EMarkerTextPosition.LT:
                    graphics.TranslateTransform(-1, -1);
                    break;
                case EMarkerTextPosition.RT:
                    graphics.TranslateTransform(1, -1);
                    break;
                case EMarkerTextPosition.LB:
                    graphics.TranslateTransform(-1, 1);
                    break;
                case EMarkerTextPosition.CM:
                    break;
                case EMarkerTextPosition.RB:
                    graphics.TranslateTransform(1, 1);
                    break;
            }
        }

        /// <summary>
        /// Ball pin variant of the same corner shift; the three overloads differ only in parameter
        /// type.
        /// </summary>
        private static void AdjustTextPosition(Graphics graphics, BallPinDisplaySettings markerDisplaySettings)
        {
            switch (markerDisplaySettings.TextPosition)
            {
                case EMarkerTextPosition.LT:
                    graphics.TranslateTransform(-1, -1);
                    break;
                case EMarkerTextPosition.RT:
                    graphics.TranslateTransform(1, -1);
                    break;
                case EMarkerTextPosition.LB:
                    graphics.TranslateTransform(-1, 1);
                    break;
                case EMarkerTextPosition.CM:
                    break;
                case EMarkerTextPosition.RB:
                    graphics.TranslateTransform(1, 1);
                    break;
            }
        }

        #endregion


        /// <summary>
        /// Returns the path of the cached image for a bubble, foam or ball pin with the given
        /// label, drawing it first if the root folder lacks it. Any other
        /// DrawableMarkerDisplaySettings subtype throws before anything touches the disk.
        /// </summary>
        public static string GetIconPath(DrawableMarkerDisplaySettings displaySettings, string rootFolder, string text)
        {
            // Point is only a starting value: each branch below either replaces it or throws.
            var drawType = EDrawType.Point;

            if (displaySettings is BubblePinDisplaySettings)
            {
                drawType = EDrawType.Bubble;
            }
            else if (displaySettings is FoamPinDisplaySettings)
            {
                drawType = EDrawType.Fill;
            }
            else if (displaySettings is BallPinDisplaySettings)
            {
                drawType = EDrawType.Ball;
            }
            else
            {
                throw new Exception("Unsupported DisplaySetting object!!");
            }
            if (Directory.Exists(rootFolder) == false)
                Directory.CreateDirectory(rootFolder);

            // The file name depends on GetHashCode, so every field that feeds the settings' hash
            // yields a separate cached file. Settings with equal hashes reuse the same file.
            var markerFullName = Path.Combine(rootFolder, CommonConst.GetMarkerFileName(drawType, text, displaySettings.GetHashCode()));

            // A cache hit returns here without drawing anything.
            if (File.Exists(markerFullName)) return markerFullName;

            if (Directory.Exists(TempFolderPath) == false)
                Directory.CreateDirectory(TempFolderPath);

            // The temp file gets the same name as the target, so the later copy only changes the
            // folder.
            var tempFullName = Path.Combine(TempFolderPath, CommonConst.GetMarkerFileName(drawType, text, displaySettings.GetHashCode()));
            var canDispose = ImageDrawer.UseSynchronized<DrawableMarkerDisplaySettings>((gp, settings, convertText) =>
            {
                string outerPathKey = "", innerPathkey = "";
                var anchor = new Point(0, 0);
                var bounds = new Rectangle();

                if (settings is BubblePinDisplaySettings)
                {
                    var bubbleDisplaySettings = (BubblePinDisplaySettings)settings;

                    // Shape keys are the prefix plus the size's integer value, padded to two
                    // digits by the D2 format. A size whose value is 5 would map to BM.05 and
                    // BI.05.
                    outerPathKey = $"BM.{((int)bubbleDisplaySettings.Size).ToString("D2")}";
                    innerPathkey = $"BI.{((int)bubbleDisplaySettings.Size).ToString("D2")}";
                    anchor = new Point(
                        BubblePinMapSvgCoordinate.GetAnchorOriginX(bubbleDisplaySettings.Size),
                        BubblePinMapSvgCoordinate.GetAnchorOriginY(bubbleDisplaySettings.Size));

                    // The text rectangle is (8, 6, 20, 15) for centred text and (0, 0, 24, 20) for
                    // every other position.
                    bounds = new Rectangle(
                        bubbleDisplaySettings.TextPosition == EMarkerTextPosition.CM ? 8 : 0,
                        bubbleDisplaySettings.TextPosition == EMarkerTextPosition.CM ? 6 : 0,
                        bubbleDisplaySettings.TextPosition == EMarkerTextPosition.CM ? 20 : 24,
                        bubbleDisplaySettings.TextPosition == EMarkerTextPosition.CM ? 15 : 20);
                }
                else if (settings is FoamPinDisplaySettings)
                {
                    var fillDisplaySettings = (FoamPinDisplaySettings)settings;
                    outerPathKey = $"FM.{((int)fillDisplaySettings.Size).ToString("D2")}";
                    innerPathkey = $"FI.{((int)fillDisplaySettings.Size).ToString("D2")}";
                    // The foam pin anchor is read from BubblePinMapSvgCoordinate, so it follows
                    // that class's tables for each size.
                    anchor = new Point(
                        BubblePinMapSvgCoordinate.GetAnchorOriginX(fillDisplaySettings.Size),
                        BubblePinMapSvgCoordinate.GetAnchorOriginY(fillDisplaySettings.Size));

                    bounds = new Rectangle(
                        fillDisplaySettings.TextPosition == EMarkerTextPosition.CM ? 8 : 0,
                        fillDisplaySettings.TextPosition == EMarkerTextPosition.CM ? 6 : 0,
                        fillDisplaySettings.TextPosition == EMarkerTextPosition.CM ? 20 : 24,
                        fillDisplaySettings.TextPosition == EMarkerTextPosition.CM ? 15 : 20);
                }
                else if (settings is BallPinDisplaySettings)
                {
                    var ballDisplaySettings = (BallPinDisplaySettings)settings;

                    // Ball pins set only the outer key; the inner key stays the empty string it
                    // was initialised to.
                    outerPathKey = $"BLM.{((int)ballDisplaySettings.Size).ToString("D2")}";
                    anchor = new Point(
                        BallPinMapSvgCoordinate.GetAnchorOriginX(ballDisplaySettings.Size),
                        BallPinMapSvgCoordinate.GetAnchorOriginY(ballDisplaySettings.Size));

                    bounds = new Rectangle(
                        ballDisplaySettings.TextPosition == EMarkerTextPosition.CM ? 8 : 0,
                        ballDisplaySettings.TextPosition == EMarkerTextPosition.CM ? 6 : 0,
                        ballDisplaySettings.TextPosition == EMarkerTextPosition.CM ? 20 : 24,
                        ballDisplaySettings.TextPosition == EMarkerTextPosition.CM ? 15 : 20);
                }
                // If none of the three branches matched, the keys are empty, the anchor is (0, 0)
                // and bounds is an empty rectangle.
                return DrawInternal(gp, outerPathKey, innerPathkey, anchor, bounds, settings, convertText, 58.66);
            },
            displaySettings,
            tempFullName,
            text);

            // File.Copy without an overwrite flag throws when the target exists, hence the second
            // existence check. Any exception from the copy is caught, and the root path is
            // returned whether or not the file is there.
            try
            {
                if (File.Exists(markerFullName) == false)
                    File.Copy(tempFullName, markerFullName);
            }
            catch { }

            return markerFullName;
        }

        /// <summary>
        /// Same cache-then-draw flow as the pin overload, using draw type Icon. The callback passes
        /// the image path, font and text colour to DrawMarker and always places the text at
        /// EMarkerTextPosition.CM.
        /// </summary>
        public static string GetIconPath(IconDisplaySettings displaySettings, string rootFolder, string text)
        {
            if (Directory.Exists(rootFolder) == false)
                Directory.CreateDirectory(rootFolder);

            var markerFullName = Path.Combine(rootFolder, CommonConst.GetMarkerFileName(EDrawType.Icon, text, displaySettings.GetHashCode()));
            if (File.Exists(markerFullName)) return markerFullName;

            if (Directory.Exists(TempFolderPath) == false)
                Directory.CreateDirectory(TempFolderPath);

            var tempFullName = Path.Combine(TempFolderPath, CommonConst.GetMarkerFileName(EDrawType.Icon, text, displaySettings.GetHashCode()));
            var canDispose = ImageDrawer.UseSynchronized<IconDisplaySettings>((gp, settings, convertText) =>
                gp.DrawMarker(settings.IconImagePath, convertText, EMarkerTextPosition.CM, settings.TextFontFamily, settings.TextFontSize, settings.TextFontStyle, settings.TextColor.ToDrawingColor()),
                displaySettings,
                tempFullName,
                text);

            try
            {
                if (File.Exists(markerFullName) == false)
                    File.Copy(tempFullName, markerFullName);
            }
            catch { }

            return markerFullName;
        }

        /// <summary>
        /// Reads the embedded resource named emrKey from this assembly and returns all its bytes.
        /// Length is read up front, so the stream must support it.
        /// </summary>
        public static byte[] GetEmr(string emrKey)
        {
            using (var markerResource = new ResourcesReader(typeof(PointIconDrawingUtility).Assembly))
            {
                var emrStream = markerResource.GetStreamByName(emrKey);
                using (var emrReader = new BinaryReader(emrStream))
                {
                    // The long Length is cast to int, which only holds for resources shorter than
                    // int.MaxValue bytes.
                    return emrReader.ReadBytes((int)emrStream.Length);
                }
            }
        }
    }
}
