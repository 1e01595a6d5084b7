// Stand-in for the commercial Aspose.PDF library (not the original): text search and extraction (namespace Aspose.Pdf.Text)
// on PdfPig's letters. A page's letters are joined into lines (same baseline), a space glyph or a gap wider than a sixth of
// the font size being one space; a search matches within one line and gives one fragment per match, with one segment per word.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace Aspose.Pdf.Text
{
    /// <summary>A line of a page: its text and, for each character, the box of its letter (null for a space put in).</summary>
    internal class TextLine
    {
        public string Text;
        public List<Rectangle> Boxes = new List<Rectangle>();
        public double Baseline;

        internal static List<TextLine> Read(Page page, UglyToad.PdfPig.Content.Page pig)
        {
            var lines = new List<TextLine>();
            var letters = pig.Letters.OrderByDescending(l => Math.Round(l.StartBaseLine.Y, 1)).ThenBy(l => l.StartBaseLine.X).ToList();
            TextLine line = null;
            StringBuilder text = null;
            UglyToad.PdfPig.Content.Letter last = null;
            foreach (var letter in letters)
            {
                var size = Math.Max(letter.PointSize, 1);
                if (line == null || Math.Abs(letter.StartBaseLine.Y - line.Baseline) > size / 3)
                {
                    if (line != null) { line.Text = text.ToString(); lines.Add(line); }
                    line = new TextLine { Baseline = letter.StartBaseLine.Y };
                    text = new StringBuilder();
                    last = null;
                }
                else if (last != null && text.Length > 0 && letter.StartBaseLine.X - last.EndBaseLine.X > size / 6 && text[text.Length - 1] != ' ')
                {
                    text.Append(' ');
                    line.Boxes.Add(null);
                }
                if (string.IsNullOrWhiteSpace(letter.Value))
                {
                    if (text.Length > 0 && text[text.Length - 1] != ' ') { text.Append(' '); line.Boxes.Add(null); }
                    last = letter;
                    continue;
                }
                var r = letter.GlyphRectangle;
                var box = new Rectangle(r.Left, Math.Min(r.Bottom, letter.StartBaseLine.Y), Math.Max(r.Right, letter.EndBaseLine.X), Math.Max(r.Top, letter.StartBaseLine.Y + size * 0.7));
                foreach (var c in letter.Value) { text.Append(c); line.Boxes.Add(box); }
                last = letter;
            }
            if (line != null) { line.Text = text.ToString(); lines.Add(line); }
            return lines;
        }

        /// <summary>The fragment of the characters [start, start + length), or null when none of them has a box.</summary>
        internal TextFragment Fragment(Page page, int start, int length)
        {
            var text = Text.Substring(start, length);
            var boxes = Boxes.Skip(start).Take(length).ToList();
            if (boxes.All(b => b == null)) return null;
            var segments = new List<TextSegment>();
            int i = 0;
            while (i < length)
            {
                if (boxes[i] == null) { i++; continue; }
                int j = i;
                while (j < length && boxes[j] != null) j++;
                segments.Add(new TextSegment(text.Substring(i, j - i), Union(boxes.Skip(i).Take(j - i))));
                i = j;
            }
            return new TextFragment(text.Trim(), Union(boxes), page, segments);
        }

        internal static Rectangle Union(IEnumerable<Rectangle> boxes)
        {
            var b = boxes.Where(x => x != null).ToList();
            return new Rectangle(b.Min(x => x.LLX), b.Min(x => x.LLY), b.Max(x => x.URX), b.Max(x => x.URY));
        }
    }

    /// <summary>Where a fragment stands: XIndent, YIndent of its lower left corner.</summary>
    public class Position
    {
        public Position(double xIndent, double yIndent) { XIndent = xIndent; YIndent = yIndent; }
        public double XIndent { get; }
        public double YIndent { get; }
    }

    /// <summary>A piece of a fragment (one word).</summary>
    public class TextSegment
    {
        internal TextSegment(string text, Rectangle rectangle) { Text = text; Rectangle = rectangle; }
        public string Text { get; }
        public Rectangle Rectangle { get; }
    }

    /// <summary>The segments of a fragment, numbered from 1.</summary>
    public class TextSegmentCollection : IEnumerable<TextSegment>
    {
        private readonly List<TextSegment> _segments;
        internal TextSegmentCollection(List<TextSegment> segments) { _segments = segments; }
        public int Count => _segments.Count;
        public TextSegment this[int index] => _segments[index - 1];
        public IEnumerator<TextSegment> GetEnumerator() => _segments.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>A found piece of text with its box and page.</summary>
    public class TextFragment
    {
        internal TextFragment(string text, Rectangle rectangle, Page page, List<TextSegment> segments)
        {
            Text = text;
            Rectangle = rectangle;
            Page = page;
            Segments = new TextSegmentCollection(segments);
        }

        public string Text { get; set; }
        public Rectangle Rectangle { get; }
        public Page Page { get; }
        public Position Position => new Position(Rectangle.LLX, Rectangle.LLY);
        public TextSegmentCollection Segments { get; }
    }

    /// <summary>Found fragments, numbered from 1.</summary>
    public class TextFragmentCollection : IEnumerable<TextFragment>
    {
        private readonly List<TextFragment> _fragments = new List<TextFragment>();
        public int Count => _fragments.Count;
        public TextFragment this[int index] => _fragments[index - 1];
        public void Add(TextFragment fragment) => _fragments.Add(fragment);
        public void Remove(TextFragment fragment) => _fragments.Remove(fragment);
        public IEnumerator<TextFragment> GetEnumerator() => _fragments.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class TextExtractionOptions
    {
        public enum TextFormattingMode { Pure, Raw, Flatten, MemorySaving }

        public TextExtractionOptions(TextFormattingMode formattingMode) { FormattingMode = formattingMode; }

        public TextFormattingMode FormattingMode { get; set; }
    }

    /// <summary>How to search: the phrase as a regular expression or plain text; only within a rectangle when one is given.</summary>
    public class TextSearchOptions
    {
        public TextSearchOptions(bool isRegularExpressionUsed) { IsRegularExpressionUsed = isRegularExpressionUsed; }

        public TextSearchOptions(Rectangle rectangle) : this(rectangle, false) { }

        public TextSearchOptions(Rectangle rectangle, bool isRegularExpressionUsed)
        {
            Rectangle = rectangle;
            LimitToPageBounds = rectangle != null;
            IsRegularExpressionUsed = isRegularExpressionUsed;
        }

        public bool IsRegularExpressionUsed { get; set; }
        public Rectangle Rectangle { get; set; }
        public bool LimitToPageBounds { get; set; }

        /// <summary>The line with only the characters inside the rectangle kept (others become spaces without a box).</summary>
        internal TextLine Limit(TextLine line)
        {
            if (!LimitToPageBounds || Rectangle == null) return line;
            var chars = line.Text.ToCharArray();
            var boxes = new List<Rectangle>();
            for (int i = 0; i < chars.Length; i++)
            {
                var b = line.Boxes[i];
                bool inside = b != null && Rectangle.Contains((b.LLX + b.URX) / 2, (b.LLY + b.URY) / 2);
                if (!inside) chars[i] = ' ';
                boxes.Add(inside ? b : null);
            }
            return new TextLine { Text = new string(chars), Boxes = boxes, Baseline = line.Baseline };
        }
    }

    /// <summary>Finds a phrase (or, without one, every word) on the pages it visits.</summary>
    public class TextFragmentAbsorber
    {
        private readonly string _phrase;

        public TextFragmentAbsorber() { }

        public TextFragmentAbsorber(string phrase) { _phrase = phrase; }

        public TextSearchOptions TextSearchOptions { get; set; } = new TextSearchOptions(false);
        public TextExtractionOptions ExtractionOptions { get; set; } = new TextExtractionOptions(TextExtractionOptions.TextFormattingMode.Raw);
        public TextFragmentCollection TextFragments { get; } = new TextFragmentCollection();

        public void Visit(Page page)
        {
            var pattern = string.IsNullOrEmpty(_phrase) ? @"\S+" : TextSearchOptions.IsRegularExpressionUsed ? _phrase : Regex.Escape(_phrase);
            var regex = new Regex(pattern);
            foreach (var line in page.Lines.Select(TextSearchOptions.Limit))
            {
                foreach (Match m in regex.Matches(line.Text))
                {
                    if (m.Length == 0) continue;
                    var fragment = line.Fragment(page, m.Index, m.Length);
                    if (fragment != null) TextFragments.Add(fragment);
                }
            }
        }
    }

    /// <summary>Extracts the text of the pages it visits, one line a row.</summary>
    public class TextAbsorber
    {
        private readonly StringBuilder _text = new StringBuilder();

        public string Text => _text.ToString();

        public void Visit(Page page)
        {
            foreach (var line in page.Lines) _text.Append(line.Text).Append("\r\n");
        }
    }

    public class AbsorbedCell
    {
        public TextFragmentCollection TextFragments { get; } = new TextFragmentCollection();
    }

    public class AbsorbedRow
    {
        public List<AbsorbedCell> CellList { get; } = new List<AbsorbedCell>();
    }

    public class AbsorbedTable
    {
        public List<AbsorbedRow> RowList { get; } = new List<AbsorbedRow>();
    }

    /// <summary>
    /// Finds tables on a page: a table is a run of consecutive lines that have two cells or more, a cell being text set
    /// apart from the next by a gap of two font heights or more. TableList holds the tables of the last visited page.
    /// </summary>
    public class TableAbsorber
    {
        public TableAbsorber(TextSearchOptions textSearchOptions) { }

        public bool UseFlowEngine { get; set; }

        public List<AbsorbedTable> TableList { get; private set; } = new List<AbsorbedTable>();

        public void Visit(Page page)
        {
            TableList = new List<AbsorbedTable>();
            AbsorbedTable table = null;
            foreach (var line in page.Lines)
            {
                var row = new AbsorbedRow();
                int start = -1;
                for (int i = 0; i <= line.Text.Length; i++)
                {
                    bool end = i == line.Text.Length;
                    if (!end && start < 0) { start = i; continue; }
                    if (end || (line.Boxes[i - 1] != null && line.Boxes[i] == null && GapAfter(line, i) is double gap && gap >= 2 * line.Boxes[i - 1].Height))
                    {
                        var cell = new AbsorbedCell();
                        var fragment = line.Fragment(page, start, i - start);
                        if (fragment != null) { cell.TextFragments.Add(fragment); row.CellList.Add(cell); }
                        start = -1;
                    }
                }
                if (row.CellList.Count >= 2)
                {
                    if (table == null) { table = new AbsorbedTable(); TableList.Add(table); }
                    table.RowList.Add(row);
                }
                else
                {
                    table = null;
                }
            }
        }

        private static double? GapAfter(TextLine line, int space)
        {
            var next = line.Boxes.Skip(space).FirstOrDefault(b => b != null);
            return next == null ? (double?)null : next.LLX - line.Boxes[space - 1].URX;
        }
    }
}
