// Stand-in for the commercial Syncfusion PDF library (assembly Syncfusion.Pdf.Base): the called members only, doing their work with
// PDFsharp (create, import pages, draw images, attachments, save) and PdfPig (text and attachment reading).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using Syncfusion.Pdf.Graphics;
using Syncfusion.Pdf.Interactive;
using Syncfusion.Pdf.Parsing;
using Sharp = PdfSharp.Pdf;
using SharpIO = PdfSharp.Pdf.IO;
using PdfSharp.Drawing;

namespace Syncfusion.Licensing
{
    /// <summary>Licence registration: the stand-in keeps nothing and unlocks nothing.</summary>
    public static class SyncfusionLicenseProvider
    {
        /// <summary>
        /// The empty body ignores the key, whereas Syncfusion's provider registers it for its
        /// licence check.
        /// </summary>
        public static void RegisterLicense(string licenseKey) { }
    }
}

namespace Syncfusion.Pdf
{
    public enum PdfCompressionLevel { None, BestSpeed, Normal, Best }
    public enum PdfConformanceLevel { None, Pdf_A1B, Pdf_A2B, Pdf_A3B }
    public enum ZugferdConformanceLevel { None, Minimum, Basic, Comfort, Extended, EN16931 }
    public enum ZugferdVersion { ZugferdVersion1_0, ZugferdVersion2_0, ZugferdVersion2_1, FacturX, Xrechnung1p2 }

    public class PdfCompressionOptions
    {
        /// <summary>
        /// Of these options only RemoveMetadata is read, when a loaded document is saved; image
        /// compression, quality, font and content optimisation do nothing here, whereas Syncfusion
        /// applies them.
        /// </summary>
        public bool CompressImages { get; set; }
        public int ImageQuality { get; set; } = 100;
        public bool OptimizeFont { get; set; }
        public bool OptimizePageContents { get; set; }
        public bool RemoveMetadata { get; set; }
    }

    public class PdfMargins { public float Left, Top, Right, Bottom; public void All(float v) { Left = Top = Right = Bottom = v; } }

    public class PdfPageSettings
    {
        /// <summary>
        /// The margins are kept but never applied, so drawing starts at the page's corner, whereas
        /// Syncfusion offsets page graphics by the margins.
        /// </summary>
        public PdfMargins Margins { get; } = new PdfMargins();
        public SizeF Size { get; set; } = new SizeF(595, 842);
        public void SetMargins(float all) => Margins.All(all);
    }

    /// <summary>A page: its size in points and its graphics.</summary>
    public abstract class PdfPageBase
    {
        internal Sharp.PdfPage Page { get; }
        private PdfGraphics _graphics;
        internal PdfPageBase(Sharp.PdfPage page) { Page = page; }
        public SizeF Size => new SizeF((float)Page.Width.Point, (float)Page.Height.Point);
        public PdfGraphics Graphics => _graphics ?? (_graphics = new PdfGraphics(Page));
        /// <summary>
        /// This gives the full page size, whereas Syncfusion's client size is the page size less
        /// the margins.
        /// </summary>
        public SizeF GetClientSize() => Size;
        internal void ReleaseGraphics() { _graphics?.Dispose(); _graphics = null; }
    }

    public class PdfPage : PdfPageBase
    {
        internal PdfPage(Sharp.PdfPage page) : base(page) { }
    }

    public class PdfPageCollection : IEnumerable<PdfPage>
    {
        private readonly PdfDocument _doc;
        internal PdfPageCollection(PdfDocument doc) { _doc = doc; }
        public int Count => _doc.Inner.PageCount;
        public PdfPage this[int index] => new PdfPage(_doc.Inner.Pages[index]);

        /// <summary>Adds a page of the document's page size.</summary>
        public PdfPage Add()
        {
            var page = _doc.Inner.AddPage();
            page.Width = XUnit.FromPoint(_doc.PageSettings.Size.Width);
            page.Height = XUnit.FromPoint(_doc.PageSettings.Size.Height);
            var p = new PdfPage(page);
            _doc.Track(p);
            return p;
        }

