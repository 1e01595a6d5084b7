// Stand-in for the commercial Syncfusion libraries around PDF: OCR processor, HTML converter, PDF-to-image converter (engines: plain
// stand-ins, see each class), zip archive (System.IO.Compression) and XlsIO (reading with ExcelDataReader).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using Syncfusion.Pdf;
using Syncfusion.Pdf.Parsing;

namespace Syncfusion.OCRProcessor
{
    public enum TesseractVersion { Version3_02, Version3_05, Version4_0 }

    public class OCRSettings
    {
        public string Language { get; set; } = "eng";
        public bool AutoDetectRotation { get; set; }
        public TesseractVersion TesseractVersion { get; set; } = TesseractVersion.Version4_0;
    }

    public static class Languages { public const string English = "eng"; public const string German = "deu"; }

    /// <summary>
    /// OCR entry point. The recognition engine (Tesseract) is not rebuilt: the stand-in returns the text the PDF already holds
    /// and recognises nothing in images (empty text).
    /// </summary>
    public class OCRProcessor : IDisposable
    {
        public OCRProcessor() { }
        public OCRProcessor(string tesseractBinariesPath) { TesseractBinariesPath = tesseractBinariesPath; }
        public string TesseractBinariesPath { get; }
        public OCRSettings Settings { get; set; } = new OCRSettings();

        public string PerformOCR(PdfLoadedDocument document, string tessDataPath) => PerformOCR(document, tessDataPath, false);

        /// <summary>
        /// Only the existing text of each page is joined, and the document is left unchanged; the
        /// paths, the memory flag and Settings are ignored, whereas Syncfusion runs Tesseract with
        /// them and adds a recognised text layer to the document.
        /// </summary>
        public string PerformOCR(PdfLoadedDocument document, string tessDataPath, bool isMemoryOptimized)
        {
            var sb = new StringBuilder();
            for (var i = 0; i < document.Pages.Count; i++) sb.AppendLine(((PdfLoadedPage)document.Pages[i]).ExtractText());
            return sb.ToString();
        }

        public string PerformOCR(Bitmap image, string tessDataPath) => "";

        public void Dispose() { }
    }
}

namespace Syncfusion.HtmlConverter
{
    public enum HtmlRenderingEngine { WebKit, Blink, IE }
    public enum SinglePageLayout { Disable, FitWidth, FitHeight }

    public interface IHtmlConverterSettings { }
    public class WebKitConverterSettings : IHtmlConverterSettings { public Size WebKitViewPort { get; set; } public SinglePageLayout SinglePageLayout { get; set; } public bool DisableWebKitWarning { get; set; } }
    public class BlinkConverterSettings : IHtmlConverterSettings { public Size ViewPortSize { get; set; } public SinglePageLayout SinglePageLayout { get; set; } }
    public class IEConverterSettings : IHtmlConverterSettings { public bool DisableIEWarning { get; set; } }

    /// <summary>
    /// HTML to PDF. The browser engine is not rebuilt and no served package renders HTML on net48/Mono: the stand-in reports
    /// that it cannot convert (after checking that the file exists).
    /// </summary>
    public class HtmlToPdfConverter
    {
        public HtmlToPdfConverter() : this(HtmlRenderingEngine.Blink) { }
        public HtmlToPdfConverter(HtmlRenderingEngine engine) { RenderingEngine = engine; }
        public HtmlRenderingEngine RenderingEngine { get; }
        public IHtmlConverterSettings ConverterSettings { get; set; }

        public PdfDocument Convert(string url)
        {
            var path = url.StartsWith("file:", StringComparison.OrdinalIgnoreCase) ? new Uri(url).LocalPath : url;
            if (!url.Contains("://") && !File.Exists(path)) throw new FileNotFoundException("HTML file not found", path);
            throw new NotSupportedException("HTML-Konvertierung nicht verfügbar: keine Browser-Engine (" + RenderingEngine + ") auf diesem System.");
        }
    }
}

namespace Syncfusion.PdfToImageConverter
{
    /// <summary>
    /// Renders PDF pages to images. The PDF renderer is not rebuilt: each page gives a white PNG of the page's size at the
    /// requested resolution.
    /// </summary>
    public class PdfToImageConverter
    {
        private PdfLoadedDocument _doc;
        public int PageCount => _doc?.Pages.Count ?? 0;
        public void Load(Stream stream) { _doc = new PdfLoadedDocument(stream); }

