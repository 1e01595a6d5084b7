// Stand-in for the commercial Aspose.PDF library (not the original): document, pages, licence, page operators and the
// content editor that 090 ProfiBuchen calls. Pages are read with PdfPig; markups are drawn into the saved file with PDFsharp.
// No licence is accepted: there is no key, so SetLicense always refuses and the library stays unlicensed.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Aspose.Pdf.Operators;
using Aspose.Pdf.Text;
using Pig = UglyToad.PdfPig;
using PigTokens = UglyToad.PdfPig.Tokens;

namespace Aspose.Pdf
{
    /// <summary>Licence of the library: every licence is refused (no key exists for the stand-in).</summary>
    public class License
    {
        public void SetLicense(Stream licenseStream)
        {
            throw new InvalidOperationException("Aspose.PDF: die Lizenz ist ungültig.");
        }
    }

    /// <summary>A rectangle in PDF user space (lower left, upper right).</summary>
    public class Rectangle
    {
        public Rectangle(double llx, double lly, double urx, double ury, bool normalizeCoordinates = true)
        {
            if (normalizeCoordinates)
            {
                LLX = Math.Min(llx, urx); URX = Math.Max(llx, urx);
                LLY = Math.Min(lly, ury); URY = Math.Max(lly, ury);
            }
            else
            {
                LLX = llx; LLY = lly; URX = urx; URY = ury;
            }
        }

        public double LLX { get; }
        public double LLY { get; }
        public double URX { get; }
        public double URY { get; }
        public double Width => URX - LLX;
        public double Height => URY - LLY;

        internal bool Contains(double x, double y) => x >= LLX && x <= URX && y >= LLY && y <= URY;
    }

    /// <summary>A PDF document held in memory; its pages are read with PdfPig.</summary>
    public class Document : IDisposable
    {
        internal readonly byte[] Bytes;
        internal readonly Pig.PdfDocument Pig;

        public Document(Stream input)
        {
            var ms = new MemoryStream();
            if (input.CanSeek) input.Position = 0;
            input.CopyTo(ms);
            Bytes = ms.ToArray();
            Pig = UglyToad.PdfPig.PdfDocument.Open(Bytes);
            Pages = new PageCollection(this);
        }

        public Document(string fileName) : this(new MemoryStream(File.ReadAllBytes(fileName))) { }

        public PageCollection Pages { get; }

        public void Dispose() => Pig.Dispose();
    }

    /// <summary>The pages of a document, numbered from 1.</summary>
    public class PageCollection : IEnumerable<Page>
    {
        private readonly List<Page> _pages = new List<Page>();

        internal PageCollection(Document document)
        {
            for (int n = 1; n <= document.Pig.NumberOfPages; n++) _pages.Add(new Page(document, n));
        }

        public int Count => _pages.Count;

        public Page this[int number] => _pages[number - 1];

        public void Accept(TextFragmentAbsorber absorber) { foreach (var page in _pages) absorber.Visit(page); }

        public void Accept(TextAbsorber absorber) { foreach (var page in _pages) absorber.Visit(page); }

        public IEnumerator<Page> GetEnumerator() => _pages.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>One page: its box, text lines, content operators and image resources.</summary>
    public class Page
    {
        private readonly Document _document;
        private List<TextLine> _lines;

        internal Page(Document document, int number)
        {
            _document = document;
            Number = number;
            var page = document.Pig.GetPage(number);
            Rect = new Rectangle(0, 0, page.Width, page.Height);
        }

        public int Number { get; }

        public Rectangle Rect { get; }

        public Resources Resources => new Resources(_document, _document.Pig.GetPage(Number));

        /// <summary>The operators of the page's content stream, in order.</summary>
        public IEnumerable<Operator> Contents => _document.Pig.GetPage(Number).Operations.Select(Operator.From).ToList();

        public void Accept(TextFragmentAbsorber absorber) => absorber.Visit(this);

        public void Accept(TextAbsorber absorber) => absorber.Visit(this);

        /// <summary>The page's letters as lines (top to bottom), each a run of letters left to right.</summary>
        internal List<TextLine> Lines => _lines ??= TextLine.Read(this, _document.Pig.GetPage(Number));
    }

    /// <summary>The resources of a page (only its images are read).</summary>
    public class Resources
    {
        internal Resources(Document document, Pig.Content.Page page)
        {
            Images = new XImageCollection(document, page);
        }

        public XImageCollection Images { get; }
    }

    /// <summary>An image XObject of a page, with its size in samples.</summary>
    public class XImage
    {
        public string Name { get; internal set; }
        public int Width { get; internal set; }
        public int Height { get; internal set; }
    }

    /// <summary>The image XObjects of a page's resources, by name.</summary>
    public class XImageCollection
    {
        private readonly Dictionary<string, XImage> _images = new Dictionary<string, XImage>();