        public IEnumerator<PdfPage> GetEnumerator() { for (var i = 0; i < Count; i++) { var p = this[i]; _doc.Track(p); yield return p; } }
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>Base of new and loaded documents: saving, closing, merging.</summary>
    public abstract class PdfDocumentBase : IDisposable
    {
        internal abstract Sharp.PdfDocument Inner { get; }
        private readonly List<PdfPageBase> _pages = new List<PdfPageBase>();
        internal void Track(PdfPageBase page) => _pages.Add(page);

        /// <summary>
        /// Compression is stored but never read, so the output is as PDFsharp writes it, whereas
        /// Syncfusion sets the stream compression from it.
        /// </summary>
        public PdfCompressionLevel Compression { get; set; }
        public PdfConformanceLevel ConformanceLevel { get; set; }

        public virtual void Save(string fileName) { Flush(); Inner.Save(fileName); }
        public virtual void Save(Stream stream) { Flush(); Inner.Save(stream, false); }
        public virtual void Close(bool completely) { Flush(); }
        public void Close() => Close(false);
        public void Dispose() => Close(true);

        private void Flush() { foreach (var p in _pages) p.ReleaseGraphics(); _pages.Clear(); }

        /// <summary>Appends all pages of the given PDF streams to <paramref name="destination"/>.</summary>
        public static PdfDocumentBase Merge(PdfDocumentBase destination, params Stream[] sourceStreams)
        {
            foreach (var s in sourceStreams)
            {
                var source = SharpIO.PdfReader.Open(s, SharpIO.PdfDocumentOpenMode.Import);
                foreach (Sharp.PdfPage page in source.Pages) destination.Inner.AddPage(page);
            }
            return destination;
        }

        public static PdfDocumentBase Merge(PdfDocumentBase destination, params string[] sourcePaths)
            => Merge(destination, sourcePaths.Select(p => (Stream)File.OpenRead(p)).ToArray());
    }

    /// <summary>A new PDF document.</summary>
    public class PdfDocument : PdfDocumentBase
    {
        private readonly Sharp.PdfDocument _inner = new Sharp.PdfDocument();
        internal override Sharp.PdfDocument Inner => _inner;

        public PdfDocument() { Pages = new PdfPageCollection(this); }
        public PdfDocument(PdfConformanceLevel level) : this() { ConformanceLevel = level; }

        public PdfPageCollection Pages { get; }
        public PdfPageSettings PageSettings { get; } = new PdfPageSettings();
        public PdfAttachmentCollection Attachments { get; } = new PdfAttachmentCollection();
        public ZugferdConformanceLevel ZugferdConformanceLevel { get; set; }
        public ZugferdVersion ZugferdVersion { get; set; }

        /// <summary>Copies pages start..end (inclusive) of the loaded document.</summary>
        public void ImportPageRange(PdfLoadedDocument source, int startIndex, int endIndex)
        {
            var import = SharpIO.PdfReader.Open(new MemoryStream(source.Bytes), SharpIO.PdfDocumentOpenMode.Import);
            for (var i = startIndex; i <= endIndex && i < import.PageCount; i++) _inner.AddPage(import.Pages[i]);
        }

        public void Append(PdfLoadedDocument source) => ImportPageRange(source, 0, source.Pages.Count - 1);

        /// <summary>A PDF/A document gets its XMP packet (<see cref="Xmp"/>); PDF/A-3 also relates its attachments (/AF).</summary>
        public override void Save(Stream stream)
        {
            Attachments.WriteTo(_inner, ConformanceLevel == PdfConformanceLevel.Pdf_A3B);
            // For PDF/A only the XMP packet and, with A-3, the /AF entries are added; other
            // requirements such as an output intent are not written, whereas Syncfusion produces
            // the conformant file.
            if (ConformanceLevel == PdfConformanceLevel.None) { base.Save(stream); return; }
            var pdf = new MemoryStream();
            base.Save(pdf);
            var bytes = ReplaceObject(pdf.ToArray(), _inner.Internals.Catalog.Elements.GetReference("/Metadata").ObjectNumber, Xmp());
            stream.Write(bytes, 0, bytes.Length);
        }

