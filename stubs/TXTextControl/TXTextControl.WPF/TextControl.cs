// Stand-in for the commercial TX Text Control for WPF (assembly TXTextControl.WPF): the called members only. The editor is a WPF
// RichTextBox; RTF and plain text are loaded and saved through WPF's own RTF support; other formats (Word, PDF) are not read.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Markup;
using System.Windows.Media;

[assembly: XmlnsDefinition("http://schemas.textcontrol.com/wpf", "TXTextControl.WPF")]

namespace TXTextControl
{
    public enum StringStreamType { RichTextFormat, HTMLFormat, PlainText, XMLFormat, InternalFormat, InternalUnicodeFormat, CSSFormat }
    public enum StreamType { All = -1, RichTextFormat = 1, HTMLFormat = 2, PlainText = 4, MSWord = 8, WordprocessingML = 16, AdobePDF = 32, InternalFormat = 64, XMLFormat = 128, PlainAnsiText = 256 }
    public enum MeasuringUnit { Twips, CentiInch, Inch, Millimeter, Centimeter, Point }

    public class PageSize { public PageSize(double w, double h) { Width = w; Height = h; } public double Width { get; set; } public double Height { get; set; } }
    public class PageMargins { public double Left { get; set; } = 25; public double Top { get; set; } = 25; public double Right { get; set; } = 25; public double Bottom { get; set; } = 25; }

    /// <summary>Page format of a section, in the control's PageUnit (A4 by default).</summary>
    public class SectionFormat
    {
        public PageSize PageSize { get; set; } = new PageSize(210, 297);
        public PageMargins PageMargins { get; set; } = new PageMargins();
    }

    public class Section { public SectionFormat Format { get; } = new SectionFormat(); }
    /// <summary>
    /// Only one section ever exists here: Count is fixed at 1 and GetItem always returns the same
    /// section, unlike TX Text Control, which counts the document's sections.
    /// </summary>
    public class SectionCollection { private readonly Section _s = new Section(); public Section GetItem() => _s; public int Count => 1; }

    public class Page { public int Number { get; internal set; } public int Start { get; internal set; } public int Length { get; internal set; } public System.Drawing.Rectangle Bounds { get; internal set; } }

    /// <summary>The pages; the editor has no pagination, so the whole text is page 1 (indexing is 1-based).</summary>
    public class PageCollection
    {
        private readonly List<Page> _pages;
        internal PageCollection(List<Page> pages) { _pages = pages; }
        public int Count => _pages.Count;
        public Page this[int number] => _pages[number - 1];
        /// <summary>The page of the input position (the editor has no pagination: page 1).</summary>
        public Page GetItem() => _pages[0];
    }

    public class Line { public int Page { get; internal set; } = 1; public int Start { get; internal set; } }
    /// <summary>
    /// Both overloads return a new line on page 1 at position 0 and ignore the location, unlike TX
    /// Text Control, which returns the line at that point or at the input position.
    /// </summary>
    public class LineCollection { public Line GetItem(System.Drawing.Point location) => new Line(); public Line GetItem() => new Line(); }

    public class ParagraphFormat { public int LineSpacing { get; set; } = 100; }

    /// <summary>The selection (character positions are 0-based, as in the control).</summary>
    public class Selection
    {
        private readonly TXTextControl.WPF.TextControl _owner;
        internal Selection(TXTextControl.WPF.TextControl owner) { _owner = owner; }

        private TextPointer At(int offset)
        {
            var p = _owner.Document.ContentStart;
            var pos = p.GetPositionAtOffset(0, LogicalDirection.Forward);
            var count = 0;
            while (pos != null && count < offset)
            {
                if (pos.GetPointerContext(LogicalDirection.Forward) == TextPointerContext.Text)
                {
                    var run = pos.GetTextRunLength(LogicalDirection.Forward);
                    if (count + run >= offset) return pos.GetPositionAtOffset(offset - count);
                    count += run;
                }
                pos = pos.GetNextContextPosition(LogicalDirection.Forward);
            }
            return pos ?? _owner.Document.ContentEnd;
        }

        private int OffsetOf(TextPointer target) => new TextRange(_owner.Document.ContentStart, target).Text.Length;

        public int Start
        {
            get => OffsetOf(_owner.WpfSelection.Start);
            set { var p = At(value); _owner.WpfSelection.Select(p, p); }
        }

        public int Length
        {
            get => _owner.WpfSelection.Text.Length;
            set => _owner.WpfSelection.Select(_owner.WpfSelection.Start, At(Start + value));
        }

