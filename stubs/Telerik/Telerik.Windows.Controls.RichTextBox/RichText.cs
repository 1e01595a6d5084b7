// Stand-in for the commercial Telerik UI for WPF library (rich text box, document model, format providers, image editor): plain WPF/.NET code, called members only.
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition.Primitives;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Markup;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Telerik.Windows.Documents.FormatProviders;
using Telerik.Windows.Documents.Model;
using Paragraph = System.Windows.Documents.Paragraph;
using Table = System.Windows.Documents.Table;
using Span = System.Windows.Documents.Span;

[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")]

namespace Telerik.Windows.Documents.Model
{
    /// <summary>A document: a WPF flow document and its page size.</summary>
    public class RadDocument
    {
        public RadDocument() : this(new FlowDocument()) { }
        public RadDocument(FlowDocument flow) { FlowDocument = flow; }
        public FlowDocument FlowDocument { get; }
        public Size SectionDefaultPageSize { get; set; } = PaperTypeConverter.ToSize(PaperTypes.A4);
        public string Text => new TextRange(FlowDocument.ContentStart, FlowDocument.ContentEnd).Text;

        /// <summary>Sections of a document built in code (tables of paragraphs); the PDF export writes them.</summary>
        public List<Section> Sections { get; } = new List<Section>();
        public PageOrientation SectionDefaultPageOrientation { get; set; } = PageOrientation.Portrait;
        public Layout.Padding SectionDefaultPageMargin { get; set; } = new Layout.Padding(48, 48, 48, 48);
        public DocumentLayoutMode LayoutMode { get; set; }
        public static readonly SizeF MAX_DOCUMENT_SIZE = new SizeF(float.MaxValue, float.MaxValue);
        public SizeF DesiredSize { get; private set; }
        /// <summary>Layout is done by the export itself; the size asked for is kept.</summary>
        public void Measure(SizeF availableSize) { DesiredSize = availableSize; }
        public void Arrange(RectangleF finalRect) { DesiredSize = finalRect.Size; }
    }

    public enum PageOrientation { Portrait, Landscape, Rotate180, Rotate270 }

    public struct PointF { public PointF(float x, float y) { X = x; Y = y; } public float X { get; } public float Y { get; } public static readonly PointF Empty = new PointF(); }
    public struct SizeF { public SizeF(float w, float h) { Width = w; Height = h; } public float Width { get; } public float Height { get; } }
    public struct RectangleF { public RectangleF(PointF location, SizeF size) { Location = location; Size = size; } public PointF Location { get; } public SizeF Size { get; } }

    public abstract class Block { }
    public abstract class Inline { }

    public class Section { public List<Block> Blocks { get; } = new List<Block>(); }
    public class Paragraph : Block { public List<Inline> Inlines { get; } = new List<Inline>(); }
    public class Span : Inline { public string Text { get; set; } = ""; }

    public class Table : Block { public List<TableRow> Rows { get; } = new List<TableRow>(); }
    public class TableRow { public List<TableCell> Cells { get; } = new List<TableCell>(); }
    public class TableCell
    {
        public List<Block> Blocks { get; } = new List<Block>();
        public Color Background { get; set; } = Colors.Transparent;
        public TableWidthUnit PreferredWidth { get; set; }
        public int ColumnSpan { get; set; } = 1;
        /// <summary>The cell's paragraphs, one line each.</summary>
        public IEnumerable<string> Lines => Blocks.OfType<Paragraph>().Select(p => string.Concat(p.Inlines.OfType<Span>().Select(i => i.Text)));
    }

    /// <summary>Width of a table cell in device-independent pixels (null: shares the rest of the row).</summary>
    public class TableWidthUnit { public TableWidthUnit(float value) { Value = value; } public float Value { get; } }

    public enum PaperTypes { A3, A4, A5, Letter, Legal }

    public static class PaperTypeConverter
    {
        /// <summary>Paper size in device-independent pixels (1/96 inch).</summary>
        public static Size ToSize(PaperTypes type)
        {
            switch (type)
            {
                case PaperTypes.A3: return Mm(297, 420);
                case PaperTypes.A5: return Mm(148, 210);
                case PaperTypes.Letter: return new Size(8.5 * 96, 11 * 96);
                case PaperTypes.Legal: return new Size(8.5 * 96, 14 * 96);
                default: return Mm(210, 297);
            }
        }
        private static Size Mm(double w, double h) => new Size(w / 25.4 * 96, h / 25.4 * 96);
    }

    public enum DocumentLayoutMode { Flow, Paged, FlowNoWrap }
}

namespace Telerik.Windows.Documents.Layout
{
    public struct Padding
    {
        public Padding(int left, int top, int right, int bottom) { Left = left; Top = top; Right = right; Bottom = bottom; }
        public int Left { get; } public int Top { get; } public int Right { get; } public int Bottom { get; }
    }
}

namespace Telerik.Windows.Documents.FormatProviders
{
    public interface IDocumentFormatProvider
    {
        IEnumerable<string> SupportedExtensions { get; }
        RadDocument Import(Stream input);
        void Export(RadDocument document, Stream output);
    }

    /// <summary>Reads and writes a document through a WPF data format (RTF, text, XAML).</summary>
    public abstract class DocumentFormatProviderBase : IDocumentFormatProvider
    {
        protected abstract string DataFormat { get; }
        public abstract IEnumerable<string> SupportedExtensions { get; }

        public virtual RadDocument Import(Stream input)
        {
            var doc = new RadDocument();
            new TextRange(doc.FlowDocument.ContentStart, doc.FlowDocument.ContentEnd).Load(input, DataFormat);
            return doc;
        }

        public RadDocument Import(string input) => Import(new MemoryStream(Encoding.UTF8.GetBytes(input ?? "")));
        public RadDocument Import(byte[] input) => Import(new MemoryStream(input));

        public virtual void Export(RadDocument document, Stream output)
            => new TextRange(document.FlowDocument.ContentStart, document.FlowDocument.ContentEnd).Save(output, DataFormat);

        public string Export(RadDocument document)
        {
            using (var ms = new MemoryStream()) { Export(document, ms); return Encoding.UTF8.GetString(ms.ToArray()); }
        }
    }

    /// <summary>Knows the providers by file extension.</summary>
    public static class DocumentFormatProvidersManager
    {
        private static readonly List<IDocumentFormatProvider> Providers = new List<IDocumentFormatProvider>
        {
            new Rtf.RtfFormatProvider(), new Html.HtmlFormatProvider(), new Txt.TxtFormatProvider()
        };

        public static void RegisterFormatProvider(IDocumentFormatProvider provider) => Providers.Insert(0, provider);

        public static IDocumentFormatProvider GetProviderByExtension(string extension)
            => Providers.FirstOrDefault(p => p.SupportedExtensions.Contains(extension, StringComparer.OrdinalIgnoreCase));

        public static IEnumerable<IDocumentFormatProvider> FormatProviders => Providers;
    }
}

namespace Telerik.Windows.Documents.FormatProviders.Rtf
{
    public class RtfFormatProvider : DocumentFormatProviderBase
    {
        protected override string DataFormat => DataFormats.Rtf;
        public override IEnumerable<string> SupportedExtensions => new[] { ".rtf" };
    }
}

namespace Telerik.Windows.Documents.FormatProviders.Txt
{
    public class TxtFormatProvider : DocumentFormatProviderBase
    {
        protected override string DataFormat => DataFormats.Text;
        public override IEnumerable<string> SupportedExtensions => new[] { ".txt" };
    }
}

namespace Telerik.Windows.Documents.FormatProviders.Html
{
    /// <summary>HTML in: the text of the page, one paragraph per block element (no styles); HTML out: paragraphs.</summary>
    public class HtmlFormatProvider : DocumentFormatProviderBase
    {
        protected override string DataFormat => DataFormats.Text;
        public override IEnumerable<string> SupportedExtensions => new[] { ".htm", ".html" };

        public override RadDocument Import(Stream input)
        {
            var html = new StreamReader(input, Encoding.UTF8, true).ReadToEnd();
            html = Regex.Replace(html, @"<(script|style)[^>]*>.*?</\1>", "", RegexOptions.Singleline | RegexOptions.IgnoreCase);
            html = Regex.Replace(html, @"<(br|/p|/div|/h\d|/li|/tr)[^>]*>", "\n", RegexOptions.IgnoreCase);
            var text = System.Net.WebUtility.HtmlDecode(Regex.Replace(html, "<[^>]+>", ""));
            var doc = new RadDocument();
            foreach (var line in text.Split('\n')) doc.FlowDocument.Blocks.Add(new Paragraph(new Run(line.TrimEnd('\r'))));
            return doc;
        }

        public override void Export(RadDocument document, Stream output)
        {
            var sb = new StringBuilder("<html><body>");
            foreach (var p in document.FlowDocument.Blocks.OfType<Paragraph>())
                sb.Append("<p>").Append(System.Net.WebUtility.HtmlEncode(new TextRange(p.ContentStart, p.ContentEnd).Text)).Append("</p>");
            sb.Append("</body></html>");
            var bytes = Encoding.UTF8.GetBytes(sb.ToString());
            output.Write(bytes, 0, bytes.Length);
        }
    }
}

namespace Telerik.Windows.Documents.FormatProviders.Xaml
{
    public class XamlFormatProvider : DocumentFormatProviderBase
    {
        protected override string DataFormat => DataFormats.Xaml;
        public override IEnumerable<string> SupportedExtensions => new[] { ".xaml" };
    }
}

namespace Telerik.Windows.Documents.FormatProviders.OpenXml.Docx
{
    /// <summary>DOCX in and out: the paragraphs' text (word/document.xml of the package, no styles).</summary>
    public class DocxFormatProvider : DocumentFormatProviderBase
    {
        private const string W = "http://schemas.openxmlformats.org/wordprocessingml/2006/main";
        protected override string DataFormat => DataFormats.Text;
        public override IEnumerable<string> SupportedExtensions => new[] { ".docx" };

        public override RadDocument Import(Stream input)
        {
            var doc = new RadDocument();
            using (var package = System.IO.Packaging.Package.Open(input, FileMode.Open, FileAccess.Read))
            {
                var part = package.GetPart(new Uri("/word/document.xml", UriKind.Relative));
                var xml = System.Xml.Linq.XDocument.Load(part.GetStream());
                foreach (var p in xml.Descendants(System.Xml.Linq.XName.Get("p", W)))
                    doc.FlowDocument.Blocks.Add(new Paragraph(new Run(string.Concat(p.Descendants(System.Xml.Linq.XName.Get("t", W)).Select(t => t.Value)))));
            }
            return doc;
        }

        public override void Export(RadDocument document, Stream output)
        {
            System.Xml.Linq.XNamespace w = W;
            var body = new System.Xml.Linq.XElement(w + "body", document.FlowDocument.Blocks.OfType<Paragraph>().Select(p =>
                new System.Xml.Linq.XElement(w + "p", new System.Xml.Linq.XElement(w + "r", new System.Xml.Linq.XElement(w + "t",
                    new System.Xml.Linq.XAttribute(System.Xml.Linq.XNamespace.Xml + "space", "preserve"), new TextRange(p.ContentStart, p.ContentEnd).Text)))));
            using (var package = System.IO.Packaging.Package.Open(output, FileMode.Create, FileAccess.ReadWrite))
            {
                var part = package.CreatePart(new Uri("/word/document.xml", UriKind.Relative), "application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml");
                using (var s = part.GetStream()) new System.Xml.Linq.XDocument(new System.Xml.Linq.XElement(w + "document", new System.Xml.Linq.XAttribute(System.Xml.Linq.XNamespace.Xmlns + "w", W), body)).Save(s);
                package.CreateRelationship(part.Uri, System.IO.Packaging.TargetMode.Internal, "http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument");
            }
        }
    }
}

namespace Telerik.Windows.Documents.FormatProviders.Pdf
{
    /// <summary>PDF export provider: writes the tables of a document's sections with PDFsharp (cell backgrounds, one text line per
    /// paragraph, column widths scaled to the page, new page when full).</summary>
    public class PdfFormatProvider : DocumentFormatProviderBase
    {
        static PdfFormatProvider() { PdfSharp.Fonts.GlobalFontSettings.FallbackFontResolver = new PdfSharp.Snippets.Font.FailsafeFontResolver(); }

        protected override string DataFormat => DataFormats.Text;
        public override IEnumerable<string> SupportedExtensions => new[] { ".pdf" };
        public override RadDocument Import(Stream input) => throw new NotSupportedException("PDF import is not supported.");

        public override void Export(RadDocument document, Stream output)
        {
            const double pt = 72.0 / 96.0, lineHeight = 12;
            var pdf = new PdfSharp.Pdf.PdfDocument();
            var font = new PdfSharp.Drawing.XFont("Arial", 8);
            var m = document.SectionDefaultPageMargin;
            PdfSharp.Drawing.XGraphics g = null;
            double y = 0, bottom = 0, left = m.Left * pt, width = 0;
            void NewPage()
            {
                g?.Dispose();
                var page = pdf.AddPage();
                page.Size = PdfSharp.PageSize.A4;
                page.Orientation = document.SectionDefaultPageOrientation == PageOrientation.Landscape ? PdfSharp.PageOrientation.Landscape : PdfSharp.PageOrientation.Portrait;
                g = PdfSharp.Drawing.XGraphics.FromPdfPage(page);
                y = m.Top * pt; bottom = page.Height.Point - m.Bottom * pt; width = page.Width.Point - left - m.Right * pt;
            }
            NewPage();
            foreach (var table in document.Sections.SelectMany(s => s.Blocks).OfType<Telerik.Windows.Documents.Model.Table>())
            {
                var first = table.Rows.FirstOrDefault(r => r.Cells.All(c => c.ColumnSpan <= 1)) ?? table.Rows.FirstOrDefault();
                double total = first == null ? 1 : first.Cells.Sum(c => c.PreferredWidth?.Value ?? 100);
                double scale = width / Math.Max(total, 1);
                foreach (var row in table.Rows)
                {
                    double h = Math.Max(1, row.Cells.Max(c => (int?)c.Lines.Count()) ?? 1) * lineHeight + 2;
                    if (y + h > bottom) NewPage();
                    double x = left;
                    foreach (var cell in row.Cells)
                    {
                        double w = cell.ColumnSpan > 1 || row.Cells.Count == 1 ? left + width - x : (cell.PreferredWidth?.Value ?? 100) * scale;
                        if (cell.Background.A > 0)
                            g.DrawRectangle(new PdfSharp.Drawing.XSolidBrush(PdfSharp.Drawing.XColor.FromArgb(cell.Background.A, cell.Background.R, cell.Background.G, cell.Background.B)), x, y, w, h);
                        double ly = y + 1;
                        foreach (var line in cell.Lines)
                        {
                            g.DrawString(line ?? "", font, PdfSharp.Drawing.XBrushes.Black, new PdfSharp.Drawing.XRect(x + 2, ly, Math.Max(w - 4, 1), lineHeight), PdfSharp.Drawing.XStringFormats.TopLeft);
                            ly += lineHeight;
                        }
                        x += w;
                    }
                    y += h;
                }
            }
            g.Dispose();
            pdf.Save(output, false);
        }
    }
}

namespace Telerik.Windows.Documents.UI.Extensibility
{
    /// <summary>Parts catalog of the rich text box (kept).</summary>
    public static class RadCompositionInitializer
    {
        public static ComposablePartCatalog Catalog { get; set; }
    }
}

namespace Telerik.Windows.Media.Imaging
{
    /// <summary>A bitmap (a WPF bitmap source).</summary>
    public class RadBitmap
    {
        public RadBitmap(BitmapSource source) { Bitmap = source; }
        public RadBitmap(Stream stream) { Bitmap = BitmapFrame.Create(stream, BitmapCreateOptions.None, BitmapCacheOption.OnLoad); }
        public BitmapSource Bitmap { get; }
        public int Width => Bitmap.PixelWidth;
        public int Height => Bitmap.PixelHeight;
    }
}

namespace Telerik.Windows.Controls
{
    using Telerik.Windows.Media.Imaging;

    /// <summary>Rich text box on the WPF RichTextBox; Document is the Telerik document model.</summary>
    public class RadRichTextBox : RichTextBox
    {
        private RadDocument _document = new RadDocument();

        public new RadDocument Document
        {
            get => _document;
            set { _document = value ?? new RadDocument(); base.Document = _document.FlowDocument; }
        }

        public DocumentLayoutMode LayoutMode { get; set; }
        public bool IsSelectionEnabled { get; set; } = true;

        /// <summary>Prints the document's tables (as a WPF flow document) on the printer the print dialog gives.</summary>
        public void Print(string documentName)
        {
            var flow = new FlowDocument();
            foreach (var table in _document.Sections.SelectMany(s => s.Blocks).OfType<Telerik.Windows.Documents.Model.Table>())
            {
                var t = new System.Windows.Documents.Table();
                var group = new TableRowGroup();
                t.RowGroups.Add(group);
                foreach (var row in table.Rows)
                {
                    var r = new System.Windows.Documents.TableRow();
                    foreach (var cell in row.Cells)
                        r.Cells.Add(new System.Windows.Documents.TableCell(new System.Windows.Documents.Paragraph(new Run(string.Join(Environment.NewLine, cell.Lines))))
                        { ColumnSpan = Math.Max(cell.ColumnSpan, 1), Background = new SolidColorBrush(cell.Background) });
                    group.Rows.Add(r);
                }
                flow.Blocks.Add(t);
            }
            var dialog = new PrintDialog();
            if (dialog.ShowDialog() == true) dialog.PrintDocument(((IDocumentPaginatorSource)flow).DocumentPaginator, documentName);
        }
        public bool IsSpellCheckingEnabled { get => SpellCheck.IsEnabled; set => SpellCheck.IsEnabled = value; }
        public TimeSpan ScaleFactorAutoHideInterval { get; set; }
        public double ScaleIncrement { get; set; }

        private Size _scale = new Size(1, 1);
        /// <summary>Zoom (width and height factor), applied as a layout transform.</summary>
        public Size ScaleFactor
        {
            get => _scale;
            set { _scale = value; LayoutTransform = new ScaleTransform(value.Width, value.Height); }
        }
    }

    /// <summary>Image viewer on a WPF Image; ScaleFactor zooms.</summary>
    public class RadImageEditor : ContentControl
    {
        private readonly System.Windows.Controls.Image _image = new System.Windows.Controls.Image { Stretch = Stretch.None };
        private RadBitmap _bitmap;
        private double _scale = 1;

        public RadImageEditor() { Content = new ScrollViewer { Content = _image, HorizontalScrollBarVisibility = ScrollBarVisibility.Auto }; }

        public RadBitmap Image { get => _bitmap; set { _bitmap = value; _image.Source = value?.Bitmap; } }
        public double ScaleFactor { get => _scale; set { _scale = value; _image.LayoutTransform = new ScaleTransform(value, value); } }
        public TimeSpan ScaleFactorAutoHideInterval { get; set; }
        public double ScaleIncrement { get; set; }
        [System.ComponentModel.TypeConverter(typeof(SizeConverter))]
        public Size ScaleFactorBounds { get; set; }
    }
}
