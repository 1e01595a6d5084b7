// Stand-in for the commercial Syncfusion WPF PDF viewer (assembly Syncfusion.PdfViewer.WPF). The page renderer is not rebuilt: the
// viewer keeps the loaded document, its page count, current page and zoom, and shows "Seite n / m"; exported page images are
// rendered with PDFtoImage (PDFium).
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Syncfusion.Pdf.Parsing;

namespace Syncfusion.Windows.PdfViewer
{
    public enum ZoomMode { Default, FitPage, FitWidth, Custom }
    public enum PdfRenderingEngine { Pdfium, SfPdf }

    public class ZoomEventArgs : EventArgs
    {
        public ZoomEventArgs(int oldZoom, int newZoom) { OldZoomFactor = oldZoom; NewZoomFactor = newZoom; }
        public int OldZoomFactor { get; }
        public int NewZoomFactor { get; }
    }

    public class ToolSettings { public bool IsIconVisible { get; set; } = true; public bool IsVisible { get; set; } = true; }

    /// <summary>Document view without toolbar.</summary>
    public class PdfDocumentView : ContentControl
    {
        private readonly TextBlock _status = new TextBlock { HorizontalAlignment = HorizontalAlignment.Center, VerticalAlignment = VerticalAlignment.Center };
        private PdfLoadedDocument _doc;
        private int _current = 1;
        private int _zoom = 100;

        public PdfDocumentView() { Content = _status; Background = Brushes.White; }

        public PdfLoadedDocument LoadedDocument => _doc;
        /// <summary>Document to show: a loaded document, a file path or a stream; null or an empty stream unloads.</summary>
        public object ItemSource { get => GetValue(ItemSourceProperty); set => SetValue(ItemSourceProperty, value); }
        public static readonly DependencyProperty ItemSourceProperty = DependencyProperty.Register(nameof(ItemSource), typeof(object), typeof(PdfDocumentView),
            new PropertyMetadata(null, (d, e) =>
            {
                var view = (PdfDocumentView)d;
                if (e.NewValue is PdfLoadedDocument doc) view.Load(doc);
                else if (e.NewValue is string path) view.Load(path);
                else if (e.NewValue is Stream stream && stream.Length > 0) view.Load(stream);
                else view.Unload();
            }));
        public int PageCount => _doc?.Pages.Count ?? 0;
        public int CurrentPageIndex { get => _current; private set { _current = value; _status.Text = PageCount == 0 ? "" : $"Seite {_current} / {PageCount}"; CurrentPageChanged?.Invoke(this, EventArgs.Empty); } }
        public bool CanGoToNextPage => _current < PageCount;
        public bool CanGoToPreviousPage => _current > 1;
        /// <summary>
        /// Setting ZoomMode here only stores it and leaves ZoomPercentage unchanged, while the
        /// Syncfusion viewer refits the pages to the page or width.
        /// </summary>
        public ZoomMode ZoomMode { get; set; }
        public int ZoomPercentage { get => _zoom; set => ZoomTo(value); }
        public int MinimumZoomPercentage { get; set; } = 10;
        public int MaximumZoomPercentage { get; set; } = 400;
        public PdfRenderingEngine RenderingEngine { get; set; }
        /// <summary>
        /// In this stub these feature switches only store their value and nothing reads them, while
        /// the Syncfusion viewer turns the matching text selection, search, bookmark, redaction,
        /// layer and toolbar features on or off.
        /// </summary>
        public bool IsTextSelectionEnabled { get; set; }
        public bool IsTextSearchEnabled { get; set; }
        public bool IsBookmarkEnabled { get; set; }
        public bool EnableRedactionTool { get; set; }
        public bool EnableLayers { get; set; }
        public bool ShowToolbar { get; set; }
        public ToolSettings ThumbnailSettings { get; } = new ToolSettings();
        public ToolSettings PageOrganizerSettings { get; } = new ToolSettings();
        public ToolSettings FormSettings { get; } = new ToolSettings();