        public string Text { get => _owner.WpfSelection.Text; set => _owner.WpfSelection.Text = value ?? ""; }

        public string FontName
        {
            get => (_owner.WpfSelection.GetPropertyValue(TextElement.FontFamilyProperty) as FontFamily)?.Source;
            set => _owner.WpfSelection.ApplyPropertyValue(TextElement.FontFamilyProperty, new FontFamily(value));
        }

        public int FontSize
        {
            get => _owner.WpfSelection.GetPropertyValue(TextElement.FontSizeProperty) is double d ? (int)Math.Round(d * 72 / 96) : 0;
            set => _owner.WpfSelection.ApplyPropertyValue(TextElement.FontSizeProperty, value * 96.0 / 72);
        }

        public System.Drawing.Color ForeColor
        {
            get => ToDrawing(_owner.WpfSelection.GetPropertyValue(TextElement.ForegroundProperty));
            set => _owner.WpfSelection.ApplyPropertyValue(TextElement.ForegroundProperty, new SolidColorBrush(Color.FromArgb(value.A, value.R, value.G, value.B)));
        }

        public System.Drawing.Color TextBackColor
        {
            get => ToDrawing(_owner.WpfSelection.GetPropertyValue(TextElement.BackgroundProperty));
            set => _owner.WpfSelection.ApplyPropertyValue(TextElement.BackgroundProperty, new SolidColorBrush(Color.FromArgb(value.A, value.R, value.G, value.B)));
        }

        private static System.Drawing.Color ToDrawing(object brush)
            => brush is SolidColorBrush b ? System.Drawing.Color.FromArgb(b.Color.A, b.Color.R, b.Color.G, b.Color.B) : System.Drawing.Color.Empty;

        /// <summary>Replaces the selection with the given content.</summary>
        public void Load(string text, StringStreamType type)
        {
            using (var ms = new MemoryStream(Encoding.UTF8.GetBytes(text ?? "")))
                _owner.WpfSelection.Load(ms, TXTextControl.WPF.TextControl.DataFormatOf(type));
        }
    }

    /// <summary>A table inserted at the input position (a WPF table of empty cells).</summary>
    public class TableCollection
    {
        private readonly TXTextControl.WPF.TextControl _owner;
        internal TableCollection(TXTextControl.WPF.TextControl owner) { _owner = owner; }
        public int Count { get; private set; }

        public bool Add(int rows, int columns) => Add(rows, columns, Count + 1);

        public bool Add(int rows, int columns, int id)
        {
            if (rows < 1 || columns < 1) return false;
            var table = new System.Windows.Documents.Table { CellSpacing = 0, BorderBrush = System.Windows.Media.Brushes.Black, BorderThickness = new Thickness(1) };
            for (var c = 0; c < columns; c++) table.Columns.Add(new TableColumn());
            var group = new TableRowGroup();
            for (var r = 0; r < rows; r++)
            {
                var row = new TableRow();
                for (var c = 0; c < columns; c++)
                    row.Cells.Add(new TableCell(new Paragraph()) { BorderBrush = System.Windows.Media.Brushes.Black, BorderThickness = new Thickness(0.5) });
                group.Rows.Add(row);
            }
            table.RowGroups.Add(group);
            var at = _owner.WpfSelection.Start.Paragraph;
            if (at != null) _owner.Document.Blocks.InsertAfter(at, table); else _owner.Document.Blocks.Add(table);
            Count++;
            return true;
        }
    }

    public enum ImageSaveMode { Auto, SaveAsData, SaveAsFileReference }

    /// <summary>An image to insert (file and display scaling in percent).</summary>
    public class Image
    {
        public Image(string fileName, int filterIndex) { FileName = fileName; FilterIndex = filterIndex; }
        public string FileName { get; }
        public int FilterIndex { get; }
        public ImageSaveMode SaveMode { get; set; }
        public bool Sizeable { get; set; }
        public bool Moveable { get; set; }
        public int HorizontalScaling { get; set; } = 100;
        public int VerticalScaling { get; set; } = 100;
        public int ExportFilterIndex { get; set; }
    }

    /// <summary>Images of the text: inserted as WPF images (read into memory, so the file may be deleted afterwards).</summary>
    public class ImageCollection
    {
        private readonly TXTextControl.WPF.TextControl _owner;
        internal ImageCollection(TXTextControl.WPF.TextControl owner) { _owner = owner; }
        public int Count { get; private set; }

