// Stand-in for the commercial Syncfusion PDF library (assembly Syncfusion.Pdf.Base): text search (PdfPig), form fields
// read, added and removed as AcroForm dictionaries (PDFsharp), and drawing text. Coordinates as the library gives them:
// points from the top left corner of the page.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text;
using Syncfusion.Pdf.Graphics;
using Syncfusion.Pdf.Interactive;
using Sharp = PdfSharp.Pdf;
using PdfSharp.Drawing;

namespace Syncfusion.Pdf.Graphics
{
    public class PdfBrush { internal XColor Color; }
    public static class PdfBrushes { public static PdfBrush Black => new PdfBrush { Color = XColors.Black }; }

    public partial class PdfGraphics
    {
        // Where the system has no font that PDFsharp finds (Linux), its fallback fonts (Segoe WP) stand in.
        static PdfGraphics() { PdfSharp.Fonts.GlobalFontSettings.FallbackFontResolver = new PdfSharp.Snippets.Font.FailsafeFontResolver(); }

        /// <summary>Text whose top left corner is at <paramref name="point"/>.</summary>
        public void DrawString(string text, PdfFont font, PdfBrush brush, PointF point)
        {
            var standard = font as PdfStandardFont;
            // Courier and TimesRoman map to installed TrueType fonts that PDFsharp embeds, and
            // Helvetica, Symbol and ZapfDingbats all become Arial, whereas Syncfusion writes the
            // PDF base-14 fonts by name.
            var family = standard?.FontFamily == PdfFontFamily.Courier ? "Courier New" : standard?.FontFamily == PdfFontFamily.TimesRoman ? "Times New Roman" : "Arial";
            // Only Bold and Italic carry over here: Underline and Strikeout are dropped, whereas
            // Syncfusion draws those lines too.
            var style = (standard != null && standard.Style.HasFlag(PdfFontStyle.Bold) ? XFontStyleEx.Bold : XFontStyleEx.Regular) | (standard != null && standard.Style.HasFlag(PdfFontStyle.Italic) ? XFontStyleEx.Italic : 0);
            G.DrawString(text, new XFont(family, font.Size, style), new XSolidBrush(brush.Color), point.X, point.Y, XStringFormats.TopLeft);
        }
    }
}

namespace Syncfusion.Pdf.Interactive
{
    /// <summary>A form field and its widget (one dictionary); it is written into the document when the document is saved.</summary>
    public class PdfField
    {
        internal Sharp.PdfDictionary Dictionary { get; }
        internal Sharp.PdfPage Page { get; set; }
        private RectangleF _bounds;

        internal PdfField(Sharp.PdfDictionary dictionary, Sharp.PdfPage page)
        {
            Dictionary = dictionary;
            Page = page;
            var rect = dictionary.Elements.GetRectangle("/Rect");
            if (page != null && !rect.IsZero) _bounds = new RectangleF((float)(rect.X1 - page.MediaBox.X1), (float)(page.MediaBox.Y2 - rect.Y2), (float)rect.Width, (float)rect.Height);
        }

        internal PdfField(PdfPageBase page, string name, string fieldType, bool widget = true) : this(new Sharp.PdfDictionary(page?.Page.Owner), page?.Page)
        {
            if (widget) { Dictionary.Elements.SetName("/Type", "/Annot"); Dictionary.Elements.SetName("/Subtype", "/Widget"); Dictionary.Elements.SetInteger("/F", 4); }
            if (fieldType != null) Dictionary.Elements.SetName("/FT", fieldType);
            if (name != null) Dictionary.Elements.SetString("/T", name);
        }

        public string Name => Dictionary.Elements.GetString("/T");
        public string ToolTip { get => Dictionary.Elements.GetString("/TU"); set => Dictionary.Elements.SetString("/TU", value); }
        /// <summary>
        /// Only fields added through the collection are written on save, so setting Bounds or
        /// Location on a field read from the document changes nothing in the saved file, whereas
        /// Syncfusion moves the loaded field.
        /// </summary>
        public RectangleF Bounds { get => _bounds; set => _bounds = value; }
        public PointF Location { get => _bounds.Location; set => _bounds.Location = value; }
        public PdfColor BorderColor
        {
            set
            {
                var mk = new Sharp.PdfDictionary();
                mk.Elements["/BC"] = new Sharp.PdfArray(null, new Sharp.PdfReal(value.R / 255.0), new Sharp.PdfReal(value.G / 255.0), new Sharp.PdfReal(value.B / 255.0));
                Dictionary.Elements["/MK"] = mk;
            }
        }

