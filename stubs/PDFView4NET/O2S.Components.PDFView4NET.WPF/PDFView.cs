// Stand-in for the commercial O2S PDFView4NET (assembly O2S.Components.PDFView4NET.WPF): the document (PDFsharp) and a page view that
// keeps page, zoom and zoom mode and shows "Seite n / m" instead of the rendered page.
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Sharp = PdfSharp.Pdf;

namespace O2S.Components.PDFView4NET
{
    public enum PDFZoomMode { CustomZoom, FitToWidth, FitToHeight, FitToPage, Width100, ActualSize }

    /// <summary>A PDF document opened from FilePath. SerialNumber is only kept: the stand-in checks and unlocks nothing.</summary>
    public class PDFDocument : IDisposable
    {
        private Sharp.PdfDocument _doc;
        private string _filePath;

        public string SerialNumber { get; set; }

        /// <summary>Opening a file loads it (Nothing/empty closes the document).</summary>
        public string FilePath
        {
            get => _filePath;
            set
            {
                Close();
                _filePath = value;
                if (!string.IsNullOrEmpty(value))
                    _doc = PdfSharp.Pdf.IO.PdfReader.Open(new MemoryStream(File.ReadAllBytes(value)), PdfSharp.Pdf.IO.PdfDocumentOpenMode.Modify);
                Loaded?.Invoke(this, EventArgs.Empty);
            }
        }

        public int PageCount => _doc?.PageCount ?? 0;
        public bool IsLoaded => _doc != null;
        public event EventHandler Loaded;

        public void Save(string fileName) { if (_doc == null) throw new InvalidOperationException("No document loaded."); _doc.Save(fileName); }
        public void Save(Stream stream) { if (_doc == null) throw new InvalidOperationException("No document loaded."); _doc.Save(stream, false); }
        public void Close() { _doc?.Dispose(); _doc = null; }
        public void Dispose() => Close();
    }
}

namespace O2S.Components.PDFView4NET.WPF
{
    /// <summary>Page view of a PDFDocument: current page, zoom (percent) and zoom mode.</summary>
    public class PDFPageView : ContentControl
    {
        private readonly TextBlock _status = new TextBlock { HorizontalAlignment = HorizontalAlignment.Center, VerticalAlignment = VerticalAlignment.Center };
        private PDFDocument _document;
        private int _page;

        public PDFPageView() { Content = _status; Background = Brushes.White; }

        public PDFDocument Document
        {
            get => _document;
            set
            {
                if (_document != null) _document.Loaded -= OnLoaded;
                _document = value;
                if (_document != null) _document.Loaded += OnLoaded;
                OnLoaded(this, EventArgs.Empty);
            }
        }

        public int PageNumber { get => _page; set { if (_document != null && value >= 1 && value <= _document.PageCount) { _page = value; Show(); } } }
        public double Zoom { get; set; } = 100;
        public PDFZoomMode ZoomMode { get; set; } = PDFZoomMode.FitToWidth;

        public void GoToNextPage() => PageNumber = _page + 1;
        public void GoToPrevPage() => PageNumber = _page - 1;
        public void GoToFirstPage() => PageNumber = 1;
        public void GoToLastPage() => PageNumber = _document?.PageCount ?? 0;

        private void OnLoaded(object sender, EventArgs e) { _page = (_document?.PageCount ?? 0) > 0 ? 1 : 0; Show(); }
        private void Show() => _status.Text = _page == 0 ? "" : $"Seite {_page} / {_document.PageCount}";
    }
}

namespace O2S.Components.PDFView4NET.WPF.Controls
{
    /// <summary>Toolbar of the viewer (the stand-in has no buttons).</summary>
    public class PDFViewerToolbar : ToolBar { }
}
