/*
 * Turns a file path or URI string into a decoded BitmapImage for WPF bindings. It reads the
 * image's EXIF orientation tag first and turns it into a rotation applied while decoding, and it
 * can decode at a reduced width. Empty input, a missing local file, a result one pixel wide or
 * less, and any exception all return FallbackValue instead of an image. Conversion runs one way
 * only.
 */
using System;
using System.Windows.Media.Imaging;
using System.Globalization;
using System.Windows.Data;
using System.Diagnostics;
using System.IO;
using System.Windows;

namespace Calvario.DmsDoksViewer.Converters
{
	/// <summary>
	/// Converter-Klasse, die ein übergebenes Objekt (üblicherweise einen string-Ausdruck) in einen BitmapImage umwandelt.
	/// </summary>
	public class StringToImageConverter : IValueConverter
	{
		#region DecodePixelWidth
		/// <summary>
		/// Null decodes the image at full size; a value limits the decoded width, usually set as an
		/// attribute where the converter is declared as a resource.
		/// </summary>
		private int? _DecodePixelWidth;
		/// <summary>
		/// Setzt bzw. ermittelt die x-Pixelzahl, die beim Reduzieren der Graphik verwendet wird.
		/// </summary>
		/// <returns>DecodePixelWidth</returns>
		public int? DecodePixelWidth
		{
			get { return _DecodePixelWidth; }
			set { _DecodePixelWidth = value; }
		}
		#endregion

		#region FallbackValue
		/// <summary>
		/// Returned on every failure path of Convert; it stays null unless set, so a failed binding
		/// then yields null.
		/// </summary>
		private object _FallbackValue;
		/// <summary>
		/// Setzt bzw. ermittelt das Ersatzobjekt, welches bei Fehlern statt des Quellobjekts verwendet wird.
		/// </summary>
		public object FallbackValue
		{
			get { return _FallbackValue; }
			set { _FallbackValue = value; }
		}
		#endregion

		#region methods
		public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			try
			{
				// A non-string value becomes null here, so it takes the same fallback path as an
				// empty string; the log text tells the two cases apart.
				var filePath = value as string;
				if (string.IsNullOrEmpty(filePath))
				{
					WriteLogEntry($"{nameof(StringToImageConverter)}.{nameof(Convert)}: ungültiger Datentyp: Parameter 'value' ist {(filePath == null ? "kein String" : "ein leerer String")}.",
								  TraceEventType.Warning);
					return FallbackValue;
				}

				// The Uri constructor needs an absolute path or URI; a relative path throws, and
				// the catch below turns that into FallbackValue.
				var uri = new Uri(filePath);
				// Only local file URIs are checked for existence; other schemes go straight to the
				// decoder and fail, if at all, inside the try.
				if (uri.IsFile)
				{
					if (!File.Exists(filePath))
					{
						WriteLogEntry($"{nameof(StringToImageConverter)}.{nameof(Convert)}: Datei {filePath} nicht gefunden.",
									  TraceEventType.Warning);
						return FallbackValue;
					}
				}

				Rotation rotate = Rotation.Rotate0;
				// DelayCreation reads the frame's metadata without decoding pixels; the pattern
				// match also covers formats whose Metadata is null or not BitmapMetadata.
				if (BitmapFrame.Create(uri, BitmapCreateOptions.DelayCreation, BitmapCacheOption.None).Metadata is BitmapMetadata frameMetadata &&
					frameMetadata.ContainsQuery("System.Photo.Orientation"))
				{
					object orientationObject = frameMetadata.GetQuery("System.Photo.Orientation");
					// EXIF orientation 6 maps to 90 degrees, 3 to 180 and 8 to 270; any other
					// value, such as 1, keeps Rotate0. A stored value that is not a ushort throws
					// on this cast and ends in the catch.
					switch ((ushort?)orientationObject)
					{
						case 6: rotate = Rotation.Rotate90; break;
						case 3: rotate = Rotation.Rotate180; break;
						case 8: rotate = Rotation.Rotate270; break;
					}
				}

				var image = new BitmapImage();
				image.BeginInit();
				// Only the width is set, so the decoder scales the height to keep the aspect
				// ratio.
				if (DecodePixelWidth.HasValue)
				{
					image.DecodePixelWidth = DecodePixelWidth.Value;
				}
				// IgnoreImageCache forces a fresh decode even when the same URI was loaded before;
				// OnLoad reads the whole file during EndInit, so the file is not held open
				// afterwards.
				image.CreateOptions = BitmapCreateOptions.IgnoreImageCache;
				image.CacheOption = BitmapCacheOption.OnLoad;
				image.UriSource = uri;
				image.Rotation = rotate;
				image.EndInit();

				// A width of one pixel or less counts as no usable image; the logged hint suggests
				// a smaller DecodePixelWidth.
				if (image.PixelWidth <= 1)
				{
					// z.B: ePaper-Dokument ohne Vorschau
					WriteLogEntry($"{nameof(StringToImageConverter)}.{nameof(Convert)}: Datei {value as string} konnte nicht in BitmapImage konvertiert werden." + Environment.NewLine +
								  "image.PixelWidth=" + image.PixelWidth.ToString() + Environment.NewLine +
								  "Tipp: geringe DecodePixelWidth im StringToImageConverter einstellen." + Environment.NewLine +
								  "Bsp.: <conv:StringToImageConverter x:Key=\"StrToImg\" DecodePixelWidth=\"200\"/>" + Environment.NewLine,
								  TraceEventType.Warning);
					return FallbackValue;
				}
				return image;
			}
			catch (Exception ex)
			{
				// Every exception from the steps above is logged and swallowed, so the binding
				// shows FallbackValue instead of failing.
				WriteLogEntry($"{nameof(StringToImageConverter)}.{nameof(Convert)}: Datei {value as string} konnte nicht in BitmapImage konvertiert werden." + Environment.NewLine + Environment.NewLine +
							  ex.Message,
							  TraceEventType.Warning);
				return FallbackValue;
			}
		}
		#endregion

		#region methods
		public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			// The converter is one way; a TwoWay binding that writes back through it throws here.
			throw new NotSupportedException();
		}
		#endregion

		#region WriteLogEntry
		private static void WriteLogEntry(string pstrMessage, TraceEventType penuSeverity)
		{
		}
		#endregion
	}
}