        public bool Add(Image image, int textPosition)
        {
            var bitmap = new System.Windows.Media.Imaging.BitmapImage();
            bitmap.BeginInit();
            bitmap.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad;
            bitmap.UriSource = new Uri(Path.GetFullPath(image.FileName));
            bitmap.EndInit();
            var element = new System.Windows.Controls.Image
            {
                Source = bitmap, Stretch = System.Windows.Media.Stretch.Fill,
                Width = bitmap.Width * image.HorizontalScaling / 100.0, Height = bitmap.Height * image.VerticalScaling / 100.0
            };
            _owner.Selection.Start = textPosition;
            new InlineUIContainer(element, _owner.WpfSelection.Start);
            Count++;
            return true;
        }
    }

    public interface IFormattedText
    {
        Selection Selection { get; }
    }

    public class TextPartCollection
    {
        private readonly TXTextControl.WPF.TextControl _owner;
        internal TextPartCollection(TXTextControl.WPF.TextControl owner) { _owner = owner; }
        /// <summary>The text part with the input position: the main text.</summary>
        public IFormattedText GetItem() => _owner;
    }
}

namespace TXTextControl.WPF
{
    using TXTextControl;

    /// <summary>
    /// The bar is an empty toolbar with no buttons of its own, unlike TX Text Control, whose button
    /// bar linked to a text control shows formatting buttons.
    /// </summary>
    public class ButtonBar : ToolBar { }
    /// <summary>
    /// ZoomValue is a plain stored number here; it is not tied to the text control's ZoomFactor,
    /// unlike TX Text Control's status bar, which shows and sets the zoom.
    /// </summary>
    public class StatusBar : System.Windows.Controls.Primitives.StatusBar { public int ZoomValue { get; set; } }
    /// <summary>Units of the ruler bar (the WPF controls' own enumeration).</summary>
    public enum MeasuringUnit { Twips, CentiInch, Inch, Millimeter, Centimeter, Point }

    /// <summary>
    /// Draws no ruler and has no template, unlike TX Text Control's ruler bar; Orientation and
    /// RulerUnit are only stored.
    /// </summary>
    public class RulerBar : Control
    {
        public Orientation Orientation { get; set; }
        public MeasuringUnit RulerUnit { get; set; }
    }
    public class WordProcessorPanel : Control { }

    /// <summary>The word processor control on a WPF RichTextBox.</summary>
    public class TextControl : RichTextBox, IFormattedText
    {
        public TextControl()
        {
            Selection = new TXTextControl.Selection(this);
            TextParts = new TextPartCollection(this);
            TextChanged += (s, e) => Changed?.Invoke(this, EventArgs.Empty);
            SelectionChanged += (s, e) => InputPositionChanged?.Invoke(this, EventArgs.Empty);
        }

        public static readonly DependencyProperty ButtonBarProperty = DependencyProperty.Register(nameof(ButtonBar), typeof(ButtonBar), typeof(TextControl));
        public ButtonBar ButtonBar { get => (ButtonBar)GetValue(ButtonBarProperty); set => SetValue(ButtonBarProperty, value); }
        public static readonly DependencyProperty RulerBarProperty = DependencyProperty.Register(nameof(RulerBar), typeof(RulerBar), typeof(TextControl));
        public RulerBar RulerBar { get => (RulerBar)GetValue(RulerBarProperty); set => SetValue(RulerBarProperty, value); }
        public static readonly DependencyProperty VerticalRulerBarProperty = DependencyProperty.Register(nameof(VerticalRulerBar), typeof(RulerBar), typeof(TextControl));
        public RulerBar VerticalRulerBar { get => (RulerBar)GetValue(VerticalRulerBarProperty); set => SetValue(VerticalRulerBarProperty, value); }
        public static readonly DependencyProperty StatusBarProperty = DependencyProperty.Register(nameof(StatusBar), typeof(StatusBar), typeof(TextControl));
        public StatusBar StatusBar { get => (StatusBar)GetValue(StatusBarProperty); set => SetValue(StatusBarProperty, value); }

