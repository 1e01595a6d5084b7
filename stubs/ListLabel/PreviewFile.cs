// Stand-in for the List & Label preview-file API (evrilix.Reporting.PreviewFile), commercial and not served. Its binary preview
// format can't be had: this stand-in reads a plain-text preview instead, UTF-8, one page after the other, pages separated by a
// form feed (\f), each line of a page one line of print. ConvertTo writes those pages as PDF (PdfPig, A4, in the system's DejaVu
// Sans or Arial, else Helvetica, which holds no umlauts) or as text.
// Export options after the format ("PDF;PDF.Conformance=pdfa3u;…") are accepted and not applied.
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

        /// <summary>Opens the preview file (it must exist).</summary>
        public PreviewFile(string fileName)
        {
            if (!File.Exists(fileName)) throw new FileNotFoundException("Preview file not found", fileName);
            _pages = File.ReadAllText(fileName).Replace("\r\n", "\n").Split('\f');
        }

        public int PageCount => _pages?.Length ?? 0;

        /// <summary>Writes the pages to <paramref name="fileName"/>: format "PDF" or "TXT", then options separated by ';'.</summary>
        public void ConvertTo(string fileName, string format)
        {
            if (_pages == null) throw new ObjectDisposedException(nameof(PreviewFile));
            var kind = (format ?? "").Split(';')[0].Trim().ToUpperInvariant();
            if (kind == "TXT") { File.WriteAllText(fileName, string.Join("\f", _pages)); return; }
            if (kind != "PDF") throw new NotSupportedException("Export format not supported: " + format);

            var builder = new PdfDocumentBuilder();
            var ttf = new[] { "/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf", Environment.ExpandEnvironmentVariables(@"%WINDIR%\Fonts\arial.ttf") }.FirstOrDefault(File.Exists);
            var font = ttf != null ? builder.AddTrueTypeFont(File.ReadAllBytes(ttf)) : builder.AddStandard14Font(Standard14Font.Helvetica);
            foreach (var page in _pages)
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

        public void Close() { _pages = null; }
        public void Dispose() { _pages = null; }
    }
}