        internal XImageCollection(Document document, Pig.Content.Page page)
        {
            var scanner = document.Pig.Structure;
            PigTokens.DictionaryToken Resolve(PigTokens.IToken token)
            {
                if (token is PigTokens.IndirectReferenceToken r) token = scanner.GetObject(r.Data).Data;
                if (token is PigTokens.StreamToken s) return s.StreamDictionary;
                return token as PigTokens.DictionaryToken;
            }

            var resources = page.Dictionary.TryGet(PigTokens.NameToken.Resources, out var res) ? Resolve(res) : null;
            var xobjects = resources != null && resources.TryGet(PigTokens.NameToken.Xobject, out var xo) ? Resolve(xo) : null;
            if (xobjects == null) return;
            foreach (var entry in xobjects.Data)
            {
                var dict = Resolve(entry.Value);
                if (dict == null || !dict.TryGet(PigTokens.NameToken.Subtype, out var sub) || !(sub is PigTokens.NameToken n) || n.Data != "Image") continue;
                int Number(PigTokens.NameToken key) => dict.TryGet(key, out var v) && Resolve2(v) is PigTokens.NumericToken num ? num.Int : 0;
                PigTokens.IToken Resolve2(PigTokens.IToken t) => t is PigTokens.IndirectReferenceToken ir ? scanner.GetObject(ir.Data).Data : t;
                _images[entry.Key] = new XImage { Name = entry.Key, Width = Number(PigTokens.NameToken.Width), Height = Number(PigTokens.NameToken.Height) };
            }
        }

        public string[] Names => _images.Keys.ToArray();

        public XImage this[string name] => _images[name];
    }
}

namespace Aspose.Pdf.Operators
{
    /// <summary>An operator of a page's content stream; the ones that 090 reads have classes of their own.</summary>
    public class Operator
    {
        internal static Operator From(UglyToad.PdfPig.Graphics.Operations.IGraphicsStateOperation op)
        {
            switch (op)
            {
                case UglyToad.PdfPig.Graphics.Operations.SpecialGraphicsState.Push _: return new GSave();
                case UglyToad.PdfPig.Graphics.Operations.SpecialGraphicsState.Pop _: return new GRestore();
                case UglyToad.PdfPig.Graphics.Operations.SpecialGraphicsState.ModifyCurrentTransformationMatrix cm:
                    return new ConcatenateMatrix(new Matrix(cm.Value[0], cm.Value[1], cm.Value[2], cm.Value[3], cm.Value[4], cm.Value[5]));
                case UglyToad.PdfPig.Graphics.Operations.InvokeNamedXObject x: return new Do(x.Name.Data);
                default: return new Operator();
            }
        }
    }

    /// <summary>q</summary>
    public class GSave : Operator { }

    /// <summary>Q</summary>
    public class GRestore : Operator { }

    /// <summary>cm</summary>
    public class ConcatenateMatrix : Operator
    {
        public ConcatenateMatrix(Matrix matrix) { Matrix = matrix; }
        public Matrix Matrix { get; }
    }

    /// <summary>Do</summary>
    public class Do : Operator
    {
        public Do(string name) { Name = name; }
        public string Name { get; }
    }
}

namespace Aspose.Pdf
{
    /// <summary>A transformation matrix [A B C D E F].</summary>
    public class Matrix
    {
        public Matrix(double a, double b, double c, double d, double e, double f) { A = a; B = b; C = c; D = d; E = e; F = f; }
        public double A { get; }
        public double B { get; }
        public double C { get; }
        public double D { get; }
        public double E { get; }
        public double F { get; }
    }
}

namespace Aspose.Pdf.Facades
{
    /// <summary>Edits a document's content: markups (drawn as translucent boxes) and saving.</summary>
    public class PdfContentEditor : IDisposable
    {
        private readonly Document _document;
        private readonly List<(System.Drawing.Rectangle Rect, int Page, System.Drawing.Color Color)> _markups = new List<(System.Drawing.Rectangle, int, System.Drawing.Color)>();

        public PdfContentEditor(Document document) { _document = document; }

        /// <summary>Marks an area of a page (PDF user space: x, y of the lower left corner, width, height).</summary>
        public void CreateMarkup(System.Drawing.Rectangle rect, string contents, int type, int page, System.Drawing.Color color)
        {
            _markups.Add((rect, page, color));
        }

        /// <summary>Writes the document with its markups.</summary>
        public void Save(Stream output)
        {
            using (var doc = PdfSharp.Pdf.IO.PdfReader.Open(new MemoryStream(_document.Bytes), PdfSharp.Pdf.IO.PdfDocumentOpenMode.Modify))
            {
                foreach (var group in _markups.GroupBy(m => m.Page))
                {
                    var page = doc.Pages[group.Key - 1];
                    using (var gfx = PdfSharp.Drawing.XGraphics.FromPdfPage(page, PdfSharp.Drawing.XGraphicsPdfPageOptions.Append))
                    {
                        foreach (var m in group)
                        {
                            var brush = new PdfSharp.Drawing.XSolidBrush(PdfSharp.Drawing.XColor.FromArgb(96, m.Color.R, m.Color.G, m.Color.B));
                            // PDF user space counts y from the bottom, XGraphics from the top
                            gfx.DrawRectangle(brush, m.Rect.X, page.Height.Point - m.Rect.Y - m.Rect.Height, m.Rect.Width, m.Rect.Height);
                        }
                    }
                }
                doc.Save(output, false);
            }
        }

        public void Dispose() { }
    }
}
