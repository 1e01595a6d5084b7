using SkiaSharp;
using System;
using System.IO;

namespace Dokumentenmanagement.Utils
{
    internal static class ImageCompressor
    {
        public const int UPPER_BOUND_IMAGE_SIZE = 2_000_000;
        public const int UPPER_BOUND_THUMB_SIZE = 50_000;

        /// <summary>
        /// Reduziert ein Bild auf maximal die angegebene Größe
        /// </summary>
        public static byte[] CompressToSize(byte[] imageBytes, int maxImageSize, bool thumb = false)
        {
            if (imageBytes == null || imageBytes.Length == 0)
            {
                return imageBytes;
            }

            // The passed limit only decides whether to compress. The target size inside
            // CompressWindows comes from the constants chosen by thumb.
            if (imageBytes.Length < maxImageSize)
            {
                return imageBytes;
            }

            imageBytes = CompressWindows(imageBytes, thumb);
            return imageBytes;
        }

        /// <summary>
        /// Ermittelt den grösseren Wert aus Breite und Höhe (nur ein Kantenwert, nicht Fläche)
        /// </summary>
        private static int MaxWidthOrHeight(byte[] imageBytes)
        {
            //--- Bildgrösse prüfen
            using (MemoryStream ms = new MemoryStream(imageBytes))
            {
                System.Windows.Media.Imaging.BitmapImage bitmapImage = new System.Windows.Media.Imaging.BitmapImage();
                bitmapImage.BeginInit();
                bitmapImage.StreamSource = ms;
                bitmapImage.EndInit();
                if (bitmapImage != null)
                {
                    // Width and Height are in device-independent units, not pixels. They match the
                    // pixel counts only at 96 DPI.
                    return (int)Math.Max(bitmapImage.Width, bitmapImage.Height);
                }

            }
            throw new Exception("Kann Bild nicht verarbeiten");
        }

        /// <summary>
        /// Bild-Optimierung für Bild oder Thumbnail.
        /// Jeder weitere Versuch verkleinert die Kantenlänge des letzten Ergebnisses um 10%, bis die Zielgrösse unterschritten wird.
        /// </summary>
        private static byte[] CompressWindows(byte[] imageBytes, bool thumb = false)
        {
            int upperBoundSize = UPPER_BOUND_IMAGE_SIZE;
            int maxWidthAndHeight = 2048;
            double reducementFactor = 0.9;
            if (thumb)
            {
                upperBoundSize = UPPER_BOUND_THUMB_SIZE;
                maxWidthAndHeight = 512;
            }
            byte[] data = null;

            //--- Erster Versuch
            data = CompressImage(imageBytes, maxWidthAndHeight);

            while (data.Length > upperBoundSize) //Zielverkleinerung 
            {
                //--- Verkleinern um den angegebenen Faktor und erneut komprimieren
                var size = (int)(MaxWidthOrHeight(data) * reducementFactor);
                // Each pass re-encodes from the original bytes, not the previous JPEG, so quality
                // loss doesn't accumulate. The edge still shrinks by 10% per pass, for example
                // 2048, 1843, 1658.
                data = CompressImage(imageBytes, size);
            }
            return data;
        }

        /// <summary>
        /// Skaliert das Bild auf die angegebene maximale Kantenlänge und kodiert es als JPEG
        /// </summary>
        private static byte[] CompressImage(byte[] imageBytes, int maxWidthAndHeight)
        {
            using (var stream = new SKManagedStream(new MemoryStream(imageBytes)))
            {
                using (var bitmap = SKBitmap.Decode(stream))
                {
                    if (bitmap == null)
                    {
                        return null;
                    }


                    // The ratio can exceed 1, so smaller images are enlarged to the target edge.
                    // For example, 4000x3000 at 2048 gives a ratio of 0.512 and a result of
                    // 2048x1536.
                    float ratio = (float)maxWidthAndHeight / Math.Max(bitmap.Height, bitmap.Width);
                    int newWidth = (int)(bitmap.Width * ratio);
                    int newHeight = (int)(bitmap.Height * ratio);

                    //--- resize 
                    using (var resizedBitmap = bitmap.Resize(new SKImageInfo(newWidth, newHeight), SKFilterQuality.High))
                    {
                        // On failure the original bytes are returned uncompressed.
                        if (resizedBitmap == null)
                        {
                            //--- Resize konnte nicht angewendet werden => Originalbild senden
                            return imageBytes;
                        }


                        using (var img = SKImage.FromBitmap(resizedBitmap))
                        {
                            // The quality stays fixed, so only the dimensions shrink between
                            // passes.
                            int quality = 90; //Hohe Qualität
                            using (var data = img.Encode(SKEncodedImageFormat.Jpeg, quality))
                            using (var mStream = data.AsStream())
                            using (var ms = new MemoryStream())
                            {
                                mStream.CopyTo(ms);
                                return ms.ToArray();
                            }
                        }
                    }

                }
            }
        }
    }
}
