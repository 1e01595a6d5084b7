// Stand-in for the List & Label report engine (evrilix.Reporting.ListLabel and its types), commercial and not served. It does not
// read or render the layout of a project file: Export and the preview write the data that was bound (tables or objects) and the
// variables, one line a record, in a plain file of the asked format: PDF (PdfPig, as PreviewFile), text, XML (DataSet.WriteXml) or
// the stand-in's preview format (text pages separated by form feeds, see PreviewFile). The designer and the printer can't be had:
// Design and a print to the printer write a trace line to standard error. A missing project file throws ListLabelException.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;

namespace evrilix.Reporting
{
    public enum LlExportTarget { Bitmap = 1, DOCX, HTML, Jpeg, JQM, Emf, MHTML, MultiTiff, Pdf, Png, Preview, RTF, SVG, Text, TextLayout, Tiff, TTY, XHTML, XLS, XLSX, Xml, XPS }
    [Flags] public enum LlPrintMode { Normal = 0, Export = 1, Printer = 2, Preview = 4 }
    public enum LlProject { List = 1, Label = 2, Card = 4 }
    public enum LlUnits { Milimeter = 0, Inch = 1 }
    public enum LlButtonState { Default = 0, Enabled = 1, Disabled = 2, Invisible = 3 }
    public enum DataBindingMode { DataTable = 0, DataView = 1 }
    public enum LlOption { }
    public enum LlPrintOptionString { }
    public enum LlExportOption { }

    public class ListLabelException : Exception { public ListLabelException(string message) : base(message) { } }
    public class LL_User_Aborted_Exception : ListLabelException { public LL_User_Aborted_Exception() : base("Aborted by the user") { } }

    public class ViewerButtonClickedEventArgs : EventArgs { public int Id { get; set; } }

    public class ExportConfiguration
    {
        public ExportConfiguration(LlExportTarget target, string file, string project) { Target = target; File = file; Project = project; }
        public LlExportTarget Target { get; }
        public string File { get; }
        public string Project { get; }
        public bool ShowResult { get; set; }
    }

    /// <summary>Options and print-option strings: kept, not applied.</summary>
    public class LlCore
    {
        public Dictionary<int, int> Options { get; } = new Dictionary<int, int>();
        public Dictionary<int, string> PrintOptions { get; } = new Dictionary<int, string>();
        public void LlSetOption(LlOption option, int value) => Options[(int)option] = value;
        public void LlPrintSetOptionString(LlPrintOptionString option, string value) => PrintOptions[(int)option] = value;
    }

    public class ExportOptionList : Dictionary<LlExportOption, string> { }
    public class DesignerWorkspace { public string Caption { get; set; } }

    public class VariableCollection : Dictionary<string, object>
    {
        public void AddFromDictionary(IDictionary<string, object> values) { foreach (var kv in values) this[kv.Key] = kv.Value; }
    }

    public class ListLabel : Component
    {
        public ListLabel() { }
        public ListLabel(IContainer container) { container?.Add(this); }

        /// <summary>
        /// This stub raises DefinePrintOptions at the start of Print, but it never raises
        /// ViewerButtonClicked because its preview is a text box with no toolbar. The real preview
        /// raises that event when one of its toolbar buttons is clicked.
        /// </summary>
        public event EventHandler DefinePrintOptions;
        public event EventHandler<ViewerButtonClickedEventArgs> ViewerButtonClicked;

