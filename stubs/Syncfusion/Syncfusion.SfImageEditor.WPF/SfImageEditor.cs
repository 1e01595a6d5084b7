// Stand-in for the commercial Syncfusion WPF library (assembly Syncfusion.SfImageEditor.WPF): plain WPF code, called members
// only. The editor shows the image and saves it (WPF's PNG/JPEG/BMP encoders); it has no editing tools, so the image is never edited.
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace Syncfusion.UI.Xaml.ImageEditor
{
    public class ImageSavedEventArgs : EventArgs { }

    public class SfImageEditor : ContentControl
    {
        private readonly Image _image = new Image { Stretch = Stretch.Uniform };
        public SfImageEditor() { Content = _image; }

        public static readonly DependencyProperty ImageSourceProperty = DependencyProperty.Register(nameof(ImageSource), typeof(ImageSource), typeof(SfImageEditor),
            new PropertyMetadata(null, (d, e) => ((SfImageEditor)d)._image.Source = (ImageSource)e.NewValue));
        public ImageSource ImageSource { get => (ImageSource)GetValue(ImageSourceProperty); set => SetValue(ImageSourceProperty, value); }

        public bool IsImageEdited => false;

        public event EventHandler<ImageSavedEventArgs> ImageSaved;

        /// <summary>Writes the image to <paramref name="filePath"/> in the format of <paramref name="fileType"/> or of the file's extension,
        /// scaled to <paramref name="imageSize"/> unless that is empty, then raises ImageSaved.</summary>
        public void Save(string fileType, Size imageSize, string filePath)
        {
            BitmapSource bitmap = (BitmapSource)ImageSource;
            if (imageSize.Width > 0 && imageSize.Height > 0)
                bitmap = new TransformedBitmap(bitmap, new ScaleTransform(imageSize.Width / bitmap.PixelWidth, imageSize.Height / bitmap.PixelHeight));
            var type = (fileType ?? Path.GetExtension(filePath)).TrimStart('.').ToLowerInvariant();
            BitmapEncoder encoder = type == "png" ? new PngBitmapEncoder() : type == "bmp" ? (BitmapEncoder)new BmpBitmapEncoder() : new JpegBitmapEncoder();
            encoder.Frames.Add(BitmapFrame.Create(bitmap));
            using (var file = File.Create(filePath)) encoder.Save(file);
            ImageSaved?.Invoke(this, new ImageSavedEventArgs());
        }
    }
}
