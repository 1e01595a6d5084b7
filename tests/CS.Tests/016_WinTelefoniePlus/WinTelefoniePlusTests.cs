// WinTelefoniePlus (016) behind its licence check (module 1400, which refuses here): frmMain wired as Evt_frmMain_Load
// wires it after the check (TAPI stand-in stubs/AddTapi fed through ADDTAPI_FEED, settings, login, company), on the
// SQL Server stand-in. Needs DISPLAY (Xvfb). 016 is referenced under an alias: its UI.Forms.frmMain and
// Classes.AppSettings have the names of other programs' classes.
extern alias WinTelefoniePlus;
using System;
using System.Threading;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Common.VB.Classes;
using Common.VB.Data.Entities;
using CS.Tests.Shared;
using Traysoft.AddTapi;
using Xunit;
using AppSettings = WinTelefoniePlus::Classes.AppSettings;
using DataService = WinTelefoniePlus::Classes.DataService;
using Einstellungen = WinTelefoniePlus::Common.VB.Data.Entities.XTelefoniePlusGlobalEinstellungen;
using frmMain = WinTelefoniePlus::UI.Forms.frmMain;
using frmSettings = WinTelefoniePlus::UI.Forms.frmSettings;
using PhoneCallInfoControl = WinTelefoniePlus::UI.Controls.PhoneCallInfoControl;

namespace CS.Tests.WinTelefoniePlus
{
    /// <summary>
    /// Built once by xUnit and shared by every test of WinTelefoniePlusTests, so the rows and
    /// registry entry made here hold for all of them.
    /// </summary>
    public class Datenbanken : SqlServerStandIn
    {
        public Datenbanken() : base("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql")
        {
            // the user's company list (a table per user, cd<BenutzerNr>_Firma) and the caller's address
            var da = Da(this);
            // Company RecordNr 1 is the one Letzte_Firma = 1 selects when the test constructor
            // sets FirmenNr.
            da.DBNonQuery("cd1", "CREATE TABLE cd1_Firma ([RecordNr] int NOT NULL PRIMARY KEY, [Firmenname] nvarchar(100) NULL, [Brief] nvarchar(255) NULL, " +
                                 "[AngelegtWer] nvarchar(50) NULL, [AngelegtWann] datetime NULL, [GeändertWer] nvarchar(50) NULL, [GeändertWann] datetime NULL)", null);
            da.DBNonQuery("cd1", "INSERT INTO cd1_Firma (RecordNr, Firmenname) VALUES (1, 'Dachbau Muster GmbH')", null);
            // User number 1 matches BenutzerNr in the global settings, so its name is the one the
            // form shows after login.
            da.DBNonQuery("Velvelor", "INSERT INTO Velvelor_Passwd (Nummer, Name) VALUES (1, 'Anna Berger'), (2, 'Ben Kurz')", null);
            // the Velvelor folder with calsavex.ini, found through the registry as installed (the call list's transaction
            // scopes read DTC there, once a process; DTC=0: Mono's SqlClient takes part in no distributed transaction)
            var folder = Path.Combine(Path.GetTempPath(), "telefonieplus-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(folder, "calsavex.ini"), "[Sonstiges]\r\nDTC=0\r\n");
            using (var key = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32).CreateSubKey(@"Software\Codex\Pfade"))
                key.SetValue("Velvelor", folder);
            // A static switch: it stays off for every later test in the same process, not just
            // this fixture.
            Common.VB.Classes.Transactions.TransactionScopeFactory.TransactionScopesEnabled = false;
            // The stored Telefon1 carries spaces and a slash, yet the tests expect an incoming
            // digits-only number to find this row.
            da.DBNonQuery("SKunde", "INSERT INTO SKunde_Adressen (KundenNr, Name1, [Straße], PLZ1, Ort, Telefon1) VALUES ('1001', 'Müller Bedachungen', 'Hauptstr. 1', '30159', 'Hannover', '0511 / 12 34 56')", null);
        }

        public static DataAccess Da(SqlServerStandIn sql) => new DataAccess
        {
            DBType = DataAccess.EnumDBType.SQLSERVER, Server = sql.DataSource, User = User, Password = Password, FirmenNr = 1
        };
    }

    public class WinTelefoniePlusTests : IClassFixture<Datenbanken>, IDisposable
    {
        /// <summary>The UI thread's message loop for posted work: queued here, run by Warten on the test thread.</summary>
        sealed class MessageLoop : SynchronizationContext
        {
            readonly System.Collections.Concurrent.ConcurrentQueue<Action> _queue = new System.Collections.Concurrent.ConcurrentQueue<Action>();
            public override void Post(SendOrPostCallback d, object state) => _queue.Enqueue(() => d(state));
            /// <summary>
            /// Dequeues until the queue is empty, so work posted while an action runs is run in the
            /// same call.
            /// </summary>
            public void Run() { while (_queue.TryDequeue(out var a)) a(); }
        }
        /// <summary>
        /// Static because Warten is static; one queue serves every test instance.
        /// </summary>
        static readonly MessageLoop _loop = new MessageLoop();
        /// <summary>
        /// The context in place before the swap, put back in Dispose.
        /// </summary>
        readonly SynchronizationContext _context;

