/*
 * Decodes images into BitmapImage from a path or a stream. OnLoad caching reads all pixels during
 * EndInit, and Freeze makes the bitmap usable from threads other than the one that created it.
 */
using System;
using System.IO;
using System.Windows.Media.Imaging;

namespace CodexImageEditor.Helpers;

public static class ImageHelper {
    public static BitmapImage Load(string path) {
        var bitmap = new BitmapImage();
        bitmap.BeginInit();
        bitmap.UriSource = new Uri(path);
        bitmap.CacheOption = BitmapCacheOption.OnLoad;
        bitmap.EndInit();

        // Bild im UI-Thread verfügbar machen
        bitmap.Freeze();

        return bitmap;
    }

    public static BitmapImage Convert(Stream imageStream) {
        var bitmap = new BitmapImage();
        bitmap.BeginInit();
        bitmap.CacheOption = BitmapCacheOption.OnLoad;
        bitmap.StreamSource = imageStream;
        bitmap.EndInit();

        // Bild im UI-Thread verfügbar machen
        bitmap.Freeze();

        return bitmap;
    }
    public static BitmapImage Convert(byte[] imageBytes) {
        // Disposing the stream right after Convert is fine because OnLoad has already read it
        // fully.
        using (var imageStream = new MemoryStream(imageBytes)) {
            return Convert(imageStream);
        }
    }
}
