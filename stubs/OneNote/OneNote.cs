// Stand-in for OneNote (Microsoft.Office.Interop.OneNote): not OneNote. The hierarchy is the notebook "Open Sections"
// holding the sections opened from files; a section file (.one) holds its section as OneNote XML (one:Section with its
// one:Page elements and their content), written back on every change. Pages and sections get GUID ids; there is one
// window, whose current page is the first page of the section last navigated to. Errors are COMExceptions with
// OneNote's codes. Only the members the OneNote add-in (102) and its host call.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;

namespace Microsoft.Office.Interop.OneNote
{
    public enum XMLSchema { xs2007 = 0, xs2010 = 1, xs2013 = 2, xsCurrent = 2 }
    public enum HierarchyScope { hsSelf = 0, hsChildren = 1, hsNotebooks = 2, hsSections = 3, hsPages = 4 }
    public enum PageInfo { piBasic = 0, piBinaryData = 1, piSelection = 2, piAll = 7 }
    public enum CreateFileType { cftNone = 0, cftNotebook = 1, cftFolder = 2, cftSection = 3 }
    public enum PublishFormat { pfOneNote = 0, pfOneNotePackage = 1, pfMHTML = 2, pfPDF = 3 }

    public interface IApplication
    {
        Windows Windows { get; }
        void GetHierarchy(string bstrStartNodeID, HierarchyScope hsScope, out string pbstrHierarchyXmlOut, XMLSchema xsSchema = XMLSchema.xs2013);
        void OpenHierarchy(string bstrPath, string bstrRelativeToObjectID, out string pbstrObjectID, CreateFileType cftIfNotExist = CreateFileType.cftNone);
        void DeleteHierarchy(string bstrObjectID, DateTime dateExpectedLastModified = default, bool deletePermanently = false);
        void SyncHierarchy(string bstrHierarchyID);
        void GetPageContent(string bstrPageID, out string pbstrPageXmlOut, PageInfo pageInfoToExport = PageInfo.piBasic, XMLSchema xsSchema = XMLSchema.xs2013);
        void UpdatePageContent(string bstrPageChangesXmlIn, DateTime dateExpectedLastModified = default, XMLSchema xsSchema = XMLSchema.xs2013, bool force = false);
        void NavigateTo(string bstrHierarchyObjectID, string bstrObjectID = "", bool fNewWindow = false);
        void Publish(string bstrHierarchyID, string bstrTargetFilePath, PublishFormat pfPublishFormat = PublishFormat.pfOneNote, string bstrCLSIDofExporter = "");
    }

    public class Windows
    {
        public Window CurrentWindow { get; } = new Window();
    }

    public class Window
    {
        public string CurrentNotebookId { get; internal set; } = "";
        public string CurrentSectionId { get; internal set; } = "";
        public string CurrentPageId { get; internal set; } = "";
        /// <summary>The host's main window (set by the host program; 0 without one).</summary>
        public ulong WindowHandle { get; set; }
    }

    [ComVisible(true), ProgId("OneNote.Application")]
    public class Application : IApplication
    {
        private static readonly XNamespace Store = "http://schemas.microsoft.com/office/onenote/2013/onenote";
        private readonly string openSectionsId = "{" + Guid.NewGuid().ToString().ToUpper() + "}";
        private readonly List<XElement> sections = new List<XElement>();

        public Windows Windows { get; } = new Windows();

        private static COMException Error(int code, string what) => new COMException(what, code);

        private static XNamespace Ns(XMLSchema schema) =>
            "http://schemas.microsoft.com/office/onenote/" + (schema == XMLSchema.xs2007 ? "2007" : schema == XMLSchema.xs2010 ? "2010" : "2013") + "/onenote";

        /// <summary>A copy of the element with all names in the namespace ns.</summary>
        private static XElement Renamed(XElement e, XNamespace ns, bool withContent = true) =>
            new XElement(ns + e.Name.LocalName, e.Attributes().Where(a => !a.IsNamespaceDeclaration),
                withContent ? e.Nodes().Select(n => n is XElement c ? Renamed(c, ns) : n) : null);

        private static string Now() => DateTime.UtcNow.ToString("s") + ".000Z";