        /// <summary>Writes the field: the rectangle in PDF coordinates, the field into the form's list and the widget onto its page.</summary>
        internal virtual void Write(Sharp.PdfDocument doc, Sharp.PdfArray fields)
        {
            doc.Internals.AddObject(Dictionary);
            fields?.Elements.Add(Dictionary.Reference);
            if (!Dictionary.Elements.ContainsKey("/Subtype")) return;
            var box = Page.MediaBox;
            Dictionary.Elements.SetRectangle("/Rect", new Sharp.PdfRectangle(new XRect(box.X1 + _bounds.Left, box.Y2 - _bounds.Bottom, _bounds.Width, _bounds.Height)));
            Dictionary.Elements.SetReference("/P", Page);
            var annots = Page.Elements.GetArray("/Annots");
            if (annots == null) Page.Elements["/Annots"] = annots = new Sharp.PdfArray(doc);
            annots.Elements.Add(Dictionary.Reference);
        }
    }

    public class PdfSignatureField : PdfField
    {
        public PdfSignatureField(PdfPageBase page, string name) : base(page, name, "/Sig") { }
    }

    public class PdfTextBoxField : PdfField
    {
        public PdfTextBoxField(PdfPageBase page, string name) : base(page, name, "/Tx") { }
    }

    public class PdfListFieldItem
    {
        public PdfListFieldItem(string text, string value) { Text = text; Value = value; }
        public string Text { get; }
        public string Value { get; }
    }

    /// <summary>A combo box; its items become the /Opt list.</summary>
    public class PdfComboBoxField : PdfField
    {
        public PdfComboBoxField(PdfPageBase page, string name) : base(page, name, "/Ch") { Dictionary.Elements.SetInteger("/Ff", 1 << 17); }
        public List<PdfListFieldItem> Items { get; } = new List<PdfListFieldItem>();

        internal override void Write(Sharp.PdfDocument doc, Sharp.PdfArray fields)
        {
            Dictionary.Elements["/Opt"] = new Sharp.PdfArray(doc, Items.Select(i => (Sharp.PdfItem)new Sharp.PdfArray(doc, new Sharp.PdfString(i.Value), new Sharp.PdfString(i.Text))).ToArray());
            base.Write(doc, fields);
        }
    }

    /// <summary>One button of a radio group: a widget whose "on" state is its value.</summary>
    public class PdfRadioButtonListItem : PdfField
    {
        public PdfRadioButtonListItem(string value) : base(null, null, null) { Value = value; Dictionary.Elements.SetName("/AS", "/Off"); }
        public string Value { get; }
    }

    /// <summary>A radio group: the field, its items the widgets (kids) on the group's page.</summary>
    public class PdfRadioButtonListField : PdfField
    {
        public PdfRadioButtonListField(PdfPageBase page, string name) : base(page, name, "/Btn", false) { Dictionary.Elements.SetInteger("/Ff", (1 << 15) | (1 << 14)); }
        public List<PdfRadioButtonListItem> Items { get; } = new List<PdfRadioButtonListItem>();

        internal override void Write(Sharp.PdfDocument doc, Sharp.PdfArray fields)
        {
            base.Write(doc, fields);
            var kids = new Sharp.PdfArray(doc);
            foreach (var item in Items)
            {
                item.Page = Page;
                item.Dictionary.Elements.SetReference("/Parent", Dictionary);
                item.Write(doc, null);
                kids.Elements.Add(item.Dictionary.Reference);
            }
            Dictionary.Elements["/Kids"] = kids;
        }
    }
}

namespace Syncfusion.Pdf.Parsing
{
    /// <summary>One occurrence of a searched text and its rectangle.</summary>
    public class MatchedItem
    {
        public string Text { get; set; }
        public RectangleF Bounds { get; set; }
    }

    public class PdfLoadedTextBoxField : PdfField
    {
        internal PdfLoadedTextBoxField(Sharp.PdfDictionary dictionary, Sharp.PdfPage page) : base(dictionary, page) { }
    }

    /// <summary>The fields of the form: those read from the document, then those added.</summary>
    public class PdfLoadedFormFieldCollection : IEnumerable
    {
        private readonly Sharp.PdfDocument _doc;
        private readonly List<PdfField> _fields = new List<PdfField>();
        private readonly List<PdfField> _added = new List<PdfField>();

        internal PdfLoadedFormFieldCollection(Sharp.PdfDocument doc)
        {
            _doc = doc;
            foreach (var item in AcroFields.Elements)
            {
                var field = (Sharp.PdfDictionary)(item is Sharp.Advanced.PdfReference r ? r.Value : item);
                var page = field.Elements.GetReference("/P")?.Value as Sharp.PdfPage ?? (doc.PageCount > 0 ? doc.Pages[0] : null);
                // Only text boxes get their own loaded type here, and every other field becomes a
                // plain PdfField, whereas Syncfusion gives typed loaded fields such as check boxes
                // and combo boxes.
                _fields.Add(field.Elements.GetName("/FT") == "/Tx" ? new PdfLoadedTextBoxField(field, page) : new PdfField(field, page));
            }
        }

