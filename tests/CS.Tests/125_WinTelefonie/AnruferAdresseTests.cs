// WinTelefonie helpers (125): a caller's number to the Velvelor address (clsVelvelor.GetDatenTelNr, tolerant of
// separators and of extension digits), and a new prospect with the next free number (AdresseAnlegen("I"), number
// ranges from konfig.ini [Adressverwaltung] NaechsteNummer), as the add-on's main program (not in the repository)
// calls them: settings from HKLM\Software\Codex\Pfade "Velvelor" → calsavex.ini, on the SQL Server stand-in. 125 is
// referenced under an alias: its AppSettings has the name of other programs' classes.
extern alias WinTelefonie;
using System;
using System.Data;
using System.IO;
using System.Linq;
using Common.VB.Classes;
using CS.Tests.Shared;
using Microsoft.Win32;
using Xunit;
using AppSettings = WinTelefonie::Common.AppSettings;
using cdDataBase = WinTelefonie::Common.cdDataBase;
using clsVelvelor = WinTelefonie::Common.clsVelvelor;

namespace CS.Tests.WinTelefonie
{
    public class Velvelor : IDisposable
    {
        public readonly SqlServerStandIn Sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql");
        public readonly string Ordner = Path.Combine(Path.GetTempPath(), "wintelefonie-" + Guid.NewGuid().ToString("N"));
        public readonly DataAccess Da;

        public Velvelor()
        {
            Directory.CreateDirectory(Path.Combine(Ordner, "Daten"));
            File.WriteAllText(Path.Combine(Ordner, "calsavex.ini"), "[Version]\r\nSQLServer=" + Sql.DataSource + "\r\nSQLUser=sa\r\nSQLPasswort=" +
                                                                  SqlServerStandIn.Password + "\r\n[Letzte_Firma]\r\nFirma=1\r\n");
            using (var key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(@"Software\Codex\Pfade"))
                key.SetValue("Velvelor", Ordner);
            Da = new DataAccess { DBType = DataAccess.EnumDBType.SQL, Server = Sql.DataSource, User = SqlServerStandIn.User, Password = SqlServerStandIn.Password, FirmenNr = 1 };
            Da.DBNonQuery("SKunde", "INSERT INTO SKunde_Adressen (KundenNr, Name1, Ort, Telefon1, Mobil1) VALUES ('0001001', 'Müller Bedachungen', 'Hannover', '0511 / 12 34 56', NULL), " +
                                    "('0001002', 'Kurz Bau', 'Celle', '05141-2233', '0171 9988776')", null);
            // the number range of "M": the entry named "M" holds its first number
            Da.DBNonQuery("SInter", "INSERT INTO SInter_Adressen (KundenNr, Name1) VALUES ('0005000', 'M'), ('0005001', 'Meier Hausbau'), ('0006000', 'N')", null);
        }

        public void Konfig(string naechsteNummer) =>
            File.WriteAllText(Path.Combine(Ordner, "Daten", "konfig.ini"), "[Adressverwaltung]\r\nNaechsteNummer=" + naechsteNummer + "\r\n");

        public void Dispose() => Sql.Dispose();
    }

    public class AnruferAdresseTests : IClassFixture<Velvelor>
    {
        readonly Velvelor _v;
        readonly clsVelvelor _velvelor;

        public AnruferAdresseTests(Velvelor v)
        {
            _v = v;
            _velvelor = new clsVelvelor { VelvelorDB = new cdDataBase { FirmenNr = AppSettings.FirmenNr } };
        }

        static string[] Namen(DataTable t) => t.Rows.Cast<DataRow>().Select(r => (string)r["Name1"]).ToArray();

        [Fact]
        public void CallerNumber_FindsTheAddress_AndAnUnknownCaller_BecomesAProspectWithTheNextFreeNumber()
        {
            Assert.Equal(new[] { "Müller Bedachungen" }, Namen(_velvelor.GetDatenTelNr("0511123456", "K")));

            _v.Konfig("1");
            _velvelor.AdresseNeuSetzen(string.Join(Environment.NewLine, "Meyer Dach", "Lindenallee 3", "30175 Hannover"), "0511884422");
            _velvelor.AdresseAnlegen("I");
            Assert.Equal(("I", "0005002"), (_velvelor.KDAdresse.KdArt, _velvelor.KDAdresse.KdNr));
            var neu = _v.Da.DBSelectDS("SInter", "SELECT KundenNr, Name1, [Straße], PLZ1, Ort, Telefon1 FROM SInter_Adressen WHERE KundenNr = '0005002'", null).Tables[0].Rows[0];
            Assert.Equal(new object[] { "0005002", "Meyer Dach", "Lindenallee 3", "30175", " Hannover", "0511884422" }, neu.ItemArray);
        }

        [Fact]
        public void CallerNumber_WithExtensionDigits_IsShortened_UpToThreeTimes()
        {
            // the switchboard number of a mobile plus two extension digits: found after two shortenings
            Assert.Equal(new[] { "Kurz Bau" }, Namen(_velvelor.GetDatenTelNr("0171998877612", "K")));
            // three more digits than stored: not found
            Assert.Empty(_velvelor.GetDatenTelNr("0171998877612", "I").Rows.Cast<DataRow>());
            Assert.Empty(_velvelor.GetDatenTelNr("01719988776123", "K").Rows.Cast<DataRow>());
        }

        [Fact]
        public void WithoutNumberRanges_TheNextNumber_FollowsTheFirstAddressOfTheInitial()
        {
            _v.Konfig("0");
            Assert.Equal("0006001", _velvelor.NaechsteKundenNrFuerBuchstabe("Nolte", false, "I"));
            Assert.Equal("", _velvelor.NaechsteKundenNrFuerBuchstabe("Zander", false, "I"));
        }
    }
}