        public override void Save(string fileName) { using (var file = File.Create(fileName)) Save(file); }

        /// <summary>The XMP packet: the document information, the PDF/A part (the level's number) with conformance B and, with a ZUGFeRD
        /// conformance level, the invoice's description (file, type, version, level) in the schema of the set version, declared as
        /// a PDF/A extension schema.</summary>
        private byte[] Xmp()
        {
            string Esc(string v) => System.Security.SecurityElement.Escape(v ?? "");
            var info = _inner.Info;
            var date = info.CreationDate.ToString("yyyy-MM-ddTHH:mm:sszzz", System.Globalization.CultureInfo.InvariantCulture);
            var sb = new System.Text.StringBuilder("<?xpacket begin=\"\uFEFF\" id=\"W5M0MpCehiHzreSzNTczkc9d\"?>\n<x:xmpmeta xmlns:x=\"adobe:ns:meta/\">\n<rdf:RDF xmlns:rdf=\"http://www.w3.org/1999/02/22-rdf-syntax-ns#\">\n")
                .Append("<rdf:Description rdf:about=\"\" xmlns:pdf=\"http://ns.adobe.com/pdf/1.3/\" xmlns:xmp=\"http://ns.adobe.com/xap/1.0/\">")
                .Append($"<pdf:Producer>{Esc(info.Producer)}</pdf:Producer><xmp:CreatorTool>{Esc(info.Creator)}</xmp:CreatorTool>")
                .Append($"<xmp:CreateDate>{date}</xmp:CreateDate><xmp:ModifyDate>{date}</xmp:ModifyDate></rdf:Description>\n")
                .Append($"<rdf:Description rdf:about=\"\" xmlns:pdfaid=\"http://www.aiim.org/pdfa/ns/id/\"><pdfaid:part>{(int)ConformanceLevel}</pdfaid:part><pdfaid:conformance>B</pdfaid:conformance></rdf:Description>\n");
            if (ZugferdConformanceLevel != ZugferdConformanceLevel.None)
            {
                var ns = ZugferdVersion == ZugferdVersion.ZugferdVersion1_0 ? "urn:ferd:pdfa:CrossIndustryDocument:invoice:1p0#"
                    : ZugferdVersion == ZugferdVersion.ZugferdVersion2_0 ? "urn:zugferd:pdfa:CrossIndustryDocument:invoice:2p0#" : "urn:factur-x:pdfa:CrossIndustryDocument:invoice:1p0#";
                var values = new[]
                {
                    ("DocumentFileName", "name of the embedded XML invoice file", Attachments.FirstOrDefault(a => a.Relationship == PdfAttachmentRelationship.Alternative)?.FileName ?? "factur-x.xml"),
                    ("DocumentType", "INVOICE", "INVOICE"),
                    ("Version", "version of the invoice's XML schema", ZugferdVersion == ZugferdVersion.ZugferdVersion2_0 ? "2p0" : "1.0"),
                    ("ConformanceLevel", "conformance level of the invoice", ZugferdConformanceLevel == ZugferdConformanceLevel.EN16931 ? "EN 16931" : ZugferdConformanceLevel.ToString().ToUpperInvariant()),
                };
                sb.Append($"<rdf:Description rdf:about=\"\" xmlns:fx=\"{ns}\">").Append(string.Concat(values.Select(v => $"<fx:{v.Item1}>{Esc(v.Item3)}</fx:{v.Item1}>"))).Append("</rdf:Description>\n")
                  .Append("<rdf:Description rdf:about=\"\" xmlns:pdfaExtension=\"http://www.aiim.org/pdfa/ns/extension/\" xmlns:pdfaSchema=\"http://www.aiim.org/pdfa/ns/schema#\" xmlns:pdfaProperty=\"http://www.aiim.org/pdfa/ns/property#\">")
                  .Append($"<pdfaExtension:schemas><rdf:Bag><rdf:li rdf:parseType=\"Resource\"><pdfaSchema:schema>Factur-X PDFA Extension Schema</pdfaSchema:schema><pdfaSchema:namespaceURI>{ns}</pdfaSchema:namespaceURI><pdfaSchema:prefix>fx</pdfaSchema:prefix><pdfaSchema:property><rdf:Seq>")
                  .Append(string.Concat(values.Select(v => $"<rdf:li rdf:parseType=\"Resource\"><pdfaProperty:name>{v.Item1}</pdfaProperty:name><pdfaProperty:valueType>Text</pdfaProperty:valueType><pdfaProperty:category>external</pdfaProperty:category><pdfaProperty:description>{v.Item2}</pdfaProperty:description></rdf:li>")))
                  .Append("</rdf:Seq></pdfaSchema:property></rdf:li></rdf:Bag></pdfaExtension:schemas></rdf:Description>\n");
            }
            return System.Text.Encoding.UTF8.GetBytes(sb.Append("</rdf:RDF>\n</x:xmpmeta>\n<?xpacket end=\"w\"?>").ToString());
        }