        public List<Control> Panels { get; } = new List<Control>();
        public bool ReadOnlySelection { get; set; }
        public new TXTextControl.Selection Selection { get; }
        internal TextSelection WpfSelection => base.Selection;
        TXTextControl.Selection IFormattedText.Selection => Selection;
        public TextPartCollection TextParts { get; }
        public SectionCollection Sections { get; } = new SectionCollection();
        /// <summary>Page size and margins of the (first) section, in PageUnit.</summary>
        public PageSize PageSize { get => Sections.GetItem().Format.PageSize; set => Sections.GetItem().Format.PageSize = value; }
        public PageMargins PageMargins { get => Sections.GetItem().Format.PageMargins; set => Sections.GetItem().Format.PageMargins = value; }
        public TableCollection Tables => _tables ?? (_tables = new TableCollection(this));
        public ImageCollection Images => _images ?? (_images = new ImageCollection(this));
        private ImageCollection _images;
        private TableCollection _tables;
        public LineCollection Lines { get; } = new LineCollection();
        /// <summary>
        /// Nothing reads this object, so setting LineSpacing changes no paragraph, unlike TX Text
        /// Control, where input format values are applied to the text.
        /// </summary>
        public ParagraphFormat InputFormat { get; } = new ParagraphFormat();
        /// <summary>
        /// Only stored: changing it converts no page size or margin values, unlike TX Text Control,
        /// where page values are given in the current unit.
        /// </summary>
        public TXTextControl.MeasuringUnit PageUnit { get; set; } = TXTextControl.MeasuringUnit.Millimeter;
        public string SpellChecker { get; set; }
        public bool IsSpellCheckingEnabled { get => SpellCheck.IsEnabled; set => SpellCheck.IsEnabled = value; }
        /// <summary>
        /// Does nothing here, unlike TX Text Control, which opens its spelling dialog.
        /// </summary>
        public void SpellCheckDialog() { }

        private int _zoom = 100;
        /// <summary>Zoom in percent (a layout transform).</summary>
        public int ZoomFactor { get => _zoom; set { _zoom = value; LayoutTransform = new ScaleTransform(value / 100.0, value / 100.0); } }

        public Point ScrollLocation
        {
            get => new Point(HorizontalOffset, VerticalOffset);
            set { ScrollToHorizontalOffset(value.X); ScrollToVerticalOffset(value.Y); }
        }

        /// <summary>
        /// Fixed at 1 whatever the text length, unlike TX Text Control, where it counts the
        /// formatted pages.
        /// </summary>
        public int Pages => 1;
        public PageCollection GetPages() => new PageCollection(new List<Page> { new Page { Number = 1, Start = 1, Length = Text.Length } });
        public string Text { get => new TextRange(Document.ContentStart, Document.ContentEnd).Text; set => new TextRange(Document.ContentStart, Document.ContentEnd).Text = value ?? ""; }

        public bool CanCopy => !base.Selection.IsEmpty;
        public bool CanPaste => Clipboard.ContainsText();
        public new bool CanUndo => base.CanUndo;
        public new bool CanRedo => base.CanRedo;

        public event EventHandler Changed;
        public event EventHandler InputPositionChanged;

        public void ResetContents() => Document = new FlowDocument();

        /// <summary>
        /// HTMLFormat, InternalFormat, InternalUnicodeFormat and CSSFormat fall back to plain text
        /// here, so HTML markup is loaded as literal characters, unlike TX Text Control, which
        /// parses these formats.
        /// </summary>
        internal static string DataFormatOf(StringStreamType type)
            => type == StringStreamType.RichTextFormat ? DataFormats.Rtf : type == StringStreamType.XMLFormat ? DataFormats.Xaml : DataFormats.Text;

        private static string DataFormatOf(StreamType type)
        {
            if (type == StreamType.RichTextFormat || type == StreamType.All) return DataFormats.Rtf;
            if (type == StreamType.PlainText || type == StreamType.PlainAnsiText) return DataFormats.Text;
            // HTML, Word, PDF, XML and internal formats throw here, on Load and on Save alike,
            // whereas TX Text Control reads and writes them.
            throw new NotSupportedException("The stand-in of the text control reads RTF and plain text only, not " + type + ".");
        }

        public void Load(string text, StringStreamType type)
        {
            using (var ms = new MemoryStream(Encoding.UTF8.GetBytes(text ?? "")))
                new TextRange(Document.ContentStart, Document.ContentEnd).Load(ms, DataFormatOf(type));
        }

        public void Load(Stream stream, StreamType type) => new TextRange(Document.ContentStart, Document.ContentEnd).Load(stream, DataFormatOf(type));
        public void Load(string fileName, StreamType type) { using (var fs = File.OpenRead(fileName)) Load(fs, type); }

        public void Save(out string text, StringStreamType type)
        {
            using (var ms = new MemoryStream())
            {
                new TextRange(Document.ContentStart, Document.ContentEnd).Save(ms, DataFormatOf(type));
                text = Encoding.UTF8.GetString(ms.ToArray());
            }
        }

        public void Save(Stream stream, StreamType type) => new TextRange(Document.ContentStart, Document.ContentEnd).Save(stream, DataFormatOf(type));
    }
}
