/*
 * Small conversion helpers that turn image bytes into a 16×16 WPF Image control and read a stream
 * into a byte array.
 */
using System.IO;
using System.Windows.Controls;
using System.Windows.Media.Imaging;

namespace Dokumentenmanagement.Utils
{
    static class Util
    {
        public static Image ByteArrayToImage(this byte[] bytesArr)
        {
            Image image = new Image() { Width = 16, Height = 16 };
            // Null bytes give a 16×16 Image with no source.
            if (bytesArr != null)
            {
                using (var ms = new MemoryStream(bytesArr))
                {
                    BitmapImage bitmapImage = new BitmapImage();
                    bitmapImage.BeginInit();
                    // OnLoad decodes the whole stream during EndInit, so the using block can
                    // dispose the stream right afterward.
                    bitmapImage.CacheOption = BitmapCacheOption.OnLoad;
                    bitmapImage.StreamSource = ms;
                    bitmapImage.EndInit();

                    image.Source = bitmapImage;
                }
            }
            return image;
        }

        /// <summary>
        /// Copies from the stream's current position to its end; the passed stream is not disposed.
        /// </summary>
        public static byte[] GetBytes(Stream stream)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                stream.CopyTo(ms);
                return ms.ToArray();
            }
        }
    }
}
