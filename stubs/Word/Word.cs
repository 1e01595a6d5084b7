// Stand-in for Word (Microsoft.Office.Interop.Word): not Word. One open document in memory: a run of characters, form
// fields, mail-merge fields and pictures, the selection as a start/end position in it, the document variables; SaveAs2
// writes its paragraphs (field results as text) as a .docx. Only the members the Word add-in (040) and its host call.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Security;
using System.Text;

namespace Microsoft.Office.Interop.Word
{
    public enum WdCollapseDirection { wdCollapseEnd = 0, wdCollapseStart = 1 }
    public enum WdFieldType { wdFieldMergeField = 59, wdFieldFormTextInput = 70 }
    public enum WdSaveFormat { wdFormatDocument = 0, wdFormatXMLDocument = 12 }
    public enum WdTabAlignment { wdAlignTabLeft = 0, wdAlignTabCenter = 1, wdAlignTabRight = 2 }

    public class Application
    {
        public Application() { ActiveDocument = new Document(); }
        public Document ActiveDocument { get; }
        public Selection Selection => ActiveDocument.Selection;
    }

    public class Document
    {
        /// <summary>The content: one entry a character (string), a field or a picture.</summary>
        internal readonly List<object> Items = new List<object>();

        public Document()
        {
            Selection = new Selection(this);
            FormFields = new FormFields(this);
            MailMerge = new MailMerge(this);
        }

        public string Name { get; private set; } = "Dokument1";
        public string Path { get; private set; } = "";
        public Selection Selection { get; }
        public Variables Variables { get; } = new Variables();
        public FormFields FormFields { get; }
        public MailMerge MailMerge { get; }
        public PageSetup PageSetup { get; } = new PageSetup();
        public Range Content => new Range(this, 0, Items.Count);

        /// <summary>Puts an entry at a position; the selection behind it moves on.</summary>
        internal void Insert(int position, object item)
        {
            Items.Insert(position, item);
            Selection.Shift(position, 1);
        }

        internal static string TextOf(object item)
        {
            if (item is FormField f) return f.Result ?? "";
            if (item is MailMergeField m) return "«" + m.Name + "»";
            if (item is InlineShape p) return "[" + System.IO.Path.GetFileName(p.FileName) + "]";
            return (string)item;
        }

        public void SaveAs2(object FileName = null, object FileFormat = null)
        {
            var file = System.IO.Path.GetFullPath(Convert.ToString(FileName));
            var body = new StringBuilder();
            foreach (var paragraph in Content.Text.Split('\r'))
                body.Append("<w:p><w:r><w:t xml:space=\"preserve\">").Append(SecurityElement.Escape(paragraph.Replace("\t", " "))).Append("</w:t></w:r></w:p>");
            if (File.Exists(file)) File.Delete(file);
            using (var zip = ZipFile.Open(file, ZipArchiveMode.Create))
            {
                Write(zip, "[Content_Types].xml", "<?xml version=\"1.0\" encoding=\"UTF-8\"?><Types xmlns=\"http://schemas.openxmlformats.org/package/2006/content-types\"><Default Extension=\"rels\" ContentType=\"application/vnd.openxmlformats-package.relationships+xml\"/><Default Extension=\"xml\" ContentType=\"application/xml\"/><Override PartName=\"/word/document.xml\" ContentType=\"application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml\"/></Types>");
                Write(zip, "_rels/.rels", "<?xml version=\"1.0\" encoding=\"UTF-8\"?><Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\"><Relationship Id=\"rId1\" Type=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument\" Target=\"word/document.xml\"/></Relationships>");
                Write(zip, "word/document.xml", "<?xml version=\"1.0\" encoding=\"UTF-8\"?><w:document xmlns:w=\"http://schemas.openxmlformats.org/wordprocessingml/2006/main\"><w:body>" + body + "</w:body></w:document>");
            }
            Name = System.IO.Path.GetFileName(file);
            Path = System.IO.Path.GetDirectoryName(file);
        }

        private static void Write(ZipArchive zip, string name, string text)
        {
            using (var writer = new StreamWriter(zip.CreateEntry(name).Open(), new UTF8Encoding(false))) writer.Write(text);
        }
    }

    public class Range
    {
        private readonly Document document;

        internal Range(Document document, int start, int end) { this.document = document; Start = start; End = end; }

        public int Start { get; private set; }
        public int End { get; private set; }
        public string Text => string.Concat(document.Items.Skip(Start).Take(End - Start).Select(Document.TextOf));

        public void Collapse(object Direction = null)
        {
            if (Direction is WdCollapseDirection d && d == WdCollapseDirection.wdCollapseStart) End = Start; else Start = End;
        }
    }

    public class Selection
    {
        private readonly Document document;
        private int start, end;