        public Stream[] Convert(int startPageIndex, int endPageIndex, float dpiX, float dpiY, bool keepTransparency, bool isSkipAnnotations)
        {
            var list = new List<Stream>();
            for (var i = startPageIndex; i <= endPageIndex && i < PageCount; i++)
            {
                var size = _doc.Pages[i].Size;
                using (var bmp = new Bitmap(Math.Max(1, (int)(size.Width / 72f * dpiX)), Math.Max(1, (int)(size.Height / 72f * dpiY))))
                {
                    bmp.SetResolution(dpiX, dpiY);
                    using (var g = Graphics.FromImage(bmp)) g.Clear(Color.White);
                    var ms = new MemoryStream();
                    bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                    ms.Position = 0;
                    list.Add(ms);
                }
            }
            return list.ToArray();
        }
    }
}

namespace Syncfusion.Compression
{
    public enum CompressionLevel { NoCompression = 0, BestSpeed = 1, Normal = 6, Best = 9 }
}

namespace Syncfusion.Compression.Zip
{
    public class ZipArchiveItem
    {
        internal ZipArchiveItem(string name, Stream data) { ItemName = name; DataStream = data; }
        public string ItemName { get; }
        public Stream DataStream { get; }
    }

    /// <summary>Zip archive written with System.IO.Compression.</summary>
    public class ZipArchive : IDisposable
    {
        private readonly List<ZipArchiveItem> _items = new List<ZipArchiveItem>();
        public Syncfusion.Compression.CompressionLevel DefaultCompressionLevel { get; set; } = Syncfusion.Compression.CompressionLevel.Normal;
        public ZipArchiveItem[] Items => _items.ToArray();
        public int Count => _items.Count;

        public ZipArchiveItem AddItem(string itemName, Stream data, bool closeStream, FileAttributes attributes)
        {
            var ms = new MemoryStream();
            if (data.CanSeek) data.Position = 0;
            data.CopyTo(ms);
            if (closeStream) data.Dispose();
            var item = new ZipArchiveItem(itemName, ms);
            _items.Add(item);
            return item;
        }

        public ZipArchiveItem AddFile(string fileName) => AddItem(Path.GetFileName(fileName), File.OpenRead(fileName), true, File.GetAttributes(fileName));

        public void Save(string fileName) { using (var fs = File.Create(fileName)) Save(fs, false); }

        public void Save(Stream output, bool closeStream)
        {
            // Normal and Best both become Optimal here, so the deflate levels 6 and 9 that
            // Syncfusion tells apart give the same result.
            var level = DefaultCompressionLevel == Syncfusion.Compression.CompressionLevel.NoCompression ? System.IO.Compression.CompressionLevel.NoCompression
                : DefaultCompressionLevel == Syncfusion.Compression.CompressionLevel.BestSpeed ? System.IO.Compression.CompressionLevel.Fastest : System.IO.Compression.CompressionLevel.Optimal;
            using (var zip = new System.IO.Compression.ZipArchive(output, ZipArchiveMode.Create, !closeStream))
                foreach (var item in _items)
                    using (var entry = zip.CreateEntry(item.ItemName, level).Open())
                    {
                        item.DataStream.Position = 0;
                        item.DataStream.CopyTo(entry);
                    }
        }

        public void Dispose() { foreach (var i in _items) i.DataStream.Dispose(); _items.Clear(); }
        public void Close() => Dispose();
    }
}

namespace Syncfusion.XlsIO
{
    public interface IWorkbook
    {
        /// <summary>Writes the first sheet as CSV with the given separator.</summary>
        void SaveAs(Stream stream, string separator);
        void Close();
    }

    public interface IWorkbooks { IWorkbook Open(Stream stream); }
    public interface IApplication { IWorkbooks Workbooks { get; } }

    /// <summary>Excel engine: workbooks are read with ExcelDataReader.</summary>
    public class ExcelEngine : IDisposable
    {
        public IApplication Excel { get; } = new Application();
        public void Dispose() { }

        private class Application : IApplication, IWorkbooks
        {
            public IWorkbooks Workbooks => this;
            public IWorkbook Open(Stream stream)
            {
                var rows = new List<object[]>();
                using (var reader = ExcelDataReader.ExcelReaderFactory.CreateReader(stream))
                    while (reader.Read())
                    {
                        var values = new object[reader.FieldCount];
                        for (var i = 0; i < values.Length; i++) values[i] = reader.GetValue(i);
                        rows.Add(values);
                    }
                return new Workbook(rows);
            }
        }

        private class Workbook : IWorkbook
        {
            private readonly List<object[]> _rows;
            public Workbook(List<object[]> rows) { _rows = rows; }

            public void SaveAs(Stream stream, string separator)
            {
                var writer = new StreamWriter(stream, new UTF8Encoding(false));
                foreach (var row in _rows)
                    writer.WriteLine(string.Join(separator, row.Select(v => Quote(Convert.ToString(v), separator))));
                writer.Flush();
            }

            private static string Quote(string v, string sep)
                => v.Contains(sep) || v.Contains("\"") || v.Contains("\n") ? "\"" + v.Replace("\"", "\"\"") + "\"" : v;

            public void Close() { }
        }
    }
}
