// OneNote add-in RenneTia (102) in the OneNote stand-in (stubs/OneNote), behind its licence check (module 600, which
// refuses here: the group stays hidden, see stubs/OfficeHost): the note copy it opens at startup, and at shutdown the
// note into the DMS (on the DMS fixture of 025) where module 1500 is licensed, or the unused copy thrown away. The
// licence object stands for a licence that the check would have handed on; the host stand-in starts it as the README's
// OneNote example does. Referenced under an alias: its Connect and AppSettings have the names of other programs' classes.
extern alias RenneTia;
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Threading;
using System.Xml.Linq;
using CS.Tests.DMS;
using CS.Tests.Shared;
using LIC_Check_Interfaces;
using Microsoft.Win32;
using Xunit;
using Adresse = RenneTia::Classes.DataClasses.Adresse;
using AppSettings = RenneTia::AppSettings;
using Connect = RenneTia::Connect;
using OneNote = Microsoft.Office.Interop.OneNote;

namespace CS.Tests.RenneTia
{
    /// <summary>A licence with the given modules active (the add-ins ask it IstModulAktiviert only).</summary>
    sealed class Freigabe : RealProxy
    {
        readonly int[] _module;
        public Freigabe(params int[] module) : base(typeof(ILizenzierung)) { _module = module; }
        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            object result = call.MethodName == "get_IstModulAktiviert" ? (object)_module.Contains((int)call.Args[0]) : "";
            return new ReturnMessage(result, null, 0, call.LogicalCallContext, call);
        }
    }

    public class RenneTiaTests : IClassFixture<DmsFixture>
    {
        readonly DmsFixture _f;
        readonly Connect _connect = new Connect();
        readonly OneNote.Application _oneNote = new OneNote.Application();
        readonly string _notiz;
        Array _custom = new object[0];

        public RenneTiaTests(DmsFixture f)
        {
            _f = f;
            string vorlage = Path.Combine(f.VelvelorPfad, "Vorlage.one");
            File.WriteAllText(vorlage, "<one:Section xmlns:one=\"http://schemas.microsoft.com/office/onenote/2013/onenote\"><one:Page name=\"Aufmaß\" " +
                                       "dateTime=\"2026-01-05T08:00:00.000Z\" lastModifiedTime=\"2026-01-05T09:00:00.000Z\" /></one:Section>");
            _notiz = Path.Combine(f.VelvelorPfad, "Dokumente", "Kunden", "10001", "Journal", Guid.NewGuid().ToString("N") + ".one");
            AppSettings.Clear();
            AppSettings.OneNoteApp = _oneNote;
            AppSettings.DataAccess = new Common.VB.Classes.DataAccess { DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL, Server = f.Sql.DataSource, User = SqlServerStandIn.User, Password = SqlServerStandIn.Password, FirmenNr = 1 };
            AppSettings.QuellDatei = vorlage;
            AppSettings.NotizDatei = _notiz;
            AppSettings.AdressArt = Adresse.EnumAdressArt.Kunde;
            AppSettings.KundenNr = "10001";
            AppSettings.ProjektNr = "4711";
            AppSettings.DokuMan = f.Dms;
            f.Dms.HauptkategorieSpeichern("I50", "Notizen", false, "", false, false);
        }

        XElement Seite()
        {
            _oneNote.GetHierarchy(null, OneNote.HierarchyScope.hsPages, out var xml);
            return XElement.Parse(xml).Descendants().SingleOrDefault(e => e.Name.LocalName == "Page");
        }

        int Archiviert() => Convert.ToInt32(_f.Scalar("Dokumentenmanagement", "SELECT COUNT(*) FROM Dokumente WHERE Filename LIKE @p0", "%" + Path.GetFileName(_notiz)));

        [Fact]
        public void Notiz_AusVorlageAngelegtUndBeimBeendenArchiviert()
        {
            AppSettings.Lizenzierung = (ILizenzierung)new Freigabe(1500).GetTransparentProxy();
            _connect.OnStartupComplete(ref _custom);
            Thread.Sleep(2500);

            // the copy of the template is open in OneNote, its page dated now (a page nobody has written on)
            var seite = Seite();
            Assert.True(File.Exists(_notiz));
            Assert.Equal(_oneNote.Windows.CurrentWindow.CurrentPageId, (string)seite.Attribute("ID"));
            Assert.Equal((string)seite.Attribute("dateTime"), (string)seite.Attribute("lastModifiedTime"));
            Assert.StartsWith(DateTime.UtcNow.ToString("yyyy-MM-dd"), (string)seite.Attribute("dateTime"));

            // the user writes on the page; at shutdown the note goes into the DMS
            Thread.Sleep(1100);
            _oneNote.UpdatePageContent($"<one:Page xmlns:one=\"http://schemas.microsoft.com/office/onenote/2010/onenote\" ID=\"{seite.Attribute("ID").Value}\"><one:Outline><one:OEChildren><one:OE><one:T>Dach 12 m²</one:T></one:OE></one:OEChildren></one:Outline></one:Page>", default, OneNote.XMLSchema.xs2010);
            _connect.OnBeginShutdown(ref _custom);

            Assert.True(File.Exists(_notiz));
            Assert.Equal(1, Archiviert());
            Assert.Equal("Dokument aus OneNote Add-In", _f.Scalar("Dokumentenmanagement", "SELECT Bezeichnung FROM Dokumente WHERE Filename LIKE @p0", "%" + Path.GetFileName(_notiz)));
        }

        [Fact]
        public void Notiz_UnbeschriebenVerworfen_OhneDmsLizenzNichtArchiviert()
        {
            // without module 1500 nothing goes to the DMS; the unused copy is removed
            AppSettings.Lizenzierung = (ILizenzierung)new Freigabe().GetTransparentProxy();
            _connect.OnStartupComplete(ref _custom);
            Thread.Sleep(2500);
            _connect.OnBeginShutdown(ref _custom);
            Thread.Sleep(2000);

            Assert.Null(Seite());
            Assert.False(File.Exists(_notiz));
            Assert.Equal(0, Archiviert());
        }

        [Fact]
        public void Adressen_FuerDieSuchlisteMitAnschrift()
        {
            // the list the address search shows, and the address text that goes onto the page: name in reading order,
            // the post box (with its postcode) before the street
            _f.Execute("Velvelor001", "INSERT INTO SKunde_Adressen (KundenNr, AdressAnrede, Name1, [Straße], Postfach, NKZ, PLZ1, PLZ2, Ort) " +
                                      "VALUES ('20001', 'Herr', 'Muster, Max', 'Hauptstr. 1', '1234', 'D', '30159', '30001', 'Hannover')");
            string msg = "";
            var adresse = Adresse.GetAdressenListe(AppSettings.DataAccess, Adresse.EnumAdressArt.Kunde, ref msg).Single(a => a.KundenNr == "20001");
            Assert.Equal("", msg);
            Assert.Equal("Herr\r\nMax Muster\r\nPostfach 1234\r\nD-30001 Hannover\r\n", adresse.GetAnschrift());
        }

        /// <summary>Runs stubs/OfficeHost as the README's OneNote example does, in a domain of its own whose folder (this
        /// one) holds RenneTia beside the PresentationFramework stand-in; the user closes each message box.</summary>
        static void OfficeHostStarten()
        {
            var domain = AppDomain.CurrentDomain;
            var output = new StringWriter();
            Console.SetOut(output);
            var boxes = MessageBoxes.Of(() => domain.SetData("exit", domain.ExecuteAssembly((string)domain.GetData("host"), new[] { "OneNote", "RenneTia.Connect" })));
            domain.SetData("boxes", string.Join("\n", boxes));
            domain.SetData("output", output.ToString());
        }

        [Fact]
        public void OfficeHost_FindetDasAddInUndStartetEsHinterDerLizenzpruefung()
        {
            File.WriteAllText(Path.Combine(_f.VelvelorPfad, "calsavex.ini"), $"[Version]\r\nSQLServer={_f.Sql.DataSource}\r\nSQLUser={SqlServerStandIn.User}\r\nSQLPasswort={SqlServerStandIn.Password}\r\n");
            using (var key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(@"Software\Calvario\Pfade"))
            {
                key.SetValue("Velvelor", _f.VelvelorPfad);
                key.Flush(); // read in the host's domain, which has a registry cache of its own
            }
            var domain = AppDomain.CreateDomain("OfficeHost", null, new AppDomainSetup { ApplicationBase = Path.GetDirectoryName(typeof(RenneTiaTests).Assembly.Location) });
            try
            {
                domain.SetData("host", Path.Combine(SqlServerStandIn.RepoRoot, "stubs", "OfficeHost", "bin", "Debug", "net48", "OfficeHost.exe"));
                domain.DoCallBack(OfficeHostStarten);

                // the licence check refuses (module 600): its box, the group hidden, the host ends normally
                Assert.Equal(0, domain.GetData("exit"));
                Assert.Contains("Lizenz", (string)domain.GetData("boxes"));
                Assert.Contains("group GroupCalvario hidden", (string)domain.GetData("output"));
            }
            finally { AppDomain.Unload(domain); }
        }

        [Fact]
        public void Ribbon_NenntNurVorhandeneRueckrufeUndBilder()
        {
            var ribbon = XElement.Parse(_connect.GetCustomUI("Microsoft.OneNote"));
            var rueckrufe = ribbon.DescendantsAndSelf().SelectMany(e => e.Attributes())
                .Where(a => a.Name.LocalName == "onAction" || a.Name.LocalName.StartsWith("get") || a.Name.LocalName.StartsWith("load") || a.Name.LocalName == "onLoad").Select(a => a.Value).Distinct();
            Assert.All(rueckrufe, r => Assert.NotNull(typeof(Connect).GetMethod(r, BindingFlags.Public | BindingFlags.Instance)));
            Assert.All(ribbon.Descendants().Select(e => (string)e.Attribute("image")).Where(i => i != null), i => Assert.NotNull(_connect.customUI_LoadImage(i)));
        }
    }
}