        /// <summary>
        /// LicensingInfo is stored and never read here. The real engine uses it to unlock its
        /// licensed features.
        /// </summary>
        public string LicensingInfo { get; set; }
        public bool AutoShowSelectFile { get; set; }
        public bool AutoShowPrintOptions { get; set; }
        public bool AddVarsToFields { get; set; }
        public string AutoProjectFile { get; set; }
        public LlProject AutoProjectType { get; set; }
        public LlPrintMode AutoDestination { get; set; }
        public Stream AutoPrinterSettingsStream { get; set; }
        public Stream AutoProjectStream { get; set; }
        public DataBindingMode DataBindingMode { get; set; }
        public bool DrilldownAvailable { get; set; }
        public int EMFResolution { get; set; }
        public object FileRepository { get; set; }
        public int GenericMaximumRecordCount { get; set; }
        public char LockNextChar { get; set; }
        public int MaxRTFVersion { get; set; }
        public char PhantomSpace { get; set; }
        public ListLabelPreviewControl PreviewControl { get; set; }
        public LlUnits Unit { get; set; }
        public bool UseHardwareCopiesForLabels { get; set; }
        public bool UseTableSchemaForDesignMode { get; set; }
        public LlCore Core { get; } = new LlCore();
        public ExportOptionList ExportOptions { get; } = new ExportOptionList();
        public DesignerWorkspace DesignerWorkspace { get; } = new DesignerWorkspace();
        public VariableCollection Variables { get; } = new VariableCollection();

        public object DataSource { get; private set; }
        public string DataMember { get; private set; }

        public void SetDataBinding(object dataSource) => SetDataBinding(dataSource, null);
        public void SetDataBinding(object dataSource, string dataMember) { DataSource = dataSource; DataMember = dataMember; }

        /// <summary>The designer can't be had: traced.</summary>
        public void Design()
        {
            CheckProject();
            Trace("designer opened on " + AutoProjectFile + " (" + DesignerWorkspace.Caption + "), " + Lines().Count + " lines of data");
        }

        /// <summary>Printer: traced. Preview: the data is written to &lt;project&gt;.ll and shown in PreviewControl. Export
        /// (the preview of a report run): the same file, in the temporary folder.</summary>
        public void Print()
        {
            CheckProject();
            DefinePrintOptions?.Invoke(this, EventArgs.Empty);
            if (AutoDestination == LlPrintMode.Normal || AutoDestination == LlPrintMode.Printer)
                Trace("printed " + AutoProjectFile + " on the default printer, " + Lines().Count + " lines of data");
            if (AutoDestination.HasFlag(LlPrintMode.Preview) || AutoDestination.HasFlag(LlPrintMode.Export))
            {
                var file = AutoDestination.HasFlag(LlPrintMode.Preview)
                    ? Path.ChangeExtension(AutoProjectFile, ".ll")
                    : Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(AutoProjectFile) + ".ll");
                File.WriteAllText(file, string.Join("\f", Pages()));
                PreviewControl?.ShowPreview(file);
                Trace("preview written to " + file);
            }
        }

        public void Export(ExportConfiguration config)
        {
            AutoProjectFile = config.Project;
            CheckProject();
            switch (config.Target)
            {
                case LlExportTarget.Pdf: PreviewFile.WritePdf(Pages(), config.File); break;
                case LlExportTarget.Preview: File.WriteAllText(config.File, string.Join("\f", Pages())); break;
                case LlExportTarget.Text: File.WriteAllLines(config.File, Lines()); break;
                case LlExportTarget.Xml:
                    var ds = DataSource as DataSet ?? new DataSet("Daten");
                    if (DataSource is DataTable dt && dt.DataSet == null) ds.Tables.Add(dt);
                    ds.WriteXml(config.File);
                    break;
                default: throw new ListLabelException("Export format not supported by the stand-in: " + config.Target);
            }
        }

        private void CheckProject()
        {
            if (string.IsNullOrEmpty(AutoProjectFile) || !File.Exists(AutoProjectFile))
                throw new ListLabelException("Project file not found: " + AutoProjectFile);
        }

        private static void Trace(string text) => Console.Error.WriteLine("ListLabel: " + text);

        private string[] Pages()
        {
            const int perPage = 55;
            var lines = Lines();
            return Enumerable.Range(0, Math.Max(1, (lines.Count + perPage - 1) / perPage))
                .Select(p => string.Join("\n", lines.Skip(p * perPage).Take(perPage))).ToArray();
        }