        public event EventHandler DocumentLoaded;
        public event EventHandler CurrentPageChanged;
        public event EventHandler<ZoomEventArgs> ZoomChanged;
        public event ScrollChangedEventHandler ScrollChanged;


        public void Load(string filePath) => Load(new PdfLoadedDocument(filePath));
        public void Load(Stream stream) => Load(new PdfLoadedDocument(stream));
        public void Load(PdfLoadedDocument document)
        {
            _doc = document;
            CurrentPageIndex = PageCount > 0 ? 1 : 0;
            DocumentLoaded?.Invoke(this, EventArgs.Empty);
        }
        public void Unload() { _doc = null; CurrentPageIndex = 0; }

        public void GoToNextPage() { if (CanGoToNextPage) CurrentPageIndex = _current + 1; }
        public void GoToPreviousPage() { if (CanGoToPreviousPage) CurrentPageIndex = _current - 1; }
        public void GoToPageAtIndex(int pageIndex) { if (pageIndex >= 1 && pageIndex <= PageCount) CurrentPageIndex = pageIndex; }
        public void GoToFirstPage() => GoToPageAtIndex(1);
        public void GoToLastPage() => GoToPageAtIndex(PageCount);

        public void ZoomTo(int percentage)
        {
            var old = _zoom;
            _zoom = Math.Max(MinimumZoomPercentage, Math.Min(MaximumZoomPercentage, percentage));
            ZoomMode = ZoomMode.Custom;
            if (old != _zoom) ZoomChanged?.Invoke(this, new ZoomEventArgs(old, _zoom));
        }

        /// <summary>Searches the pages' text from the current page on; true when found (the page becomes current).</summary>
        public bool SearchNextText(string text)
        {
            for (var i = _current; i <= PageCount; i++)
                if (((PdfLoadedPage)_doc.Pages[i - 1]).ExtractText().IndexOf(text, StringComparison.CurrentCultureIgnoreCase) >= 0) { CurrentPageIndex = i; return true; }
            return false;
        }

        public BitmapSource ExportAsImage(int pageIndex) => ExportAsImage(pageIndex, pageIndex, 96, 96)[0];
        public BitmapSource[] ExportAsImage(int startPageIndex, int endPageIndex) => ExportAsImage(startPageIndex, endPageIndex, 96, 96);

        public BitmapSource[] ExportAsImage(int startPageIndex, int endPageIndex, float dpiX, float dpiY)
        {
            var count = Math.Max(0, Math.Min(endPageIndex, PageCount - 1) - startPageIndex + 1);
            var images = new BitmapSource[count];
            using (var pdf = new MemoryStream())
            {
                _doc.Save(pdf);
                for (var i = 0; i < count; i++)
                {
                    pdf.Position = 0;
                    using (var page = PDFtoImage.Conversion.ToImage(pdf, leaveOpen: true, page: startPageIndex + i, options: new PDFtoImage.RenderOptions(Dpi: (int)dpiX, BackgroundColor: SkiaSharp.SKColors.White)))
                    using (var bgra = page.Copy(SkiaSharp.SKColorType.Bgra8888))
                        images[i] = BitmapSource.Create(bgra.Width, bgra.Height, dpiX, dpiY, PixelFormats.Bgra32, null, bgra.Bytes, bgra.RowBytes);
                }
            }
            return images;
        }

        /// <summary>
        /// The stub has no scrolling page area, so nothing in it raises ScrollChanged unless a
        /// subclass calls this; the Syncfusion viewer raises the event as its pages scroll.
        /// </summary>
        protected void OnScrollChanged(ScrollChangedEventArgs e) => ScrollChanged?.Invoke(this, e);
    }

    /// <summary>The viewer with toolbar (the stand-in has none).</summary>
    public class PdfViewerControl : PdfDocumentView { }
}