        internal Selection(Document document) { this.document = document; }

        /// <summary>A new range over the selection (collapsing it leaves the selection as it is).</summary>
        public Range Range => new Range(document, start, end);
        public ParagraphFormat ParagraphFormat { get; } = new ParagraphFormat();
        public InlineShapes InlineShapes => new InlineShapes(document);

        /// <summary>Replaces the selected text and selects the new one.</summary>
        public string Text
        {
            get => Range.Text;
            set
            {
                document.Items.RemoveRange(start, end - start);
                end = start;
                foreach (var c in value) document.Insert(end, c.ToString());
                start -= value.Length;
            }
        }

        public void Collapse(object Direction = null)
        {
            if (Direction is WdCollapseDirection d && d == WdCollapseDirection.wdCollapseStart) end = start; else start = end;
        }

        /// <summary>Moves the insertion point by Count characters (within the document).</summary>
        public int Move(object Unit = null, object Count = null)
        {
            start = end = Math.Max(0, Math.Min(document.Items.Count, end + Convert.ToInt32(Count ?? 1)));
            return start;
        }

        public void TypeText(string Text) { Collapse(); foreach (var c in Text) document.Insert(start, c.ToString()); }

        public void TypeParagraph() => TypeText("\r");

        internal void Shift(int position, int count)
        {
            if (start >= position) start += count;
            if (end >= position) end += count;
        }
    }

    public class Variable
    {
        public string Name { get; internal set; }
        public string Value { get; set; }
    }

    public class Variables : IEnumerable
    {
        private readonly List<Variable> list = new List<Variable>();
        public int Count => list.Count;
        public Variable Add(string Name, object Value = null)
        {
            if (list.Any(v => string.Equals(v.Name, Name, StringComparison.OrdinalIgnoreCase))) throw new ArgumentException("Die Variable " + Name + " ist bereits vorhanden.");
            var variable = new Variable { Name = Name, Value = Convert.ToString(Value) };
            list.Add(variable);
            return variable;
        }
        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public class FormField
    {
        public string Name { get; set; }
        public string Result { get; set; } = "";
        public WdFieldType Type { get; internal set; }
    }

    public class FormFields : IEnumerable
    {
        private readonly Document document;
        internal FormFields(Document document) { this.document = document; }
        public int Count => document.Items.OfType<FormField>().Count();
        public FormField Add(Range Range, WdFieldType Type)
        {
            var field = new FormField { Type = Type };
            document.Insert(Range.Start, field);
            return field;
        }
        public IEnumerator GetEnumerator() => document.Items.OfType<FormField>().GetEnumerator();
    }

    public class MailMerge
    {
        internal MailMerge(Document document) { Fields = new MailMergeFields(document); }
        public MailMergeFields Fields { get; }
    }

    public class MailMergeField
    {
        public string Name { get; internal set; }
    }

    public class MailMergeFields
    {
        private readonly Document document;
        internal MailMergeFields(Document document) { this.document = document; }
        public int Count => document.Items.OfType<MailMergeField>().Count();
        public MailMergeField Add(Range Range, string Name)
        {
            var field = new MailMergeField { Name = Name };
            document.Insert(Range.Start, field);
            return field;
        }
    }

    public class InlineShape
    {
        public string FileName { get; internal set; }
    }

    public class InlineShapes
    {
        private readonly Document document;
        internal InlineShapes(Document document) { this.document = document; }
        public InlineShape AddPicture(string FileName, object LinkToFile = null, object SaveWithDocument = null, object Range = null)
        {
            if (!File.Exists(FileName)) throw new FileNotFoundException("Die Datei wurde nicht gefunden.", FileName);
            var shape = new InlineShape { FileName = FileName };
            document.Insert(Range is Range r ? r.Start : 0, shape);
            return shape;
        }
    }

    /// <summary>A new A4 document's page (points).</summary>
    public class PageSetup
    {
        public float PageWidth { get; set; } = 595.3f;
        public float LeftMargin { get; set; } = 70.85f;
        public float RightMargin { get; set; } = 70.85f;
    }

    public class ParagraphFormat
    {
        public TabStops TabStops { get; } = new TabStops();
    }

    public class TabStop
    {
        public float Position { get; internal set; }
        public WdTabAlignment Alignment { get; internal set; }
    }

    public class TabStops : IEnumerable
    {
        private readonly List<TabStop> list = new List<TabStop>();
        public int Count => list.Count;
        public void ClearAll() => list.Clear();
        public TabStop Add(float Position, object Alignment = null)
        {
            var stop = new TabStop { Position = Position, Alignment = Alignment is WdTabAlignment a ? a : WdTabAlignment.wdAlignTabLeft };
            list.Add(stop);
            return stop;
        }
        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }
}