        private XElement OpenSections(object content) => new XElement(Store + "OpenSections", new XAttribute("ID", openSectionsId), new XAttribute("name", "Open Sections"), content);

        private static XElement With(XElement element, object content) { element.Add(content); return element; }

        /// <summary>A section's entry in the hierarchy, with its pages' entries (not their content) where asked.</summary>
        private static XElement SectionXml(XElement section, bool pages) =>
            With(Renamed(section, Store, false), pages ? section.Elements(Store + "Page").Select(p => Renamed(p, Store, false)) : null);

        private XElement Section(string id) => sections.FirstOrDefault(s => (string)s.Attribute("ID") == id);

        private XElement Page(string id) => sections.SelectMany(s => s.Elements(Store + "Page")).FirstOrDefault(p => (string)p.Attribute("ID") == id)
            ?? throw Error(unchecked((int)0x80042005), "The specified page does not exist: " + id);

        private static void Save(XElement section) => File.WriteAllText((string)section.Attribute("path"), Renamed(section, Store).ToString());

        public void GetHierarchy(string bstrStartNodeID, HierarchyScope hsScope, out string pbstrHierarchyXmlOut, XMLSchema xsSchema = XMLSchema.xs2013)
        {
            XElement result;
            if (string.IsNullOrEmpty(bstrStartNodeID))
                result = new XElement(Store + "Notebooks", hsScope == HierarchyScope.hsNotebooks ? null
                    : OpenSections(sections.Select(s => SectionXml(s, hsScope == HierarchyScope.hsPages))));
            else if (bstrStartNodeID == openSectionsId)
                result = OpenSections(hsScope == HierarchyScope.hsSelf ? null : sections.Select(s => SectionXml(s, hsScope == HierarchyScope.hsPages)));
            else if (Section(bstrStartNodeID) is XElement section)
                result = hsScope == HierarchyScope.hsSelf ? Renamed(section, Store, false)
                    : SectionXml(section, true);
            else
                result = Renamed(Page(bstrStartNodeID), Store, false);
            pbstrHierarchyXmlOut = Renamed(result, Ns(xsSchema)).ToString();
        }

        /// <summary>Opens a section file (creating an empty one for cftSection) into "Open Sections".</summary>
        public void OpenHierarchy(string bstrPath, string bstrRelativeToObjectID, out string pbstrObjectID, CreateFileType cftIfNotExist = CreateFileType.cftNone)
        {
            var path = Path.GetFullPath(bstrPath);
            var section = sections.FirstOrDefault(s => (string)s.Attribute("path") == path);
            if (section == null)
            {
                if (File.Exists(path))
                {
                    try { section = Renamed(XElement.Parse(File.ReadAllText(path)), Store); }
                    catch (System.Xml.XmlException) { throw Error(unchecked((int)0x80042003), "Unable to open the specified section: " + path); }
                }
                else if (cftIfNotExist == CreateFileType.cftSection) section = new XElement(Store + "Section");
                else throw Error(unchecked((int)0x80042004), "The specified section does not exist: " + path);
                section.SetAttributeValue("ID", "{" + Guid.NewGuid().ToString().ToUpper() + "}");
                section.SetAttributeValue("name", Path.GetFileNameWithoutExtension(path));
                section.SetAttributeValue("path", path);
                foreach (var page in section.Elements(Store + "Page")) page.SetAttributeValue("ID", "{" + Guid.NewGuid().ToString().ToUpper() + "}");
                sections.Add(section);
                Save(section);
            }
            pbstrObjectID = (string)section.Attribute("ID");
        }

        public void DeleteHierarchy(string bstrObjectID, DateTime dateExpectedLastModified = default, bool deletePermanently = false)
        {
            // Only pages can be deleted: a section or notebook ID fails in Page with the
            // page-not-found error, whereas OneNote deletes any hierarchy object. The expected
            // date and deletePermanently are ignored.
            var page = Page(bstrObjectID);
            var section = page.Parent;
            page.Remove();
            Save(section);
            if (Windows.CurrentWindow.CurrentPageId == bstrObjectID) Windows.CurrentWindow.CurrentPageId = (string)section.Element(Store + "Page")?.Attribute("ID") ?? "";
        }

