// Stand-in for the List & Label preview-file API (evrilix.Reporting.PreviewFile), commercial and not served. Its binary preview
// format can't be had: this stand-in reads a plain-text preview instead, UTF-8, one page after the other, pages separated by a
// form feed (\f), each line of a page one line of print. ConvertTo writes those pages as PDF (PdfPig, A4, in the system's DejaVu
// Sans or Arial, else Helvetica, which holds no umlauts) or as text.
// Export options after the format ("PDF;PDF.Conformance=pdfa3u;…") are accepted and not applied. Append adds the pages of another
// preview file; Close writes a file opened writable (readOnly False) back.
using System;
using System.IO;
using System.Linq;
using UglyToad.PdfPig.Content;
using UglyToad.PdfPig.Core;
using UglyToad.PdfPig.Fonts.Standard14Fonts;
using UglyToad.PdfPig.Writer;

namespace evrilix.Reporting
{
    public class PreviewFile : IDisposable
    {
        private string[] _pages;
        private readonly string _fileName;
        private readonly bool _readOnly;

        /// <summary>Opens the preview file (it must exist).</summary>
        public PreviewFile(string fileName) : this(fileName, true) { }

        public PreviewFile(string fileName, bool readOnly)
        {
            if (!File.Exists(fileName)) throw new FileNotFoundException("Preview file not found", fileName);
            _pages = File.ReadAllText(fileName).Replace("\r\n", "\n").Split('\f');
            _fileName = fileName;
            _readOnly = readOnly;
        }

        public void Append(PreviewFile other)
        {
            if (_readOnly) throw new InvalidOperationException("Preview file is read-only: " + _fileName);
            _pages = _pages.Concat(other._pages).ToArray();
        }

        /// <summary>Format from the extension: .pdf gives PDF, anything else text.</summary>
        public void ConvertTo(string fileName) =>
            ConvertTo(fileName, string.Equals(Path.GetExtension(fileName), ".pdf", StringComparison.OrdinalIgnoreCase) ? "PDF" : "TXT");

        public int PageCount => _pages?.Length ?? 0;

        /// <summary>Writes the pages to <paramref name="fileName"/>: format "PDF" or "TXT", then options separated by ';'.</summary>
        public void ConvertTo(string fileName, string format)
        {
            if (_pages == null) throw new ObjectDisposedException(nameof(PreviewFile));
            var kind = (format ?? "").Split(';')[0].Trim().ToUpperInvariant();
            if (kind == "TXT") { File.WriteAllText(fileName, string.Join("\f", _pages)); return; }
            if (kind != "PDF") throw new NotSupportedException("Export format not supported: " + format);

            WritePdf(_pages, fileName);
        }

        internal static void WritePdf(string[] pages, string fileName)
        {
            var builder = new PdfDocumentBuilder();
            var ttf = new[] { "/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf", Environment.ExpandEnvironmentVariables(@"%WINDIR%\Fonts\arial.ttf") }.FirstOrDefault(File.Exists);
            var font = ttf != null ? builder.AddTrueTypeFont(File.ReadAllBytes(ttf)) : builder.AddStandard14Font(Standard14Font.Helvetica);
            foreach (var page in pages)
            {
                var pdfPage = builder.AddPage(PageSize.A4);
                var y = 800.0;
                foreach (var line in page.Split('\n').Select(l => l.TrimEnd()))
                {
                    if (line.Length > 0) pdfPage.AddText(line, 10, new PdfPoint(40, y), font);
                    y -= 14;
                }
            }
            File.WriteAllBytes(fileName, builder.Build());
        }

        public void Close()
        {
            if (_pages != null && !_readOnly) File.WriteAllText(_fileName, string.Join("\f", _pages));
            _pages = null;
        }
        public void Dispose() { _pages = null; }
    }
}