        /// <summary>PDFsharp writes its own XMP packet on every save: an incremental update (a new revision of that object, its xref
        /// section and a trailer pointing back with /Prev) puts the given metadata stream in its place.</summary>
        internal static byte[] ReplaceObject(byte[] pdf, int number, byte[] data)
        {
            var text = System.Text.Encoding.ASCII.GetString(pdf);
            int trailer = text.LastIndexOf("trailer"), startxref = text.LastIndexOf("startxref");
            var prev = text.Substring(startxref + 9).Trim().Split('\r', '\n')[0];
            var dict = text.Substring(trailer + 7, text.LastIndexOf(">>", startxref) - trailer - 7).Trim() + "/Prev " + prev + ">>";
            var ms = new MemoryStream();
            void Write(string s) { var b = System.Text.Encoding.ASCII.GetBytes(s); ms.Write(b, 0, b.Length); }
            ms.Write(pdf, 0, pdf.Length);
            Write("\n");
            var offset = ms.Length;
            Write($"{number} 0 obj\n<</Type/Metadata/Subtype/XML/Length {data.Length}>>\nstream\n");
            ms.Write(data, 0, data.Length);
            Write("\nendstream\nendobj\n");
            var xref = ms.Length;
            Write($"xref\n0 1\n0000000000 65535 f \n{number} 1\n{offset:D10} 00000 n \ntrailer\n{dict}\nstartxref\n{xref}\n%%EOF\n");
            return ms.ToArray();
        }
    }

    public class PdfDocumentInformation
    {
        private readonly Sharp.PdfDocument _doc;
        internal PdfDocumentInformation(Sharp.PdfDocument doc) { _doc = doc; CustomMetadata = new CustomMetadataCollection(doc); }
        public string Title { get => _doc.Info.Title; set => _doc.Info.Title = value; }
        public string Author { get => _doc.Info.Author; set => _doc.Info.Author = value; }
        public string Subject { get => _doc.Info.Subject; set => _doc.Info.Subject = value; }
        public string Keywords { get => _doc.Info.Keywords; set => _doc.Info.Keywords = value; }
        public string Creator { get => _doc.Info.Creator; set => _doc.Info.Creator = value; }
        public CustomMetadataCollection CustomMetadata { get; }
    }

    /// <summary>Custom entries of the document information dictionary.</summary>
    public class CustomMetadataCollection
    {
        private readonly Sharp.PdfDocument _doc;
        internal CustomMetadataCollection(Sharp.PdfDocument doc) { _doc = doc; }
        public string this[string key]
        {
            get => _doc.Info.Elements.GetString("/" + key);
            set => _doc.Info.Elements.SetString("/" + key, value ?? "");
        }
        public bool ContainsKey(string key) => _doc.Info.Elements.ContainsKey("/" + key);
        public void Remove(string key) => _doc.Info.Elements.Remove("/" + key);
    }
}

namespace Syncfusion.Pdf.Graphics
{
    public enum PdfBlendMode { Normal, Multiply, Screen, Overlay, Darken, Lighten }
    public enum PdfFontFamily { Helvetica, Courier, TimesRoman, Symbol, ZapfDingbats }
    public enum PdfFontStyle { Regular = 0, Bold = 1, Italic = 2, Underline = 4, Strikeout = 8 }