        /// <summary>Closes the section: it is written once more and leaves the hierarchy.</summary>
        public void SyncHierarchy(string bstrHierarchyID)
        {
            var section = Section(bstrHierarchyID) ?? throw Error(unchecked((int)0x80042004), "The specified section does not exist: " + bstrHierarchyID);
            // A section with no pages leaves the hierarchy here, and one with pages is written
            // out. OneNote's SyncHierarchy only synchronizes and removes nothing.
            if (section.Elements(Store + "Page").Any()) Save(section); else sections.Remove(section);
        }

        public void GetPageContent(string bstrPageID, out string pbstrPageXmlOut, PageInfo pageInfoToExport = PageInfo.piBasic, XMLSchema xsSchema = XMLSchema.xs2013)
        {
            var page = Renamed(Page(bstrPageID), Ns(xsSchema));
            if ((pageInfoToExport & PageInfo.piSelection) == 0) foreach (var e in page.Descendants()) e.SetAttributeValue("selected", null);
            pbstrPageXmlOut = page.ToString();
        }

        /// <summary>Takes the page's given dates and adds the given outlines and images (the new ones take the selection).</summary>
        public void UpdatePageContent(string bstrPageChangesXmlIn, DateTime dateExpectedLastModified = default, XMLSchema xsSchema = XMLSchema.xs2013, bool force = false)
        {
            XElement changes;
            try { changes = Renamed(XElement.Parse(bstrPageChangesXmlIn), Store); }
            catch (System.Xml.XmlException) { throw Error(unchecked((int)0x80042000), "Attempting to import malformed XML"); }
            if (changes.Name.LocalName != "Page") throw Error(unchecked((int)0x80042001), "Attempting to import invalid XML");
            // Every child of the given page is appended as new content. OneNote replaces objects
            // whose objectID is already on the page, but here such objects are added again. The
            // expected date, schema and force arguments are ignored.
            var page = Page((string)changes.Attribute("ID"));
            var added = changes.Elements().ToList();
            if (added.Any(e => e.Attribute("selected") != null))
                foreach (var e in page.Descendants()) e.SetAttributeValue("selected", null);
            page.Add(added);
            page.SetAttributeValue("dateTime", (string)changes.Attribute("dateTime") ?? (string)page.Attribute("dateTime") ?? Now());
            page.SetAttributeValue("lastModifiedTime", (string)changes.Attribute("lastModifiedTime") ?? Now());
            Save(page.Parent);
        }

        public void NavigateTo(string bstrHierarchyObjectID, string bstrObjectID = "", bool fNewWindow = false)
        {
            // No window is shown, and bstrObjectID and fNewWindow are ignored; only the Window's
            // current IDs change. OneNote displays the object and can open a new window.
            var section = Section(bstrHierarchyObjectID) ?? Page(bstrHierarchyObjectID).Parent;
            var window = Windows.CurrentWindow;
            window.CurrentNotebookId = openSectionsId;
            window.CurrentSectionId = (string)section.Attribute("ID");
            window.CurrentPageId = section.Elements(Store + "Page").Any(p => (string)p.Attribute("ID") == bstrHierarchyObjectID)
                ? bstrHierarchyObjectID : (string)section.Element(Store + "Page")?.Attribute("ID") ?? "";
        }

        /// <summary>Writes the page (or section) to a new section file.</summary>
        public void Publish(string bstrHierarchyID, string bstrTargetFilePath, PublishFormat pfPublishFormat = PublishFormat.pfOneNote, string bstrCLSIDofExporter = "")
        {
            if (File.Exists(bstrTargetFilePath)) throw Error(unchecked((int)0x80042006), "Unable to access the referenced file: " + bstrTargetFilePath);
            var section = Section(bstrHierarchyID);
            var pages = section != null ? section.Elements(Store + "Page") : new[] { Page(bstrHierarchyID) };
            // Always writes the section XML, whatever format or exporter is asked for, whereas
            // OneNote writes the requested format, such as PDF or MHTML.
            File.WriteAllText(bstrTargetFilePath, new XElement(Store + "Section", pages.Select(p => Renamed(p, Store))).ToString());
        }
    }
}
