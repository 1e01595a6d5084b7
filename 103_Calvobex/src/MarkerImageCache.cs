/*
 * Draws marker, icon and cluster-symbol images with System.Drawing and saves each one as a PNG in
 * a per-map folder under the user's application data, so that each distinct look is drawn once and
 * then reused by its path. InitializeCacheFolder must run first to set that folder. Each Get…Path
 * method hashes a text description of its settings, plus any label text, into a file name. It
 * draws and saves the file only when it is absent, and returns the path, or an empty string on any
 * failure. One static lock serializes folder setup, image generation and clearing.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;

internal static class MarkerImageCache
{
    internal const String CacheFolderName = "Cache";
    internal const String PngExtension = ".png";
    /// <summary>
    /// Taken by every entry point except PolarToCartesian, so folder setup, file generation and
    /// deletion never overlap. A second caller asking for the same image waits, then finds the
    /// saved file and skips drawing.
    /// </summary>
    private static readonly Object _locker;
    /// <summary>
    /// Set before any directory is created, so a failed setup is not retried, and later calls
    /// return at once whatever ids they pass.
    /// </summary>
    private static Boolean _initialized;
    /// <summary>
    /// Folder that images are written to and cleared from. It stays empty until setup succeeds and
    /// is reset to empty if any setup step throws. With an empty value Path.Combine yields a bare
    /// file name, which resolves against the process's current directory.
    /// </summary>
    private static String _path;

    /// <summary>
    /// Runs once before the class is first used, so the lock exists and the state reads as not
    /// initialized before any caller can reach them.
    /// </summary>
    static MarkerImageCache()
    {
        _locker = new Object();
        _initialized = false;
        _path = String.Empty;
    }

    /// <summary>
    /// Builds ApplicationData\mapId\displayName\Cache one level at a time, creating each level that
    /// is absent. Only the first call does any work. Any error from building the path or creating a
    /// directory is swallowed and leaves _path empty.
    /// </summary>
    internal static void InitializeCacheFolder(string mapId, string displayName)
    {
        lock (MarkerImageCache._locker)
        {
            if (_initialized)
            {
                return;
            }
            _initialized = true;
            try
            {
                _path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), mapId);
                if (!Directory.Exists(_path))
                {
                    Directory.CreateDirectory(_path);
                }
                _path = Path.Combine(_path, displayName);
                if (!Directory.Exists(_path))
                {
                    Directory.CreateDirectory(_path);
                }
                // _path is extended in place, so if this last level fails, the catch clears the
                // partial value instead of leaving a parent folder as the cache.
                _path = Path.Combine(_path, MarkerImageCache.CacheFolderName);
                if (!Directory.Exists(_path))
                {
                    Directory.CreateDirectory(_path);
                }
            }
            catch
            {
                _path = String.Empty;
            }
        }
    }

    /// <summary>
    /// Deletes only the files directly inside the folder and leaves subfolders and their contents.
    /// A file that cannot be deleted throws, which ends the loop and keeps the remaining files.
    /// </summary>
    private static void ClearCacheDirectory(String directoryPath)
    {
        var directory = new DirectoryInfo(directoryPath);
        var files = directory.GetFiles();
        for (Int32 i = 0; i < files.Length; ++i)
        {
            var file = files[i];
            file.Delete();
        }
    }

    /// <summary>
    /// Callers get no sign of failure. An empty or missing folder path makes the listing throw, and
    /// that exception, like a failed delete, is swallowed.
    /// </summary>
    internal static void ClearCache()
    {
        lock (MarkerImageCache._locker)
        {
            try
            {
                MarkerImageCache.ClearCacheDirectory(_path);
            }
            catch
            {
                // Don't do anything.
            }
        }
    }

    /// <summary>
    /// Converts degrees to radians, then applies x = r·cos and y = r·sin. For example, angle 90 and
    /// radius 10 give x of about 6e-16 rather than exactly 0, and y of 10. On a y-down surface such
    /// as a Graphics canvas, growing angles turn clockwise.
    /// </summary>
    internal static void PolarToCartesian(Double angle, Double radius, out Double x, out Double y)
    {
        var radians = angle / 180.0 * Math.PI;
        x = radius * Math.Cos(radians);
        y = radius * Math.Sin(radians);
    }

    /// <summary>
    /// Returns the cached PNG for a drawable marker with an optional label, drawing it on first
    /// request. It returns an empty string for null settings or for any failure while hashing,
    /// drawing or saving.
    /// </summary>
    internal static String GetDrawableMarkerPath(DrawableMarkerDisplaySettings displaySettings, String text)
    {
        if (displaySettings == null)
        {
            return String.Empty;
        }
        var filePath = String.Empty;
        lock (MarkerImageCache._locker)
        {
            try
            {
                Int32 hashCode;
                // Without text the key is the bare description, so an unlabeled marker and its
                // labeled forms get different file names.
                if (String.IsNullOrEmpty(text))
                {
                    hashCode = displaySettings.DescribeSettings().GetHashCode();
                }
                else
                {
                    hashCode = String.Concat(displaySettings.DescribeSettings(), "|", text).GetHashCode();
                }
                // ToString("G") gives plain decimal digits with a leading minus for negative
                // hashes, so a hash of -1234 becomes -1234.png.
                filePath = Path.Combine(_path, String.Concat(hashCode.ToString("G"), MarkerImageCache.PngExtension));
                // An existing file is returned without redrawing, so an image stays as first drawn
                // for the same description until ClearCache removes it.
                if (!File.Exists(filePath))
                {
                    var width = MarkerSizeTable.GetSizeRatio(displaySettings.Size);
                    var height = MarkerSizeTable.GetSizeScale(displaySettings.Size);
                    // Width comes from GetSizeRatio and height from GetSizeScale, each cast to
                    // Int32, which drops any fraction. A zero or negative result makes the Bitmap
                    // constructor throw, and the catch turns that into an empty path.
                    var prototypeImage = new Bitmap((Int32)width, (Int32)height);
                    try
                    {
                        prototypeImage.MakeTransparent();
                        var graphics = System.Drawing.Graphics.FromImage((Image)prototypeImage);
                        try
                        {
                            graphics.SmoothingMode = SmoothingMode.HighQuality;
                            // The marker is painted first on its own canvas. With a label, that
                            // canvas is copied onto a larger one; otherwise it is saved directly.
                            displaySettings.Draw(graphics);
                            if (!String.IsNullOrEmpty(text))
                            {
                                var font = new System.Drawing.Font(displaySettings.TextFontFamily, (float)displaySettings.TextFontSize, displaySettings.TextFontStyle);
                                try
                                {
                                    var brush = new SolidBrush(CalvobexColor.ConvertToDrawingColor(displaySettings.TextColor));
                                    try
                                    {
                                        // The marker's Graphics is used here only to measure the
                                        // label. The +2 leaves a one-pixel margin on each side of
                                        // the text band, which matches the y of 1 used when the
                                        // text sits above.
                                        var textSize = graphics.MeasureString(text, font);
                                        Int32 prototypeWidth = (Int32)textSize.Width + 2;
                                        Int32 prototypeHeight = (Int32)textSize.Height + 2;
                                        // The combined image is as wide as the wider of label and
                                        // marker, so neither is cut off horizontally.
                                        var textPrototypeWidth = prototypeWidth > prototypeImage.Width ? prototypeWidth : prototypeImage.Width;
                                        // Bottom overlays label and marker, both centred, on a
                                        // canvas as tall as the taller of the two.
                                        if (displaySettings.TextPosition == TextPosition.Bottom)
                                        {
                                            var textPrototypeHeight = prototypeHeight > prototypeImage.Height ? prototypeHeight : prototypeImage.Height;
                                            var textPrototypeImage = new Bitmap(textPrototypeWidth, textPrototypeHeight);
                                            try
                                            {
                                                textPrototypeImage.MakeTransparent();
                                                var textGraphics = System.Drawing.Graphics.FromImage((Image)textPrototypeImage);
                                                try
                                                {
                                                    textGraphics.SmoothingMode = SmoothingMode.HighQuality;
                                                    textGraphics.DrawImage(prototypeImage, textPrototypeWidth / 2 - prototypeImage.Width / 2, textPrototypeHeight / 2 - prototypeImage.Height / 2);
                                                    // Worked example: a 20×34 marker with text measured
                                                    // at 40.6×15.2 gives a 42×17 band and a 42×34
                                                    // canvas. The marker lands at (11, 0) and the text
                                                    // at (0, 9 − GetDrawOrder()). Integer halving rounds
                                                    // each centre down.
                                                    textGraphics.DrawString(text, font, brush, textPrototypeWidth / 2 - prototypeWidth / 2, textPrototypeHeight / 2 - prototypeHeight / 2 - displaySettings.GetDrawOrder());
                                                }
                                                finally
                                                {
                                                    if (textGraphics != null)
                                                    {
                                                        textGraphics.Dispose();
                                                    }
                                                }
                                                textPrototypeImage.Save(filePath, System.Drawing.Imaging.ImageFormat.Png);
                                            }
                                            finally
                                            {
                                                if (textPrototypeImage != null)
                                                {
                                                    textPrototypeImage.Dispose();
                                                }
                                            }
                                        }
                                        else
                                        {
                                            // Any other position stacks the label above the
                                            // marker: the heights add, and the marker sits flush
                                            // with the bottom edge.
                                            var textPrototypeHeight = prototypeHeight + prototypeImage.Height;
                                            var textPrototypeImage = new Bitmap(textPrototypeWidth, textPrototypeHeight);
                                            try
                                            {
                                                textPrototypeImage.MakeTransparent();
                                                var textGraphics = System.Drawing.Graphics.FromImage((Image)textPrototypeImage);
                                                try
                                                {
                                                    textGraphics.SmoothingMode = SmoothingMode.HighQuality;
                                                    textGraphics.DrawImage(prototypeImage, textPrototypeWidth / 2 - prototypeImage.Width / 2, textPrototypeHeight - prototypeImage.Height);
                                                    // With the same 20×34 marker and 42×17 band, the
                                                    // canvas is 42×51, the marker lands at (11, 17) and
                                                    // the text at (0, 1).
                                                    textGraphics.DrawString(text, font, brush, textPrototypeWidth / 2 - prototypeWidth / 2, 1);
                                                }
                                                finally
                                                {
                                                    if (textGraphics != null)
                                                    {
                                                        textGraphics.Dispose();
                                                    }
                                                }
                                                textPrototypeImage.Save(filePath, System.Drawing.Imaging.ImageFormat.Png);
                                            }
                                            finally
                                            {
                                                if (textPrototypeImage != null)
                                                {
                                                    textPrototypeImage.Dispose();
                                                }
                                            }
                                        }
                                    }
                                    finally
                                    {
                                        if (brush != null)
                                        {
                                            brush.Dispose();
                                        }
                                    }
                                }
                                finally
                                {
                                    if (font != null)
                                    {
                                        font.Dispose();
                                    }
                                }
                            }
                            else
                            {
                                // Without text the marker canvas itself is the cached image.
                                prototypeImage.Save(filePath, System.Drawing.Imaging.ImageFormat.Png);
                            }
                        }
                        finally
                        {
                            if (graphics != null)
                            {
                                graphics.Dispose();
                            }
                        }
                    }
                    finally
                    {
                        if (prototypeImage != null)
                        {
                            prototypeImage.Dispose();
                        }
                    }
                }
            }
            catch
            {
                // Any exception gives an empty path. The finally blocks have already disposed the
                // fonts, brushes, Graphics objects and bitmaps created up to that point.
                filePath = String.Empty;
            }
        }
        return filePath;
    }

    /// <summary>
    /// Uses the same keying and caching as GetDrawableMarkerPath, but starts from the image file
    /// named by IconImagePath instead of drawing. It places any label above the icon whatever text
    /// position is set.
    /// </summary>
    internal static String GetIconMarkerPath(IconDisplaySettings displaySettings, String text)
    {
        if (displaySettings == null)
        {
            return String.Empty;
        }
        var filePath = String.Empty;
        lock (MarkerImageCache._locker)
        {
            try
            {
                Int32 hashCode;
                if (String.IsNullOrEmpty(text))
                {
                    hashCode = displaySettings.BuildConfigString().GetHashCode();
                }
                else
                {
                    hashCode = String.Concat(displaySettings.BuildConfigString(), "|", text).GetHashCode();
                }
                filePath = Path.Combine(_path, String.Concat(hashCode.ToString("G"), MarkerImageCache.PngExtension));
                if (!File.Exists(filePath))
                {
                    // Image.FromFile keeps the source file open until the image is disposed. The
                    // cast throws for images that are not bitmaps, such as metafiles, and that
                    // case falls to the catch.
                    var prototypeImage = (Bitmap)Image.FromFile(displaySettings.IconImagePath);
                    try
                    {
                        // This Graphics is used only to measure the label. GDI+ will not create
                        // one for an indexed-colour image, so such icons fail here and return an
                        // empty path even without text.
                        var graphics = Graphics.FromImage(prototypeImage);
                        try
                        {
                            Int32 prototypeWidth = prototypeImage.Width;
                            Int32 prototypeHeight = prototypeImage.Height;
                            if (!String.IsNullOrEmpty(text))
                            {
                                var font = new Font(displaySettings.TextFontFamily, (Single)displaySettings.TextFontSize, displaySettings.TextFontStyle);
                                try
                                {
                                    var brush = new SolidBrush(CalvobexColor.ConvertToDrawingColor(displaySettings.TextColor));
                                    try
                                    {
                                        var textSize = graphics.MeasureString(text, font);
                                        // prototypeHeight is reused from here on as the height of
                                        // the text band, not the icon.
                                        prototypeHeight = (Int32)textSize.Height + 2;
                                        var width = (Int32)textSize.Width + 2;
                                        var shadowWidth = width > prototypeImage.Width ? width : prototypeImage.Width;
                                        var shadowHeight = prototypeHeight + prototypeImage.Height;
                                        var shadowImage = new Bitmap(shadowWidth, shadowHeight);
                                        try
                                        {
                                            shadowImage.MakeTransparent();
                                            var shadowGraphics = Graphics.FromImage(shadowImage);
                                            try
                                            {
                                                shadowGraphics.SmoothingMode = SmoothingMode.HighQuality;
                                                shadowGraphics.DrawImage(prototypeImage, shadowWidth / 2 - prototypeImage.Width / 2, shadowHeight - prototypeImage.Height);
                                                // For a 32×37 icon and text measured at 40.3×15.8,
                                                // the band is 17 high and 42 wide and the canvas is
                                                // 42×54. The icon lands at (5, 17) and the text at
                                                // (0, 1).
                                                shadowGraphics.DrawString(text, font, brush, shadowWidth / 2 - width / 2, 1);
                                            }
                                            finally
                                            {
                                                if (shadowGraphics != null)
                                                {
                                                    shadowGraphics.Dispose();
                                                }
                                            }
                                            shadowImage.Save(filePath, System.Drawing.Imaging.ImageFormat.Png);
                                        }
                                        finally
                                        {
                                            if (shadowImage != null)
                                            {
                                                shadowImage.Dispose();
                                            }
                                        }
                                    }
                                    finally
                                    {
                                        if (brush != null)
                                        {
                                            brush.Dispose();
                                        }
                                    }
                                }
                                finally
                                {
                                    if (font != null)
                                    {
                                        font.Dispose();
                                    }
                                }
                            }
                            else
                            {
                                // Without text the loaded icon is re-encoded as PNG under the
                                // hashed name, so the returned path never points at the source
                                // file.
                                prototypeImage.Save(filePath, System.Drawing.Imaging.ImageFormat.Png);
                            }
                        }
                        finally
                        {
                            if (graphics != null)
                            {
                                graphics.Dispose();
                            }
                        }
                    }
                    finally
                    {
                        if (prototypeImage != null)
                        {
                            prototypeImage.Dispose();
                        }
                    }
                }
            }
            catch
            {
                filePath = String.Empty;
            }
        }
        return filePath;
    }

    /// <summary>
    /// Caches a cluster symbol keyed only by colorEntry.Describe(), with no label text. The square
    /// canvas side comes from GetSizeFactor for the size option, cast to whole pixels, and
    /// colorEntry paints the entire image.
    /// </summary>
    internal static String GetSymbolImagePath(ClusterColorEntry colorEntry)
    {
        if (colorEntry == null)
        {
            return String.Empty;
        }
        var filePath = String.Empty;
        lock (MarkerImageCache._locker)
        {
            try
            {
                var hashCode = colorEntry.Describe().GetHashCode();
                filePath = Path.Combine(_path, String.Concat(hashCode.ToString("G"), MarkerImageCache.PngExtension));
                if (!File.Exists(filePath))
                {
                    var width = ClusterSizeLookup.GetSizeFactor(colorEntry.SizeOption);
                    var prototypeImage = new Bitmap((Int32)width, (Int32)width);
                    try
                    {
                        prototypeImage.MakeTransparent();
                        var graphics = Graphics.FromImage(prototypeImage);
                        try
                        {
                            graphics.SmoothingMode = SmoothingMode.HighQuality;
                            colorEntry.Draw(graphics);
                        }
                        finally
                        {
                            if (graphics != null)
                            {
                                graphics.Dispose();
                            }
                        }
                        prototypeImage.Save(filePath, System.Drawing.Imaging.ImageFormat.Png);
                    }
                    finally
                    {
                        if (prototypeImage != null)
                        {
                            prototypeImage.Dispose();
                        }
                    }
                }
            }
            catch
            {
                // Any failure gives an empty path, including a zero or negative size that makes
                // the Bitmap constructor throw, a missing cache folder, or a failed Save.
                filePath = String.Empty;
            }
        }
        return filePath;
    }
}