        readonly DataAccess _da;
        readonly string _feed = Path.GetTempFileName();
        readonly AppSettings _settings = new AppSettings();
        readonly frmMain _frm;
        readonly List<string> _gewaehlt = new List<string>();
        readonly EventHandler<TapiEventArgs> _waehlen;

        public WinTelefoniePlusTests(Datenbanken sql)
        {
            _da = Datenbanken.Da(sql);
            // The fixture's database outlives each test, so the call list is emptied to let the
            // counts start at zero.
            _da.DBNonQuery("Tat", "DELETE FROM Tat_Anrufliste", null);
            string err = "";
            // The global settings are stored before the form exists, so
            // GetXTelefoniePlusGlobalEinstellungen below reads them back; err must stay empty.
            new DataService(_da).UpdateXTelefoniePlusGlobalEinstellungen(new Einstellungen
            {
                TapiLine = "Leitung 1", BenutzerNr = 1, Letzte_Firma = 1, AnruflisteAnzeigen = true,
                Amtskennziffer = "0", TelefonanlageFiltertAmtskennziffer = true, AmtskennzifferWennTelNrZeichen = "3"
            }, ref err);
            Assert.Equal("", err);
            Environment.SetEnvironmentVariable("ADDTAPI_FEED", _feed);
            _frm = new frmMain();
            // The real Load handler is detached so Show does not run it; the steps below repeat it
            // by reflection from after its licence check.
            _frm.Load -= _frm.Evt_frmMain_Load;
            _frm.Show();
            // Evt_frmMain_Load from its licence check on: TAPI, services, event handlers, settings, login and company
            // (Load runs on the UI thread, whose message loop gets the events; Mono marshals a WindowsFormsSynchronizationContext
            // to the thread that first used one, so this thread's loop is stood in by a queue that Warten works off)
            _context = SynchronizationContext.Current;
            // Installed after Show and before TapiApp.Initialize, so work posted for the TAPI
            // events lands in _loop and runs only when Warten drains it.
            SynchronizationContext.SetSynchronizationContext(_loop);
            TapiApp.Initialize("WinTelefoniePlus");
            _settings.DataAccess = _da;
            // Private fields of frmMain, set by reflection because the Load handler that would
            // assign them is skipped.
            Set("_AppSettings", _settings);
            Set("_DataService", new DataService(_da));
            Set("_Benutzer", new VelvelorPasswd());
            // Each TAPI event is forwarded to the form's private handler of that name;
            // CallDisconnected goes to Evt_TapiCall_CallDisconnected.
            TapiApp.IncomingCall += Handler<TapiEventArgs>("Evt_TapiApp_IncomingCall");
            TapiApp.OutgoingCall += Handler<TapiEventArgs>("Evt_TapiApp_OutgoingCall");
            TapiApp.CallConnected += Handler<TapiEventArgs>("Evt_TapiApp_CallConnected");
            TapiApp.CallDisconnected += Handler<TapiEventArgs>("Evt_TapiCall_CallDisconnected");
            // Handlers are attached before the settings are read and the menu item is checked
            // below, so those changes reach them.
            Ctl<ComboBox>("cmbFirma").SelectedIndexChanged += (s, e) => Call("Evt_cmbFirma_SelectedIndexChanged", s, e);
            foreach (var name in new[] { "tsmiLetzte10Anzeigen", "tsmiLetzte20Anzeigen", "tsmiLetzte30Anzeigen" })
                Menu(name).CheckedChanged += (s, e) => Call("Evt_tsmiLetzteAnzeigen_CheckedChanged", s, e);
            // The filter list is filled by hand and its first entry, all calls, selected.
            Ctl<ComboBox>("cmbFilterAnrufliste").Items.AddRange(new object[] { "Alle Anrufe anzeigen", "Eingehende anzeigen", "Ausgehende anzeigen" });
            Ctl<ComboBox>("cmbFilterAnrufliste").SelectedIndex = 0;
            // Read back from the database so the PropertyChanged handler sits on the very object
            // the form's settings hold.
            _settings.Einstellungen = new DataService(_da).GetXTelefoniePlusGlobalEinstellungen(ref err);
            _settings.Einstellungen.PropertyChanged += (s, e) => Call("Evt_Einstellungen_PropertyChanged", s, e);
            _settings.FirmenNr = _settings.Einstellungen.Letzte_Firma;
            // Checking the item fires Evt_tsmiLetzteAnzeigen_CheckedChanged through the handler
            // wired above.
            Menu("tsmiLetzte30Anzeigen").Checked = true;
            Call("Anmeldung", false);
            Call("InitializePhoneCallInfoControl", new Anrufliste(), null);
            Call("AnruflisteGridEinAusblenden");
            // Subscribed after the form's own OutgoingCall handler, so in the multicast order it
            // runs after that one.
            _waehlen = (s, e) => _gewaehlt.Add(e.Call.CalledID);
            TapiApp.OutgoingCall += _waehlen;
        }

