// PhotoAppSynchro (122): its command-line actions (ControlFunctions.Start, as PhotoAppNotifyIcon starts it after reading
// the command line) between company 1 (Velvelor001), the global database (Velvelor) and the cloud database
// (EvdaVelCloud), on the SQL Server stand-in. 122 is referenced under an alias: its classes stand in the global namespace.
extern alias PhotoAppSynchro;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Threading.Tasks;
using Common.VB.Classes;
using CS.Tests.Shared;
using EvdaVel.ServiceClient.Classes;
using Microsoft.Win32;
using Xunit;
using App = PhotoAppSynchro;

namespace CS.Tests.PhotoAppSynchro
{
    public class Hosts : SqlServerStandIn
    {
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "photoapp-" + Guid.NewGuid().ToString("N"));

        public Hosts() : base("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql", "EvdaVelCloud=db/EvdaVelCloud.sql")
        {
            // the Velvelor folder with calsavex.ini, found through the registry (AppSettings.VelvelorPathServer reads the
            // value as "VelveLor", Common.VB's helpers as "Velvelor": one value on Windows, two in Mono's registry); DTC=0:
            // Mono's SqlClient takes part in no distributed transaction)
            Directory.CreateDirectory(Folder);
            File.WriteAllText(Path.Combine(Folder, "calsavex.ini"), $"[Version]\r\nSQLServer={DataSource}\r\nSQLUser={User}\r\nSQLPasswort={Password}\r\n[Sonstiges]\r\nDTC=0\r\n");
            var pfade = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(App::AppSettings.VelveLorPathRegistryKey);
            pfade.SetValue("VelveLor", Folder);
            pfade.SetValue("Velvelor", Folder);
            // the factory reads DTC once a process; an earlier test class's calsavex.ini may have been read first
            Common.VB.Classes.Transactions.TransactionScopeFactory.TransactionScopesEnabled = false;
            // what PhotoAppNotifyIcon sets before ControlFunctions.Start (SetPhotoAppSynchroDBProvider, the cloud connection)
            App::AppSettings.DataAccess = new DataAccess { DBType = DataAccess.EnumDBType.SQL, Server = DataSource, User = User, Password = Password, FirmenNr = 1 };
            ConnectionSettings.WebServerConnectionString = ConnectionString("EvdaVelCloud");
            App::SynchroData.ConnectionStringWebServer = ConnectionSettings.WebServerConnectionString;
            App::AppSettings.KundeNr = "4711";
        }

        public void Execute(string db, string sql)
        {
            using (var con = new SqlConnection(ConnectionString(db)))
            using (var cmd = new SqlCommand(sql, con)) { con.Open(); cmd.ExecuteNonQuery(); }
        }