    public abstract class PdfImage
    {
        internal abstract XImage Image { get; }
        public float Width => (float)Image.PointWidth;
        public float Height => (float)Image.PointHeight;
    }

    /// <summary>A raster image for drawing on a page.</summary>
    public class PdfBitmap : PdfImage
    {
        private readonly XImage _image;
        internal override XImage Image => _image;
        public PdfBitmap(string path) { _image = XImage.FromFile(path); }
        public PdfBitmap(Stream stream) { _image = XImage.FromStream(stream); }
        public PdfBitmap(System.Drawing.Image image)
        {
            var ms = new MemoryStream();
            image.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
            ms.Position = 0;
            _image = XImage.FromStream(ms);
        }
    }

    public struct PdfColor
    {
        public PdfColor(byte r, byte g, byte b) { R = r; G = g; B = b; }
        public PdfColor(Color c) : this(c.R, c.G, c.B) { }
        public byte R { get; }
        public byte G { get; }
        public byte B { get; }
    }

    public abstract class PdfFont { public float Size { get; protected set; } }
    public class PdfStandardFont : PdfFont
    {
        public PdfStandardFont(PdfFontFamily family, float size) : this(family, size, PdfFontStyle.Regular) { }
        public PdfStandardFont(PdfFontFamily family, float size, PdfFontStyle style) { FontFamily = family; Size = size; Style = style; }
        public PdfFontFamily FontFamily { get; }
        public PdfFontStyle Style { get; }
    }

    public class PdfGraphicsState { internal XGraphicsState State; }

    /// <summary>A page (template) to draw onto other pages.</summary>
    public class PdfTemplate
    {
        internal PdfTemplate(byte[] pdf, int pageIndex) { Pdf = pdf; PageIndex = pageIndex; }
        internal byte[] Pdf { get; }
        internal int PageIndex { get; }
    }

    /// <summary>Drawing on a page (on a PDFsharp XGraphics).</summary>
    public partial class PdfGraphics : IDisposable
    {
        private readonly Sharp.PdfPage _page;
        private XGraphics _g;
        internal PdfGraphics(Sharp.PdfPage page) { _page = page; }
        private XGraphics G => _g ?? (_g = XGraphics.FromPdfPage(_page, XGraphicsPdfPageOptions.Append));

        public SizeF ClientSize => new SizeF((float)_page.Width.Point, (float)_page.Height.Point);

        public void DrawImage(PdfImage image, float x, float y) => G.DrawImage(image.Image, x, y);
        public void DrawImage(PdfImage image, float x, float y, float width, float height)
        {
            if (!_multiply) { G.DrawImage(image.Image, x, y, width, height); return; }
            // Multiply over a white page: the image shows where the page is empty and its content stays on top.
            Dispose();
            using (var under = XGraphics.FromPdfPage(_page, XGraphicsPdfPageOptions.Prepend)) under.DrawImage(image.Image, x, y, width, height);
        }
        public void DrawImage(PdfImage image, PointF point, SizeF size) => DrawImage(image, point.X, point.Y, size.Width, size.Height);

        /// <summary>Draws page <see cref="PdfTemplate.PageIndex"/> of the template's PDF as a form.</summary>
        public void DrawPdfTemplate(PdfTemplate template, PointF location, SizeF size)
        {
            var form = XPdfForm.FromStream(new MemoryStream(template.Pdf));
            form.PageIndex = template.PageIndex;
            G.DrawImage(form, location.X, location.Y, size.Width, size.Height);
        }