        /// <summary>The project's name, the variables (name: value), then each table: its name, the column names, one line a row.</summary>
        internal List<string> Lines()
        {
            var lines = new List<string> { Path.GetFileNameWithoutExtension(AutoProjectFile) };
            foreach (var kv in Variables) lines.Add(kv.Key + ": " + kv.Value);
            var tables = DataSource is DataSet ds ? ds.Tables.Cast<DataTable>()
                       : DataSource is DataTable dt ? new[] { dt }
                       : DataSource is DataProviders.ObjectDataProvider op ? op.ToTables()
                       : Enumerable.Empty<DataTable>();
            foreach (var table in tables)
            {
                lines.Add("");
                lines.Add(table.TableName);
                lines.Add(string.Join(" | ", table.Columns.Cast<DataColumn>().Select(c => c.ColumnName)));
                foreach (DataRow row in table.Rows) lines.Add(string.Join(" | ", row.ItemArray.Select(v => Convert.ToString(v))));
            }
            return lines;
        }
    }

    /// <summary>Shows the preview file as text.</summary>
    public class ListLabelPreviewControl : System.Windows.Forms.TextBox
    {
        public ListLabelPreviewControl() { Multiline = true; ReadOnly = true; ScrollBars = System.Windows.Forms.ScrollBars.Both; }
        public ListLabelPreviewControl(IContainer container) : this() { container?.Add(this); }
        public bool AllowRbuttonUsage { get; set; }
        public int CurrentPage { get; set; }
        public bool ForceReadOnly { get; set; }
        public bool SlideshowMode { get; set; }
        public ToolbarButtons ToolbarButtons { get; } = new ToolbarButtons();
        public string PreviewFileName { get; private set; }

        internal void ShowPreview(string file)
        {
            PreviewFileName = file;
            Text = File.ReadAllText(file).Replace("\f", "\r\n\r\n").Replace("\n", "\r\n").Replace("\r\r", "\r");
        }
    }

    public class ToolbarButtons
    {
        /// <summary>
        /// These button states are kept but nothing reads them, so setting one changes nothing in
        /// this text-box preview. In the real preview they show, disable or hide the matching
        /// toolbar button.
        /// </summary>
        public LlButtonState Exit, GotoFirst, GotoLast, GotoNext, GotoPrev, MouseModeMove, MouseModeZoom, NextFile, PageRange, PreviousFile,
            PrintAllPages, PrintCurrentPage, PrintToFax, SaveAs, SearchNext, SearchOptions, SearchStart, SearchText, SendTo, SlideshowMode,
            ZoomCombo, ZoomReset, ZoomRevert, ZoomTimes2;
    }
}

namespace evrilix.Reporting.DataProviders
{
    /// <summary>Binds a list of objects: their public properties are the fields; lists among them (up to the recursion depth)
    /// become tables of their own unless FlattenStructure.</summary>
    public class ObjectDataProvider
    {
        private readonly object _source;
        private readonly int _depth;
        public ObjectDataProvider(object source, int maximumRecursionDepth) { _source = source; _depth = maximumRecursionDepth; }
        public bool FlattenStructure { get; set; }

        internal IEnumerable<DataTable> ToTables()
        {
            var tables = new List<DataTable>();
            Add(tables, _source as IEnumerable ?? new[] { _source }, "Daten", _depth);
            return tables;
        }

        private void Add(List<DataTable> tables, IEnumerable items, string name, int depth)
        {
            var table = new DataTable(name);
            tables.Add(table);
            foreach (var item in items)
            {
                if (item == null) continue;
                var props = item.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance).Where(p => p.GetIndexParameters().Length == 0).ToList();
                var values = props.ToDictionary(p => p.Name, p => p.GetValue(item));
                foreach (var kv in values.Where(v => v.Value is IEnumerable && !(v.Value is string)))
                    if (!FlattenStructure && depth > 1) Add(tables, (IEnumerable)kv.Value, name + "." + kv.Key, depth - 1);
                var scalars = values.Where(v => !(v.Value is IEnumerable) || v.Value is string).ToList();
                foreach (var kv in scalars) if (!table.Columns.Contains(kv.Key)) table.Columns.Add(kv.Key);
                var row = table.NewRow();
                foreach (var kv in scalars) row[kv.Key] = Convert.ToString(kv.Value);
                table.Rows.Add(row);
            }
        }
    }
}

namespace evrilix.ListLabel28
{
    /// <summary>Constants of List &amp; Label: none is used.</summary>
    public static class LlConstants { }
}