        public object Scalar(string db, string sql)
        {
            using (var con = new SqlConnection(ConnectionString(db)))
            using (var cmd = new SqlCommand(sql, con)) { con.Open(); return cmd.ExecuteScalar(); }
        }
    }

    public class PhotoAppSynchroTests : IClassFixture<Hosts>
    {
        readonly Hosts _hosts;

        public PhotoAppSynchroTests(Hosts hosts)
        {
            _hosts = hosts;
            App::AppSettings.ApplicationExitCode = 0;
        }

        // the protocol file as Protokoll names it
        static string ProtokollText => File.ReadAllText(App::AppSettings.PhotoAppSynchroPathServer + "Protokoll\\" + "\\SynchroProtokoll.txt");

        /// <summary>An AKTION the program doesn't know ends with exit code 1005 and its protocol line.</summary>
        [Fact]
        public async Task UnknownAktion_Gives1005AndTheProtocolLine()
        {
            App::AppSettings.Aktion = "99";
            await App::ControlFunctions.Start();
            Assert.Equal(1005, App::AppSettings.ApplicationExitCode);
            Assert.Contains("ungültiger Aufruf: Aktion: ", ProtokollText);
        }

        /// <summary>
        /// AKTION=PerformUpdate UPDATENR=24.09.0: the done flag of that update in the global settings is reset, so the
        /// updater runs it again; exit code 21000. Without update numbers: 9014.
        /// </summary>
        [Fact]
        public async Task PerformUpdate_ResetsTheDoneFlagOfTheUpdate()
        {
            _hosts.Execute("Velvelor", "INSERT INTO XPASGLOBAL_Einstellungen (Einstellung, Wert, UserID) VALUES ('Update_24_09_0_Done', 'True', '')");
            App::AppSettings.Aktion = "PerformUpdate";
            App::AppSettings.FirmenNrFromCmdLine = 1;
            App::AppSettings.BenutzerNr = 1;
            App::AppSettings.UpdateNrListe = new List<string>();
            await App::ControlFunctions.Start();
            Assert.Equal(9014, App::AppSettings.ApplicationExitCode);

            App::AppSettings.UpdateNrListe = new List<string> { "24.09.0" };
            await App::ControlFunctions.Start();
            Assert.Equal(21000, App::AppSettings.ApplicationExitCode);
            Assert.Equal("False", _hosts.Scalar("Velvelor", "SELECT Wert FROM XPASGLOBAL_Einstellungen WHERE Einstellung = 'Update_24_09_0_Done'"));
            Assert.Contains("Aktion: Perform Update 24.09.0.", ProtokollText);
        }

        /// <summary>
        /// AKTION=2 XML=…: the projects of the company's XML go to the cloud for the registered customer (exit code 2000,
        /// a protocol line each); an unknown registration key writes nothing (3001).
        /// </summary>
        [Fact]
        public async Task UploadProjekte_WritesTheProjectsOfTheXmlToTheCloud()
        {
            _hosts.Execute("Velvelor", "INSERT INTO XPASGLOBAL_Einstellungen (Einstellung, Wert, UserID) VALUES ('RegKeyCode', '123456', '')");
            string err = "";
            App::AppSettings.EinstellungenGlobal = App::SynchroData.GetXPASGlobalEinstellungen(ref err);
            Assert.Equal("", err);
            string xml = Path.Combine(_hosts.Folder, "Projekte.xml");
            File.WriteAllText(xml, "<Projekte><Projekt><PrjNr>P1001</PrjNr><Suchbegriff>Dach Müller</Suchbegriff><KundeNr2>2001</KundeNr2><Typ>K</Typ>" +
                "<Strasse>Hauptstr. 1</Strasse><PLZ>12345</PLZ><Ort>Berlin</Ort></Projekt><Projekt><PrjNr>R1002</PrjNr><Suchbegriff>Reparatur Meier</Suchbegriff>" +
                "<KundeNr2>2002</KundeNr2><Typ>K</Typ><Strasse>Nebenweg 2</Strasse><PLZ>54321</PLZ><Ort>Hamburg</Ort></Projekt></Projekte>");
            App::AppSettings.Aktion = "2";
            App::AppSettings.XML = xml;
            await App::ControlFunctions.Start();
            Assert.Equal(3001, App::AppSettings.ApplicationExitCode);
            Assert.Equal(0, Convert.ToInt32(_hosts.Scalar("EvdaVelCloud", "SELECT COUNT(*) FROM Projekte WHERE KundeNr = '4711'")));

            _hosts.Execute("EvdaVelCloud", "INSERT INTO Registrierung (KundeNr, RegKeyCode) VALUES ('4711', '123456')");
            await App::ControlFunctions.Start();
            Assert.Equal(2000, App::AppSettings.ApplicationExitCode);
            Assert.Equal("K2001", _hosts.Scalar("EvdaVelCloud", "SELECT KundeNr2 FROM Projekte WHERE KundeNr = '4711' AND PrjNr = '1001'"));
            Assert.Equal(true, _hosts.Scalar("EvdaVelCloud", "SELECT Reparatur FROM Projekte WHERE KundeNr = '4711' AND PrjNr = '1002'"));
            Assert.Contains("Projekt: 1002 (Reparatur Meier) wurde erfolgreich synchronisiert.", ProtokollText);
        }

        /// <summary>
        /// Download of the working times (AKTION=8, behind its app licence check): the customer's time values of company 1
        /// come from the cloud into the company's download table and are then deleted in the cloud.
        /// </summary>
        [Fact]
        public void DownloadZeitwerte_BringsTheCloudTimesIntoTheCompanyDatabase()
        {
            _hosts.Execute("EvdaVelCloud", "INSERT INTO Zeitwerte (KundenNr, FirmenNr, Beginn, Ende, MitarbeiterNr, PrjNr, LohnartNr, AppCode, Reparatur) " +
                "VALUES ('4711', 1, '2026-03-02 07:00:00', '2026-03-02 15:30:00', '7', '1001', '10', 'Z', 0)");
            string err = "";
            var lst = App::SynchroData.GetDataZeitwerteWebServer(ref err);
            Assert.Equal("", err);
            App::SynchroData.SetDataZeitwerte(Common.VB.Data.Entities.EnumZeitwertTabelle.Download, lst, ref err);
            Assert.Equal("", err);
            App::SynchroData.DeleteZeitwerteWebServer(lst.ConvertAll(zw => zw.ID_Zeitwert), ref err);
            Assert.Equal("", err);
            Assert.Equal("7", _hosts.Scalar("Velvelor001", "SELECT MitarbeiterNr FROM Nachka_ZeitwertDownload WHERE PrjNr = '1001'"));
            Assert.Equal(0, Convert.ToInt32(_hosts.Scalar("EvdaVelCloud", "SELECT COUNT(*) FROM Zeitwerte WHERE KundenNr = '4711'")));
        }

        /// <summary>
        /// Preparing the downloaded times (ControlFunctions' "Aufbereiten der Zeitwerte"): a break booked with the break
        /// wage type and a "-" activity is taken off the employee's normal booking of that project and day.
        /// </summary>
        [Fact]
        public void ZeitwerteAufbereiten_TakesTheBreakOffTheNormalBooking()
        {
            var normal = new Common.VB.Data.Entities.Zeitwert { PrjNr = "1001", MitarbeiterNr = "7", LohnartNr = "10", Beginn = new DateTime(2026, 3, 2, 7, 0, 0), Ende = new DateTime(2026, 3, 2, 16, 0, 0) };
            var pause = new Common.VB.Data.Entities.Zeitwert { PrjNr = "1001", MitarbeiterNr = "7", LohnartNr = "20", Tätigkeit = "-Pause", Beginn = new DateTime(2026, 3, 2, 12, 0, 0), Ende = new DateTime(2026, 3, 2, 12, 30, 0) };
            string err = "";
            App::ZeitwertAufbereitung.ZeitwerteAufbereiten(new Common.VB.Data.Entities.TeltaLiaCloudArbeitszeitKonfig(), new List<Common.VB.Data.Entities.Zeitwert> { normal, pause },
                new List<Common.VB.Data.Entities.Mitarbeiter>(), new List<Common.VB.Data.Entities.ArbeitszeitGruppe>(), "10", "20", "30", "40", "", "", ref err);
            Assert.Equal("", err);
            Assert.Equal(8.5, normal.Arbeitszeit, 3);
            Assert.Equal(0.5, pause.Arbeitszeit, 3);
        }

        /// <summary>
        /// Upload of the wage types (AKTION=72, behind its app licence check): the company's wage types replace the
        /// customer's rows in the cloud; exit code 6000 and a protocol line each.
        /// </summary>
        [Fact]
        public void UploadLohnarten_WritesTheCompanysWageTypesToTheCloud()
        {
            _hosts.Execute("Velvelor001", "INSERT INTO Nachka_Lohnarten (Nummer, Bezeichnung, LohnartTyp, IsDefault) VALUES ('10', 'Normalstunden', 0, 1), ('20', 'Überstunden', 0, 0)");
            _hosts.Execute("EvdaVelCloud", "INSERT INTO Lohnarten (KundeNr, FirmenNr, Nummer, Bezeichnung) VALUES ('4711', 1, '99', 'alt')");
            string protokoll = "";
            App::AppSettings.LohnartenStamm = App::SynchroData.GetDataLohnarten();
            Assert.Equal(6000, App::SynchroData.SetDataSynchronisierungLohnarten(App::AppSettings.LohnartenStamm, ref protokoll));
            Assert.Equal(2, Convert.ToInt32(_hosts.Scalar("EvdaVelCloud", "SELECT COUNT(*) FROM Lohnarten WHERE KundeNr = '4711'")));
            Assert.Equal("Normalstunden", _hosts.Scalar("EvdaVelCloud", "SELECT Bezeichnung FROM Lohnarten WHERE KundeNr = '4711' AND Nummer = '10'"));
            Assert.Contains("Lohnart: Überstunden (20) wurde angelegt.", protokoll);
        }

        static Common.VB.Data.Entities.Zeitwert Zw(string prjNr, string mitarbeiterNr, DateTime beginn, string bemerkung = null) =>
            new Common.VB.Data.Entities.Zeitwert { PrjNr = prjNr, MitarbeiterNr = mitarbeiterNr, Beginn = beginn, Bemerkung = bemerkung };

        /// <summary>
        /// After the import of working times (Zeitwerte, SQL): one employee on one project on two days gets a planning row
        /// (Plan_Projektdaten) for each day, in the German date format the program runs with.
        /// </summary>
        [Fact]
        public void SynchroProjekteWinPlaner_WritesAPlanRowForEachDay()
        {
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            try
            {
                App::SynchroData.SynchroProjekteWinPlaner(new List<Common.VB.Data.Entities.Zeitwert> {
                    Zw("2001", "7", new DateTime(2026, 3, 2, 7, 0, 0)), Zw("2001", "7", new DateTime(2026, 3, 3, 7, 0, 0)) });
            }
            finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
            Assert.Equal(2, Convert.ToInt32(_hosts.Scalar("Velvelor001", "SELECT COUNT(*) FROM Plan_Projektdaten WHERE PrjNr = '2001' AND Nummer = '7'")));
        }

        /// <summary>
        /// A remark of a working time that an earlier import already put into the day's planning note (with that import's
        /// time stamp) is not appended to the note again.
        /// </summary>
        [Fact]
        public void SynchroNotizenWinPlaner_KeepsARemarkImportedBeforeOnce()
        {
            const string notiz = "Material fehlt (04.03.26 16:00, Import aus Codex ZeitApp)";
            _hosts.Execute("Velvelor001", "INSERT INTO Plan_Zusatz_Info (Datum, PrjNr, Notizen) VALUES ('2026-03-04', '2002', '" + notiz + "')");
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            try
            {
                App::SynchroData.SynchroNotizenWinPlaner(new List<Common.VB.Data.Entities.Zeitwert> {
                    Zw("2002", "7", new DateTime(2026, 3, 4, 7, 0, 0), "Material fehlt") });
            }
            finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
            Assert.Equal(notiz, _hosts.Scalar("Velvelor001", "SELECT Notizen FROM Plan_Zusatz_Info WHERE PrjNr = '2002'"));
        }
    }
}