        private bool _multiply;
        public PdfGraphicsState Save() => new PdfGraphicsState { State = G.Save() };
        public void Restore(PdfGraphicsState state) { if (_g != null) _g.Restore(state.State); _multiply = false; }
        /// <summary>
        /// The empty body restores nothing, whereas Syncfusion's parameterless Restore goes back to
        /// the last saved graphics state.
        /// </summary>
        public void Restore() { }

        /// <summary>Transparency only changes the look; the stand-in draws opaque, Multiply images beneath the page's content.</summary>
        public void SetTransparency(float alphaPen, float alphaBrush, PdfBlendMode mode) { _multiply = mode == PdfBlendMode.Multiply; }
        public void SetTransparency(float alpha) { }

        public void Dispose() { _g?.Dispose(); _g = null; }
    }
}

namespace Syncfusion.Pdf.Interactive
{
    public enum PdfAttachmentRelationship { Source, Data, Alternative, Supplement, Unspecified }

    /// <summary>A file embedded in a PDF.</summary>
    public class PdfAttachment
    {
        public PdfAttachment(string fileName) { FileName = fileName; Data = File.Exists(fileName) ? File.ReadAllBytes(fileName) : new byte[0]; }
        public PdfAttachment(string fileName, byte[] data) { FileName = fileName; Data = data; }
        public PdfAttachment(string fileName, Stream stream)
        {
            FileName = fileName;
            using (var ms = new MemoryStream()) { stream.CopyTo(ms); Data = ms.ToArray(); }
        }
        public string FileName { get; set; }
        public byte[] Data { get; set; }
        public string Description { get; set; }
        public string MimeType { get; set; }
        /// <summary>
        /// The modification and creation dates are not written into the embedded file on save,
        /// whereas Syncfusion stores them in the file's parameters.
        /// </summary>
        public DateTime ModificationDate { get; set; }
        public DateTime CreationDate { get; set; }
        public PdfAttachmentRelationship Relationship { get; set; }
    }

    public class PdfAttachmentCollection : IEnumerable<PdfAttachment>
    {
        private readonly List<PdfAttachment> _items = new List<PdfAttachment>();
        private int _written;
        public int Count => _items.Count;
        public PdfAttachment this[int index] => _items[index];
        public int Add(PdfAttachment attachment) { _items.Add(attachment); return _items.Count - 1; }
        public void Remove(PdfAttachment attachment) => _items.Remove(attachment);
        internal void AddLoaded(PdfAttachment attachment) { _items.Add(attachment); _written++; }
        public IEnumerator<PdfAttachment> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        /// <summary>Embeds the attachments added since loading, each with its description and MIME type (the embedded file's
        /// /Subtype); <paramref name="associate"/> (PDF/A-3, or a loaded document with a catalog /AF) adds its /AFRelationship and
        /// lists it in the catalog's /AF. PDFsharp starts a new embedded-files tree, so a loaded document's files move into it.</summary>
        internal void WriteTo(Sharp.PdfDocument doc, bool associate = false)
        {
            var loaded = doc.Internals.Catalog.Elements.GetDictionary("/Names")?.Elements.GetDictionary("/EmbeddedFiles");
            associate |= doc.Internals.Catalog.Elements.ContainsKey("/AF");
            foreach (var a in _items.Skip(_written))
            {
                doc.AddEmbeddedFile(a.FileName, new MemoryStream(a.Data));
                var tree = (Sharp.PdfNameTreeNode)doc.Internals.Catalog.Elements.GetDictionary("/Names").Elements.GetDictionary("/EmbeddedFiles");
                if (loaded != null && loaded != tree) Keep(loaded, tree);
                loaded = null;
                var spec = (Sharp.PdfDictionary)tree.GetValue(a.FileName, false);
                if (!string.IsNullOrEmpty(a.Description)) spec.Elements.SetString("/Desc", a.Description);
                if (!string.IsNullOrEmpty(a.MimeType)) spec.Elements.GetDictionary("/EF").Elements.GetDictionary("/F").Elements.SetName("/Subtype", "/" + a.MimeType);
                if (!associate) continue;
                spec.Elements.SetName("/AFRelationship", "/" + a.Relationship);
                var af = doc.Internals.Catalog.Elements.GetArray("/AF");
                if (af == null) doc.Internals.Catalog.Elements["/AF"] = af = new Sharp.PdfArray(doc);
                af.Elements.Add(spec.Reference);
            }
            _written = _items.Count;
        }

