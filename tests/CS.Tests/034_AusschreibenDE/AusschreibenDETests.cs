/*
 * Drives the catalogue dialog's flow without its window. It connects to a catalogue, sends the
 * search, exports a zip, unpacks it, reads the X81 positions into the main view model and writes
 * the caller's XML file. A lazily built host starts a local catalogue server from a JSON file,
 * writes a config whose AdeApiUrl points at it, and creates Dialog inside a separate AppDomain. As
 * a result, the program's code there reads that URL. The remaining tests call the API classes
 * directly to check connection errors, page callback parsing and the export parameter lists.
 */
extern alias AusschreibenDE;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Xml.Linq;
using Brineria.Ade.Api;
using Common.VB.Classes;
using CS.Tests.Licence;
using Xunit;
using Ade = AusschreibenDE::Utils;
using VMs = AusschreibenDE::ViewModels;

namespace CS.Tests.Ausschreiben
{
    /// <summary>
    /// 034's catalogue dialog as MainWindow joins it (WPF can't run here): connect, the user's search in the catalogue page,
    /// export into the temp folder, unzip, read the X81 file into the view model, write the caller's XML file. The program
    /// runs in its own AppDomain whose config file holds AdeApiUrl, pointing at the ADE stand-in (stubs/AdeServer).
    /// </summary>
    public class AusschreibenDETests
    {
        /// <summary>
        /// Built once, on first use, and shared by every test that reads Host.Value, so the server,
        /// the folder and the AppDomain serve them all.
        /// </summary>
        private static readonly Lazy<(string Folder, Dialog Dialog)> Host = new Lazy<(string, Dialog)>(() =>
        {
            var folder = Path.Combine(Path.GetTempPath(), "ade-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            // The three picture files that item mw-100 lists under "pictures".
            foreach (var picture in new[] { "ks1.png", "ks2.png", "ks3.png" }) File.WriteAllBytes(Path.Combine(folder, picture), new byte[] { 0x89, 0x50, 0x4E, 0x47 });
            // mw-100's long text is HTML; the expected Langtext shows the tags stripped, each
            // paragraph ending in a line break and &amp; turned into &.
            File.WriteAllText(Path.Combine(folder, "katalog.json"), @"{""catalogs"":[{""name"":""mauerwerk"",""title"":""Mauerwerk"",""items"":[
 {""id"":""mw-100"",""artNo"":""MW-100"",""shortText"":""Kalksandstein-Mauerwerk 17,5 cm"",""longText"":""<p>Mauerwerk aus <b>KS-Steinen</b>,</p><p>Dicke 17,5 cm &amp; Dünnbettmörtel.</p>"",""unit"":""m2"",""quantity"":12.5,""unitPrice"":48.2,""pictures"":[""ks1.png"",""ks2.png"",""ks3.png""]},
 {""id"":""mw-200"",""artNo"":""MW-200"",""shortText"":""Ziegel-Mauerwerk 24 cm"",""longText"":""<p>Hochlochziegel</p>"",""unit"":""m2"",""quantity"":8,""unitPrice"":61.5}]}]}");
            // The server listens on a free local URL. The same URL is written into the config
            // below, so the dialog in the other domain talks to this server.
            var url = TestHttp.FreeUrl();
            AdeServer.Program.Start(url, Path.Combine(folder, "katalog.json"));
            File.WriteAllText(Path.Combine(folder, "AusschreibenDE.exe.config"),
                $"<?xml version=\"1.0\"?><configuration><appSettings><add key=\"AdeApiUrl\" value=\"{url}\"/></appSettings></configuration>");
            // ApplicationBase is the test assembly folder, so the new domain can load Dialog's
            // assembly; the config file supplies AdeApiUrl.
            var setup = new AppDomainSetup
            {
                ApplicationBase = Path.GetDirectoryName(typeof(Dialog).Assembly.Location),
                ConfigurationFile = Path.Combine(folder, "AusschreibenDE.exe.config"),
            };
            var domain = AppDomain.CreateDomain("AusschreibenDE", null, setup);
            // Dialog derives from MarshalByRefObject, so the returned object is a proxy and its
            // calls run inside the new domain.
            return (folder, (Dialog)domain.CreateInstanceAndUnwrap(typeof(Dialog).Assembly.FullName, typeof(Dialog).FullName));
        });

        [Fact]
        public void SearchedPositionsGoIntoTheCallersFile()
        {
            // The aufruf subfolder is not created by the test before the dialog writes the file.
            var file = Path.Combine(Host.Value.Folder, "aufruf", "positionen.xml");
            // The search "kalksandstein" matches only mw-100, so the listed export yields a single
            // position.
            Assert.True(Host.Value.Dialog.Pick("mauerwerk", "kalksandstein", AdeExportSource.List, file, Host.Value.Folder));

            var position = Assert.Single(XDocument.Load(file).Root.Element("Positionen").Elements("Position"));
            Assert.Equal("MW-100", (string)position.Element("ArtikelNr"));
            Assert.Equal("Kalksandstein-Mauerwerk 17,5 cm", (string)position.Element("Kurztext"));
            Assert.Equal("Mauerwerk aus KS-Steinen,\nDicke 17,5 cm & Dünnbettmörtel.", (string)position.Element("Langtext"));
            Assert.Equal("m2", (string)position.Element("Einheit"));
            Assert.Equal(12.5, (double)position.Element("Menge"));
            // Preis is the total, quantity times unit price: 12.5 × 48.2 = 602.5.
            Assert.Equal(602.5, (double)position.Element("Preis"));
            Assert.Equal("mauerwerk", (string)position.Element("Katalog"));
            Assert.Equal("mw-100", (string)position.Element("CatalogItem"));
            // two of the three pictures are taken (BilderMaxSelLimit), each unpacked beside the X81 file
            var pictures = position.Element("Bilder").Elements("Bild").ToList();
            // Of mw-100's three pictures only two come back, numbered from 1.
            Assert.Equal(new[] { "1", "2" }, pictures.Select(b => (string)b.Element("BildNr")));
            Assert.EndsWith(@"\pictures\mw-100_ks1.png", (string)pictures[0].Element("DateiPfad"));
            // The written path uses backslashes; they are turned into slashes before checking that
            // the picture was unpacked.
            Assert.True(File.Exists(((string)pictures[0].Element("DateiPfad")).Replace('\\', '/')));
        }

        [Fact]
        public void RefusalsOfTheCatalogueEndTheJobWithoutAFile()
        {
            // nothing marked in the page: the export is refused, no file is written
            var file = Path.Combine(Host.Value.Folder, "leer.xml");
            // With nothing marked, ExportAsync reports false; Pick returns before unpacking, so
            // the caller's file is never written.
            Assert.False(Host.Value.Dialog.Pick("mauerwerk", "", AdeExportSource.Marked, file, Host.Value.Folder));
            Assert.False(File.Exists(file));
            // an unknown catalogue (the remembered one is gone): no start page, the window shows about:blank
            Assert.Null(Host.Value.Dialog.Connect("gibtsnicht"));
        }

        [Fact]
        public void UnreachableApiIsACommunicationError()
        {
            // A free URL has no listener, so the connect attempt fails with a communication error.
            var api = new AdeApi(TestHttp.FreeUrl(), "id", AdeApiVersion.V2, new ListLogger());
            var result = api.ConnectStartPage(AdeCatalogViewMode.Default, false, true, false);
            Assert.False(result.IsSuccess);
            Assert.Equal((int)AdeApiClientErrorCode.Communication, result.ErrorCode);
            // After a failed connect the API stays disconnected, and a later export fails with
            // NotConnected rather than trying the network.
            Assert.False(api.IsConnected);
            Assert.Equal((int)AdeApiClientErrorCode.NotConnected, api.Export(new AdeExportOptions(AdeExportFormat.Zip), AdeExportSource.List).ErrorCode);
        }

        [Fact]
        public void PageCallbacksRaiseTheHostsEvents()
        {
            // The scripting handler turns callback names and JSON arguments into typed events.
            var scripting = new AdeApiCallbackHandlerObjectForScripting(new ListLogger());
            var events = new List<string>();
            scripting.Export += (s, e) => events.Add("export " + e.ExportSource);
            scripting.LocationChanged += (s, e) => events.Add("location " + e.Location);
            // The source "marked" becomes Marked, and "catalog" becomes Catalog.
            scripting.Callback("export", "{\"source\":\"marked\"}");
            scripting.Callback("locationchanged", "{\"location\":\"catalog\"}");
            // An unknown location maps to the enum member spelled Unkown.
            scripting.Callback("locationchanged", "{\"location\":\"elsewhere\"}");
            // An unknown callback name raises no event: the list stays at three entries.
            scripting.Callback("unbekannt", "{}");
            Assert.Equal(new[] { "export Marked", "location Catalog", "location Unkown" }, events);
            // An unknown export source value throws ArgumentException.
            Assert.Throws<ArgumentException>(() => scripting.Callback("export", "{\"source\":\"alles\"}"));

            var navigation = new AdeApiCallbackHandlerUrlNavigation();
            navigation.LocationChanged += (s, e) => events.Add("navigated " + e.Location);
            // A URL with the adeapi scheme is handled (true) and raises LocationChanged with
            // StartPage.
            Assert.True(navigation.Callback(new Uri("adeapi://locationchanged?location=startpage")));
            // An ordinary http URL is not a callback and returns false.
            Assert.False(navigation.Callback(new Uri("http://127.0.0.1/s/x/catalog/mauerwerk/")));
            Assert.Equal("navigated StartPage", events.Last());
        }

        [Fact]
        public void ZipExportAsksForTheArchiveWithoutPhase()
        {
            var options = new AdeExportOptions(AdeExportFormat.Zip) { GaebExchangePhase = AdeGaebExchangePhase.X82, IncludeAttachments = true };
            // For the zip format the exchange phase is left out of the parameters even though it
            // is set; only format and attachments are sent.
            Assert.Equal(new[] { "format=zip", "withattachments=true" }, options.ToParamList().Select(p => p.Key + "=" + p.Value));
            // For GAEB XML the X82 phase appears as type=82.
            Assert.Contains("type=82", new AdeExportOptions(AdeExportFormat.GaebXml) { GaebExchangePhase = AdeGaebExchangePhase.X82 }.ToParamList().Select(p => p.Key + "=" + p.Value));
        }
    }

    /// <summary>The dialog's steps (MainWindow.Evt_Window_Loaded, DownloadDataAsync; Application: the XML writer) in the program's domain.</summary>
    public class Dialog : MarshalByRefObject
    {
        /// <summary>
        /// One manager per Dialog, living in the program's domain along with its connection state.
        /// </summary>
        private readonly Ade.AdeApiManager _manager = new Ade.AdeApiManager(new ListLogger());

        /// <summary>
        /// Returns the catalogue start page URL, or null when connecting fails.
        /// </summary>
        public string Connect(string catalog) => _manager.Connect(AdeCatalogViewMode.SearchArticle, catalog, true, true, true);

        public bool Pick(string catalog, string search, AdeExportSource source, string callerFile, string tempPath)
        {
            // the user searches in the catalogue page that the browser shows
            using (var web = new WebClient()) web.DownloadString(Connect(catalog) + "?q=" + Uri.EscapeDataString(search));
            // Each export gets a fresh zip name in the temp folder, and it is unpacked into a
            // folder of the same name.
            var zip = Path.Combine(tempPath, Guid.NewGuid() + ".zip");
            var options = new AdeExportOptions(AdeExportFormat.Zip) { GaebExchangePhase = AdeGaebExchangePhase.X82, IncludeAttachments = true };
            // Blocks on the asynchronous export; a refused export ends the job here with false.
            if (!_manager.ExportAsync(source, options, zip).Result) return false;
            var folder = Path.Combine(tempPath, Path.GetFileNameWithoutExtension(zip));
            Directory.CreateDirectory(folder);
            string error = null;
            ZipFileHelper.ExtractToDirectory(zip, folder, ZipFileHelper.Overwrite.Always, "", ref error, null);
            var vm = new VMs.MainWindowViewModel(new AusschreibenDE::DataClasses.AppSettings { TempPath = tempPath }, null, null);
            // Reads the first X81 file found in the unpacked folder and adds each position to the
            // view model.
            Ade.AdeBrineriaGaebXmlReader.ReadPositionen(Directory.GetFiles(folder, "*.X81").First())
                .ForEach(pos => vm.PosHinzu(new VMs.AusschreibenPositionViewModel(pos, "P"), -1));
            new Ade.AusschreibenPositionenXmlWriter(vm.Positionen).WriteXml(callerFile);
            // Pick's result is the disconnect's result, so a true answer also means the connection
            // was closed.
            return _manager.Disconnect();
        }
    }

    /// <summary>
    /// Keeps every log message in Lines instead of writing it anywhere; a null message is stored as
    /// null.
    /// </summary>
    public class ListLogger : AdeApiLoggerBase
    {
        public readonly List<string> Lines = new List<string>();
        public override void Debug(object message) => Lines.Add(message?.ToString());
        public override void DebugFormat(string format, params object[] args) => Lines.Add(string.Format(format, args));
        public override void Info(object message) => Lines.Add(message?.ToString());
        public override void InfoFormat(string format, params object[] args) => Lines.Add(string.Format(format, args));
        public override void Error(object message) => Lines.Add(message?.ToString());
        public override void ErrorFormat(string format, params object[] args) => Lines.Add(string.Format(format, args));
    }
}