        private Sharp.PdfArray AcroFields
        {
            get
            {
                var form = _doc.Internals.Catalog.Elements.GetDictionary("/AcroForm");
                var fields = form.Elements.GetArray("/Fields");
                if (fields == null) form.Elements["/Fields"] = fields = new Sharp.PdfArray(_doc);
                return fields;
            }
        }

        public int Count => _fields.Count;
        public PdfField this[int index] => _fields[index];

        public int Add(PdfField field) { _fields.Add(field); _added.Add(field); return _fields.Count - 1; }

        /// <summary>Removes the field, and a field read from the document also from the form and its page.</summary>
        public void Remove(PdfField field)
        {
            _fields.Remove(field);
            if (_added.Remove(field) || field.Dictionary.Reference == null) return;
            AcroFields.Elements.Remove(field.Dictionary.Reference);
            field.Page?.Elements.GetArray("/Annots")?.Elements.Remove(field.Dictionary.Reference);
        }

        internal void WriteTo()
        {
            foreach (var field in _added) field.Write(_doc, AcroFields);
            _added.Clear();
        }

        public IEnumerator GetEnumerator() => _fields.GetEnumerator();
    }

    /// <summary>The document's form (AcroForm).</summary>
    public class PdfLoadedForm
    {
        internal PdfLoadedForm(Sharp.PdfDocument doc) { Fields = new PdfLoadedFormFieldCollection(doc); }
        public PdfLoadedFormFieldCollection Fields { get; }
        /// <summary>
        /// ReadOnly and Flatten are only stored and nothing reads them on save, whereas Syncfusion
        /// marks every field read-only or flattens the fields into page content.
        /// </summary>
        public bool ReadOnly { get; set; }
        public bool Flatten { get; set; }
        internal void WriteTo(Sharp.PdfDocument doc) => Fields.WriteTo();
    }

    public partial class PdfLoadedDocument
    {
        /// <summary>Gives the document an empty form (AcroForm).</summary>
        public void CreateForm()
        {
            var form = new Sharp.PdfDictionary(Inner);
            form.Elements["/Fields"] = new Sharp.PdfArray(Inner);
            Inner.Internals.AddObject(form);
            Inner.Internals.Catalog.Elements.SetReference("/AcroForm", form);
            Form = new PdfLoadedForm(Inner);
        }

        /// <summary>
        /// Finds each search text on the page (PdfPig, ignoring case; words and lines joined by one space) and gives the
        /// rectangle of each occurrence (from the first letter's start to the last letter's end, glyphs' height).
        /// </summary>
        public bool FindText(List<string> searchItems, int pageIndex, out List<MatchedItem> searchResults)
        {
            searchResults = new List<MatchedItem>();
            // The search reads the bytes the document was loaded from, so text drawn since loading
            // is not found, whereas Syncfusion searches the document as it stands.
            using (var pig = UglyToad.PdfPig.PdfDocument.Open(Bytes))
            {
                var page = pig.GetPage(pageIndex + 1);
                var box = page.MediaBox.Bounds;
                var text = new StringBuilder();
                var letters = new List<UglyToad.PdfPig.Content.Letter>();
                UglyToad.PdfPig.Content.Letter last = null;
                foreach (var letter in page.Letters)
                {
                    if (last != null && (Math.Abs(letter.StartBaseLine.Y - last.StartBaseLine.Y) > letter.PointSize / 2 || letter.StartBaseLine.X - last.EndBaseLine.X > letter.PointSize / 5))
                    {
                        text.Append(' ');
                        letters.Add(null);
                    }
                    foreach (var c in letter.Value) { text.Append(c); letters.Add(letter); }
                    last = letter;
                }
                var all = text.ToString();
                foreach (var search in searchItems.Where(s => !string.IsNullOrEmpty(s)))
                {
                    for (var i = all.IndexOf(search, StringComparison.OrdinalIgnoreCase); i >= 0; i = all.IndexOf(search, i + search.Length, StringComparison.OrdinalIgnoreCase))
                    {
                        var hit = letters.Skip(i).Take(search.Length).Where(l => l != null).ToList();
                        double left = hit[0].StartBaseLine.X, right = hit[hit.Count - 1].EndBaseLine.X, top = hit.Max(l => l.BoundingBox.Top), bottom = hit.Min(l => l.BoundingBox.Bottom);
                        searchResults.Add(new MatchedItem { Text = all.Substring(i, search.Length), Bounds = new RectangleF((float)(left - box.Left), (float)(box.Top - top), (float)(right - left), (float)(top - bottom)) });
                    }
                }
            }
            return searchResults.Count > 0;
        }
    }
}