        private static void Keep(Sharp.PdfDictionary node, Sharp.PdfNameTreeNode tree)
        {
            var names = node.Elements.GetArray("/Names");
            for (var i = 0; names != null && i < names.Elements.Count; i += 2) tree.AddName(names.Elements.GetString(i), names.Elements[i + 1]);
            var kids = node.Elements.GetArray("/Kids");
            for (var i = 0; kids != null && i < kids.Elements.Count; i++) Keep(kids.Elements.GetDictionary(i), tree);
        }
    }
}

namespace Syncfusion.Pdf.Parsing
{
    using Syncfusion.Pdf;
    using Letter = UglyToad.PdfPig.Content.Letter;

    /// <summary>A page of a loaded document; its text comes from PdfPig.</summary>
    public class PdfLoadedPage : PdfPageBase
    {
        private readonly PdfLoadedDocument _doc;
        private readonly int _index;
        internal PdfLoadedPage(PdfLoadedDocument doc, Sharp.PdfPage page, int index) : base(page) { _doc = doc; _index = index; }

        public string ExtractText()
        {
            using (var pig = UglyToad.PdfPig.PdfDocument.Open(_doc.Bytes))
                return pig.GetPage(_index + 1).Text;
        }

        /// <summary>With layout, one line per printed line: runs of letters drawn one after the other on one baseline, left to right
        /// (PdfPig, content order), gathered by baseline (within half the letter size) top to bottom; each line's runs left to right,
        /// their words (PdfPig's word extractor) one space apart. Text printed over other text stays after it, not woven into it.</summary>
        public string ExtractText(bool layout)
        {
            if (!layout) return ExtractText();
            using (var pig = UglyToad.PdfPig.PdfDocument.Open(_doc.Bytes))
            {
                var runs = new List<List<Letter>>();
                foreach (var letter in pig.GetPage(_index + 1).Letters)
                {
                    var last = runs.LastOrDefault()?.Last();
                    if (last != null && SameLine(last, letter) && letter.StartBaseLine.X >= last.StartBaseLine.X) runs.Last().Add(letter);
                    else runs.Add(new List<Letter> { letter });
                }
                var lines = new List<List<List<Letter>>>();
                foreach (var run in runs.OrderByDescending(r => r[0].StartBaseLine.Y))
                    if (lines.Count > 0 && SameLine(lines.Last()[0][0], run[0])) lines.Last().Add(run);
                    else lines.Add(new List<List<Letter>> { run });
                return string.Join(Environment.NewLine, lines.Select(l => string.Join(" ", l.OrderBy(r => r[0].StartBaseLine.X)
                    .SelectMany(r => UglyToad.PdfPig.Util.DefaultWordExtractor.Instance.GetWords(r)).Select(w => w.Text))));
            }
        }

        private static bool SameLine(Letter a, Letter b) => Math.Abs(a.StartBaseLine.Y - b.StartBaseLine.Y) < a.PointSize / 2;

        /// <summary>
        /// The template holds the page as loaded, so drawing done on it since loading is not part
        /// of the template.
        /// </summary>
        public PdfTemplate CreateTemplate() => new PdfTemplate(_doc.Bytes, _index);
    }

    public class PdfLoadedPageCollection : IEnumerable<PdfPageBase>
    {
        private readonly PdfLoadedDocument _doc;
        internal PdfLoadedPageCollection(PdfLoadedDocument doc) { _doc = doc; }
        public int Count => _doc.Inner.PageCount;
        public PdfPageBase this[int index] { get { var p = new PdfLoadedPage(_doc, _doc.Inner.Pages[index], index); _doc.Track(p); return p; } }
        public IEnumerator<PdfPageBase> GetEnumerator() { for (var i = 0; i < Count; i++) yield return this[i]; }
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>An existing PDF opened for reading and changing (PDFsharp, modify mode).</summary>
    public partial class PdfLoadedDocument : PdfDocumentBase
    {
        private readonly Sharp.PdfDocument _inner;
        internal override Sharp.PdfDocument Inner => _inner;
        internal byte[] Bytes { get; }