        public void Dispose()
        {
            TapiApp.OutgoingCall -= _waehlen;
            // TapiApp's events are static; their backing fields are cleared so no handler bound to
            // this test's form is called in the next test.
            foreach (var evt in new[] { "IncomingCall", "OutgoingCall", "CallConnected", "CallDisconnected" })
                typeof(TapiApp).GetField(evt, BindingFlags.Static | BindingFlags.NonPublic).SetValue(null, null);
            _frm.Dispose();
            File.Delete(_feed);
            SynchronizationContext.SetSynchronizationContext(_context);
        }

        void Set(string field, object value) =>
            typeof(frmMain).GetField(field, BindingFlags.Instance | BindingFlags.NonPublic).SetValue(_frm, value);

        /// <summary>
        /// Reaches private and public instance methods by name and returns whatever the method
        /// returns.
        /// </summary>
        object Call(string method, params object[] args) =>
            typeof(frmMain).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).Invoke(_frm, args);

        EventHandler<T> Handler<T>(string method) => (s, e) => Call(method, s, e);

        /// <summary>
        /// Searches nested controls too and takes the first match; a name not found throws when the
        /// empty array is indexed.
        /// </summary>
        T Ctl<T>(string name) where T : Control => (T)_frm.Controls.Find(name, true)[0];

