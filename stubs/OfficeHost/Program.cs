// Stand-in for the Office host programs (Word, OneNote): not Office. Does the host's part for a COM add-in: finds the
// add-in class by its ProgId (COM registration doesn't exist here: the add-in assemblies beside the host are searched),
// starts the host's object model (the Word and OneNote stand-ins), calls OnConnection, loads the ribbon XML that
// GetCustomUI returns (onLoad, loadImage, getVisible callbacks), OnStartupComplete, then "clicks" the ribbon controls
// named on the command line (onAction) where the ribbon shows them, and OnBeginShutdown/OnDisconnection. Prints what
// the ribbon showed and the document or notebook afterwards.
//   OfficeHost.exe Word <ProgId> [control id ...]
//   OfficeHost.exe OneNote <ProgId> [--open <section.one>] [control id ...]
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Xml.Linq;
using Extensibility;
using Microsoft.Office.Core;
using Word = Microsoft.Office.Interop.Word;
using OneNote = Microsoft.Office.Interop.OneNote;

namespace OfficeHost
{
    internal sealed class RibbonControl : IRibbonControl
    {
        public string Id { get; set; }
        public string Tag { get; set; }
    }

    internal sealed class RibbonUI : IRibbonUI
    {
        public void Invalidate() { }
    }

    internal sealed class AddIn : COMAddIn
    {
        public string ProgId { get; set; }
    }

    internal static class Program
    {
        [STAThread]
        private static int Main(string[] args)
        {
            if (args.Length < 2 || args[0] != "Word" && args[0] != "OneNote")
            {
                Console.Error.WriteLine("OfficeHost.exe Word|OneNote <ProgId> [--open <section.one>] [control id ...]");
                return 2;
            }
            var progId = args[1];
            var type = Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll")
                .SelectMany(f =>
                {
                    // an add-in assembly may hold types this host can't load (WPF controls under Mono): the others count
                    try { return Assembly.LoadFrom(f).GetTypes(); }
                    catch (ReflectionTypeLoadException e) { return e.Types.Where(t => t != null).ToArray(); }
                    catch (Exception) { return new Type[0]; }
                })
                .FirstOrDefault(t => ProgId(t) == progId);
            if (type == null) { Console.Error.WriteLine("No add-in registered as " + progId); return 1; }
            var addIn = Activator.CreateInstance(type);
            var rest = args.Skip(2).ToList();

            object application;
            if (args[0] == "Word") application = new Word.Application();
            else
            {
                var oneNote = new OneNote.Application();
                oneNote.Windows.CurrentWindow.WindowHandle = (ulong)new System.Windows.Forms.Form { Text = "OneNote" }.Handle.ToInt64();
                var open = rest.IndexOf("--open");
                if (open >= 0)
                {
                    oneNote.OpenHierarchy(rest[open + 1], "", out var sectionId, OneNote.CreateFileType.cftSection);
                    oneNote.NavigateTo(sectionId);
                    rest.RemoveRange(open, 2);
                }
                application = oneNote;
            }

            Array custom = new object[0];
            var extensibility = (IDTExtensibility2)addIn;
            extensibility.OnConnection(application, ext_ConnectMode.ext_cm_Startup, new AddIn { ProgId = progId }, ref custom);

            var ribbon = XElement.Parse(((IRibbonExtensibility)addIn).GetCustomUI(args[0] == "Word" ? "Microsoft.Word.Document" : "Microsoft.OneNote"));
            var onLoad = (string)ribbon.Attribute("onLoad");
            if (onLoad != null) Call(addIn, onLoad, new RibbonUI());
            var loadImage = (string)ribbon.Attribute("loadImage");
            foreach (var image in ribbon.Descendants().Select(e => (string)e.Attribute("image")).Where(i => i != null).Distinct())
                Console.WriteLine("image " + image + ": " + (Call(addIn, loadImage, image) == null ? "none" : "loaded"));
            extensibility.OnStartupComplete(ref custom);

            if (application is OneNote.Application opened)
            {
                Thread.Sleep(2000); // the add-in finishes the note it opens at startup
                opened.GetHierarchy(null, OneNote.HierarchyScope.hsPages, out var atStart);
                Console.WriteLine("open at startup:" + Environment.NewLine + atStart);
            }
            foreach (var group in ribbon.Descendants().Where(e => e.Name.LocalName == "group"))
                Console.WriteLine("group " + (string)group.Attribute("id") + (Visible(addIn, group) ? " shown" : " hidden"));
            foreach (var id in rest)
            {
                var control = ribbon.Descendants().FirstOrDefault(e => (string)e.Attribute("id") == id);
                if (control == null) { Console.WriteLine(id + ": no such control"); continue; }
                if (!control.AncestorsAndSelf().All(e => Visible(addIn, e))) { Console.WriteLine(id + ": hidden, not clicked"); continue; }
                Console.WriteLine(id + ": clicked");
                Call(addIn, (string)control.Attribute("onAction"), Control(control));
                Thread.Sleep(3000); // the user's pace: the add-in's work threads finish before the next click
            }

            extensibility.OnBeginShutdown(ref custom);
            extensibility.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, ref custom);

            if (application is Word.Application word)
            {
                var document = word.ActiveDocument;
                Console.WriteLine("document " + Path.Combine(document.Path, document.Name) + ":");
                Console.WriteLine(document.Content.Text.Replace("\r", Environment.NewLine));
                foreach (Word.FormField field in document.FormFields) Console.WriteLine("form field " + field.Name + " = " + field.Result);
                foreach (Word.Variable variable in document.Variables) Console.WriteLine("variable " + variable.Name + " = " + variable.Value);
            }
            else
            {
                ((OneNote.Application)application).GetHierarchy(null, OneNote.HierarchyScope.hsPages, out var hierarchy);
                Console.WriteLine("open at shutdown:" + Environment.NewLine + hierarchy);
            }
            return 0;
        }

        private static string ProgId(Type type)
        {
            try { return type.GetCustomAttribute<ProgIdAttribute>()?.Value; }
            catch (TypeLoadException) { return null; } // its attributes name types that don't load here: no add-in
        }

        private static RibbonControl Control(XElement e) => new RibbonControl { Id = (string)e.Attribute("id"), Tag = (string)e.Attribute("tag") ?? "" };

        private static bool Visible(object addIn, XElement e)
        {
            var getVisible = (string)e.Attribute("getVisible");
            return getVisible == null || (bool)Call(addIn, getVisible, Control(e));
        }

        private static object Call(object addIn, string callback, object argument) =>
            addIn.GetType().GetMethod(callback, BindingFlags.Public | BindingFlags.Instance).Invoke(addIn, new[] { argument });
    }
}