        public PdfLoadedDocument(string filePath) : this(File.ReadAllBytes(filePath)) { }
        /// <summary>
        /// The repair flag is ignored here and the file is opened as is, whereas Syncfusion tries
        /// to repair a damaged file.
        /// </summary>
        public PdfLoadedDocument(string filePath, bool openAndRepair) : this(filePath) { }
        public PdfLoadedDocument(Stream stream) : this(ReadAll(stream)) { }
        public PdfLoadedDocument(Stream stream, bool openAndRepair) : this(stream) { }
        public PdfLoadedDocument(byte[] data)
        {
            Bytes = data;
            _inner = SharpIO.PdfReader.Open(new MemoryStream(data), SharpIO.PdfDocumentOpenMode.Modify);
            Pages = new PdfLoadedPageCollection(this);
            DocumentInformation = new PdfDocumentInformation(_inner);
            var files = ReadAttachments(data);
            if (files.Count > 0) { Attachments = new PdfAttachmentCollection(); foreach (var f in files) Attachments.AddLoaded(f); }
            if (_inner.Internals.Catalog.Elements.ContainsKey("/AcroForm")) Form = new PdfLoadedForm(_inner);
            _xmp = (_inner.Internals.Catalog.Elements.GetObject("/Metadata") as Sharp.PdfDictionary)?.Stream?.UnfilteredValue;
        }

        /// <summary>The document's own XMP packet (a PDF/A file's pdfaid and invoice description), put back after PDFsharp's save.</summary>
        private readonly byte[] _xmp;

        public PdfLoadedPageCollection Pages { get; }
        public PdfDocumentInformation DocumentInformation { get; }
        /// <summary>The embedded files (null when the document has none, as the code expects).</summary>
        public PdfAttachmentCollection Attachments { get; private set; }
        public PdfLoadedForm Form { get; private set; }

        /// <summary>RemoveMetadata drops the XMP metadata and the document information when saving.</summary>
        public PdfCompressionOptions CompressionOptions { get; set; }

        public void CreateAttachment() { if (Attachments == null) Attachments = new PdfAttachmentCollection(); }

        public override void Save(string fileName) { using (var file = File.Create(fileName)) Save(file); }
        public override void Save(Stream stream)
        {
            var removeMetadata = CompressionOptions?.RemoveMetadata == true;
            if (removeMetadata) { _inner.Internals.Catalog.Elements.Remove("/Metadata"); _inner.Info.Elements.Clear(); }
            Attachments?.WriteTo(_inner);
            Form?.WriteTo(_inner);
            if (removeMetadata || _xmp == null) { base.Save(stream); return; }
            var pdf = new MemoryStream();
            base.Save(pdf);
            var bytes = PdfDocument.ReplaceObject(pdf.ToArray(), _inner.Internals.Catalog.Elements.GetReference("/Metadata").ObjectNumber, _xmp);
            stream.Write(bytes, 0, bytes.Length);
        }

        private static byte[] ReadAll(Stream s)
        {
            if (s.CanSeek) s.Position = 0;
            using (var ms = new MemoryStream()) { s.CopyTo(ms); return ms.ToArray(); }
        }

        private static List<PdfAttachment> ReadAttachments(byte[] data)
        {
            var list = new List<PdfAttachment>();
            using (var pig = UglyToad.PdfPig.PdfDocument.Open(data))
                if (pig.Advanced.TryGetEmbeddedFiles(out var files))
                    foreach (var f in files) list.Add(new PdfAttachment(f.Name, f.Bytes.ToArray()));
            return list;
        }
    }
}