        /// <summary>
        /// Menu items are not controls, so they are read from the form's private field of the same
        /// name with a leading underscore.
        /// </summary>
        ToolStripMenuItem Menu(string name) =>
            (ToolStripMenuItem)typeof(frmMain).GetField("_" + name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(_frm);

        /// <summary>A line for the TAPI stand-in, then the message loop until the condition holds (5 s at most).</summary>
        void Tapi(string command, Func<bool> until)
        {
            // One command a line; appending keeps the lines written earlier in the test.
            File.AppendAllText(_feed, command + "\n");
            Warten(until);
        }

        static void Warten(Func<bool> until)
        {
            // Polls until the condition holds or 15 seconds pass: queued posts, then pending
            // WinForms messages, then a 20 ms pause; the final assertion fails the test on
            // timeout.
            var ende = DateTime.Now.AddSeconds(15);
            while (!until() && DateTime.Now < ende) { _loop.Run(); Application.DoEvents(); System.Threading.Thread.Sleep(20); }
            Assert.True(until());
        }

        /// <summary>
        /// The panel of a call is the first control on the selected tab.
        /// </summary>
        PhoneCallInfoControl Info => (PhoneCallInfoControl)Ctl<TabControl>("TabControl1").SelectedTab.Controls[0];

        List<Anrufliste> Anrufe()
        {
            string err = "";
            // Ordered by RecordNr, so index 0 is the earliest logged call.
            return new DataService(_da).GetListAnrufeByBenutzerNr(1, false, false, "Alle", 30, ref err).OrderBy(a => a.RecordNr).ToList();
        }

        [Fact]
        public void IncomingCall_FindsTheCaller_ShowsThePanel_AndSavesTheNote_InTheCallList()
        {
            Assert.Equal("Anna Berger", Ctl<Label>("lblUsername").Text);
            // Waits until a tab titled with the caller's number is selected, the sign that the
            // panel for that call is up.
            Tapi("incoming;Leitung 1;0511123456", () => Ctl<TabControl>("TabControl1").SelectedTab.Text == "Anruf 0511123456");

            Assert.StartsWith("Müller Bedachungen, Hauptstr. 1, 30159 Hannover", Info.Controls.Find("lblInfo", true)[0].Text);
            var anruf = Assert.Single(Anrufe());
            Assert.Equal(("Eingehend", "K", "1001", "Müller Bedachungen, Hannover", "Anna Berger"),
                         (anruf.Status, anruf.KundenArt, anruf.KundenNr, anruf.KundenNameOrt, anruf.Benutzer));

            Info.Controls.Find("txtNotice", true)[0].Text = "Bittet um Rückruf wegen Angebot";
            ((Button)Info.Controls.Find("btnSave", true)[0]).PerformClick();
            // The note is in the database right after the click, and the grid row shows it too.
            Assert.Equal("Bittet um Rückruf wegen Angebot", Assert.Single(Anrufe()).Notiz);
            var grid = Ctl<DataGridView>("gridAnrufliste");
            Assert.Equal("Bittet um Rückruf wegen Angebot", grid.Rows[0].Cells["Notiz"].Value);
            Assert.Equal("Müller Bedachungen, Hannover", grid.Rows[0].Cells["KundenNameOrt"].Value);
            // A double-click on the first row; DoEvents then handles the messages it queues.
            Call("Evt_gridAnrufliste_CellDoubleClick", null, new DataGridViewCellEventArgs(0, 0));
            Application.DoEvents();
        }

        [Fact]
        public void DialFromTheList_PrefixesTheOutsideLine_AndLogsTheOutgoingCall()
        {
            Tapi("incoming;Leitung 1;0511123456", () => Anrufe().Count == 1);
            // The double-click copies the logged number into the number box.
            Call("Evt_gridAnrufliste_CellDoubleClick", null, new DataGridViewCellEventArgs(0, 0));
            Assert.Equal("0511123456", Ctl<ComboBox>("cmbTelephoneNumber").Text);

            Ctl<Button>("btnAcceptCall").PerformClick();
            Warten(() => Anrufe().Count == 2);
            // Worked example: the outside-line prefix 0 goes before the ten-digit number, giving
            // eleven digits, while the logged outgoing call keeps the number without it.
            Assert.Equal(new[] { "00511123456" }, _gewaehlt);
            var ausgehend = Anrufe()[1];
            Assert.Equal(("Ausgehend", "0511123456", "1001"), (ausgehend.Status, ausgehend.TelefonNummer, ausgehend.KundenNr));

            // a number no longer than AmtskennzifferWennTelNrZeichen (3) is internal: dialled without the prefix
            Ctl<ComboBox>("cmbTelephoneNumber").Text = "21";
            Ctl<Button>("btnAcceptCall").PerformClick();
            Warten(() => _gewaehlt.Count == 2);
            // Two characters, not more than 3, so dialled as typed.
            Assert.Equal("21", _gewaehlt[1]);
        }

        [Fact]
        public void MissedCall_StaysEingehend_AndItsEmptyPanelCloses()
        {
            Tapi("incoming;Leitung 1;040999", () => Anrufe().Count == 1);
            // After disconnecting, the tab title falls back to Anruf with nothing after it, so the
            // panel of the unanswered call is gone.
            Tapi("disconnected", () => Ctl<TabControl>("TabControl1").SelectedTab.Text.Trim() == "Anruf");
            var anruf = Assert.Single(Anrufe());
            Assert.Equal(("Eingehend", "", ""), (anruf.Status, anruf.KundenNameOrt, anruf.Notiz));
            // The status column holds an image, a Bitmap, not text.
            Assert.IsType<System.Drawing.Bitmap>(Ctl<DataGridView>("gridAnrufliste").Rows[0].Cells["StatusBild"].Value);
        }

        [Fact]
        public void IncomingCall_WithoutCallerNumber_IsLogged_WhenThePhoneSystemKeepsThePrefix()
        {
            // With this private flag set false, a call with no number is still logged, with an
            // empty TelefonNummer.
            Set("_TelefonanlageFiltertAmtskennziffer", false);
            Tapi("incoming;Leitung 1;", () => Anrufe().Count == 1);
            Assert.Equal(("Eingehend", ""), (Anrufe()[0].Status, Anrufe()[0].TelefonNummer));
        }

        [Fact]
        public void Settings_AreSaved_AsTheyChange()
        {
            // Checked before the dialog opens, so the stored count of recent calls is 10 when read
            // back.
            Menu("tsmiLetzte10Anzeigen").Checked = true;
            using (var frm = new frmSettings(_settings))
            {
                frm.Initialize();
                frm.Show();
                Assert.Equal("Leitung 1", frm.Controls.Find("ComboBox1", true)[0].Text);
                // The prefix is changed to 9 in the dialog, then saved with its button.
                frm.Controls.Find("txtAmtskennziffer", true)[0].Text = "9";
                ((Button)frm.Controls.Find("btnSave", true)[0]).PerformClick();
            }
            string err = "";
            var gespeichert = new DataService(_da).GetXTelefoniePlusGlobalEinstellungen(ref err);
            Assert.Equal((10, "9", "Leitung 1"), (gespeichert.AnruflisteAnzahlLetzteAnrufeAnzeigen, gespeichert.Amtskennziffer, gespeichert.TapiLine));
        }
    }
}
