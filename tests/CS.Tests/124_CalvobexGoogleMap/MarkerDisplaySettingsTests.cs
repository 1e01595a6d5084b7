// Calvobex map marker settings (124): the look of a pin, its colour type, and the marker image that
// PointIconDrawingUtility draws once per look and text and then takes from its cache (System.Drawing: libgdiplus).
using System;
using System.Drawing;
using System.IO;
using Calvobex.GoogleMap.CalvobexData;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Xunit;

namespace CS.Tests.CalvobexGoogleMap
{
    /// <summary>
    /// xUnit creates one instance per test and disposes it afterwards, so each test's image folder
    /// is deleted with everything in it.
    /// </summary>
    public class MarkerDisplaySettingsTests : IDisposable
    {
        /// <summary>
        /// A new GUID in N format gives every test instance its own folder, so images cached by one
        /// test never answer another.
        /// </summary>
        readonly string _root = Path.Combine(Path.GetTempPath(), "calvobex-" + Guid.NewGuid().ToString("N"));

        public void Dispose()
        {
            if (Directory.Exists(_root)) Directory.Delete(_root, true);
        }

        [Fact]
        public void CopiedLook_IsEqual_OtherKindIsNotCopied()
        {
            var source = new BubblePinDisplaySettings { FillColor = CalvobexColor.Orange, CircleFillColor = CalvobexColor.White, Size = EMarkerSize.S48, TextPosition = EMarkerTextPosition.CM };
            var copy = new BubblePinDisplaySettings();
            // CopyFrom returns true for the same pin kind; the copy then compares equal and hashes
            // the same.
            Assert.True(copy.CopyFrom(source));
            Assert.Equal(source, copy);
            Assert.Equal(source.GetHashCode(), copy.GetHashCode());

            // Changing one colour must break both equality and hash equality, so CircleFillColor
            // takes part in both.
            copy.CircleFillColor = CalvobexColor.Black;
            Assert.NotEqual(source, copy);
            Assert.NotEqual(source.GetHashCode(), copy.GetHashCode());
            Assert.False(new BallPinDisplaySettings().CopyFrom(source));
        }

        [Fact]
        public void Colour_ParsesHex_RedOnError()
        {
            var color = new CalvobexColor("#1E90FF");
            Assert.Equal(CalvobexColor.DodgerBlue, color);
            Assert.Equal("#1E90FF", color.ToCssColorString());
            // An unparsable hex string does not throw; the constructor falls back to a fixed
            // colour.
            Assert.Equal(new CalvobexColor(255, 255, 0, 0), new CalvobexColor("12G4"));
        }

        [Fact]
        public void PinImage_DrawnOnce_PerLookAndText()
        {
            var look = new BallPinDisplaySettings { FillColor = CalvobexColor.Orange, Size = EMarkerSize.S36 };
            var path = PointIconDrawingUtility.GetIconPath(look, _root, "P1");
            using (var image = new Bitmap(path))
            {
                // Size S36 gives an image 38 pixels high, and the pixel ten rows above the bottom
                // centre is pure orange; both pin down the drawing's geometry.
                Assert.Equal(38, image.Height);
                var tip = image.GetPixel(image.Width / 2, image.Height - 10);
                Assert.Equal(Color.Orange.ToArgb(), tip.ToArgb());
            }
            // The same look and text return the same path and leave the write time unchanged, so
            // the image came from the cache and was not drawn again.
            var written = File.GetLastWriteTimeUtc(path);
            Assert.Equal(path, PointIconDrawingUtility.GetIconPath(look, _root, "P1"));
            Assert.Equal(written, File.GetLastWriteTimeUtc(path));
            // Text, fill colour and text position each change the path, so each is part of the
            // cache key.
            Assert.NotEqual(path, PointIconDrawingUtility.GetIconPath(look, _root, "P2"));
            Assert.NotEqual(path, PointIconDrawingUtility.GetIconPath(new BallPinDisplaySettings { FillColor = CalvobexColor.Red }, _root, "P1"));
            Assert.NotEqual(path, PointIconDrawingUtility.GetIconPath(new BallPinDisplaySettings { FillColor = CalvobexColor.Orange, Size = EMarkerSize.S36, TextPosition = EMarkerTextPosition.CM }, _root, "P1"));
        }

        [Fact]
        public void IconImage_OtherTextColour_IsDrawnAgain()
        {
            // Created here because the icon file is saved into the folder before GetIconPath runs.
            Directory.CreateDirectory(_root);
            var icon = Path.Combine(_root, "icon.png");
            using (var bitmap = new Bitmap(24, 24)) bitmap.Save(icon);
            var blue = PointIconDrawingUtility.GetIconPath(new IconDisplaySettings { IconImagePath = icon }, _root, "A");
            var red = PointIconDrawingUtility.GetIconPath(new IconDisplaySettings { IconImagePath = icon, TextColor = CalvobexColor.Red }, _root, "A");
            Assert.NotEqual(blue, red);
        }
    }
}
