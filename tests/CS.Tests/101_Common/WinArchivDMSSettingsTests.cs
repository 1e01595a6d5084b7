// WinArchivDMSSettings (101): the steps of MainWindow.EinstellungenSpeichern (the view model records the changed
// properties, only those go to the repository's PropertiesFilter) and DokumentenAnsichtZuruecksetzen (every user's
// "DokumentenAnsichten" row deleted in one TransactionScopeFactory scope), on the SQL Server stand-in. The WPF window
// does not run here. 101 is referenced under an alias (its Classes.AppSettings and ViewModels).
extern alias WinArchivDMSSettings;
using System;
using Common.VB.Classes;
using Common.VB.Data.Entities;
using Common.VB.Data.Repositories;
using CS.Tests.Shared;
using Xunit;
using VM = WinArchivDMSSettings::ViewModels.MainWindowViewModel;

namespace CS.Tests.WinArchivDMSSettings
{
    public class WinArchivDMSSettingsTests : IDisposable
    {
        readonly SqlServerStandIn _sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql");
        DataAccess DA => new DataAccess { DBType = DataAccess.EnumDBType.SQL, Server = _sql.DataSource, User = SqlServerStandIn.User, Password = SqlServerStandIn.Password };
        public void Dispose() => _sql.Dispose();

        [Fact]
        public void Speichern_SchreibtNurGeaenderteEinstellungen()
        {
            string err = "";
            new XWinArchivDMSGlobalEinstellungenRepository(DA).Update(new XWinArchivDMSGlobalEinstellungen(), 999, ref err);
            Assert.Equal("", err);
            var vm = new VM { Einstellungen = new XWinArchivDMSGlobalEinstellungenRepository(DA).Get(999, ref err) };
            // meanwhile another program switches DB storage on
            var andere = new XWinArchivDMSGlobalEinstellungenRepository(DA);
            andere.PropertiesFilter.Add("DokuInDBSpeichern");
            andere.Update(new XWinArchivDMSGlobalEinstellungen { DokuInDBSpeichern = true }, 999, ref err);

            vm.OcrAktivierungEnum = VM.EnumOcrAktivierung.OcrToolAutoStart;
            vm.Einstellungen.Tesseract_Dir = @"C:\Tesseract";    // a field of the window
            Assert.Equal(new[] { "OCRTextErkennung", "OCRToolAutoStart", "Tesseract_Dir" }, vm.GeaenderteEinstellungen);
            var repo = new XWinArchivDMSGlobalEinstellungenRepository(DA);
            vm.GeaenderteEinstellungen.ForEach(repo.PropertiesFilter.Add);
            repo.Update(vm.Einstellungen, 999, ref err);
            Assert.Equal("", err);

            var gelesen = new XWinArchivDMSGlobalEinstellungenRepository(DA).Get(999, ref err);
            Assert.Equal((false, true, true, @"C:\Tesseract"), (gelesen.OCRTextErkennung, gelesen.OCRToolAutoStart, gelesen.DokuInDBSpeichern, gelesen.Tesseract_Dir));
        }

        [Fact]
        public void DokumentenAnsichtZuruecksetzen_LoeschtDieAnsichtenAllerBenutzer()
        {
            string err = "";
            foreach (int benutzer in new[] { 5, 6 })
            {
                var einst = new XWinArchivDMSGlobalEinstellungen();
                einst.DokumentenAnsichten["I51"] = "GridView";
                var r = new XWinArchivDMSGlobalEinstellungenRepository(DA);
                r.PropertiesFilter.Add("DokumentenAnsichten");
                r.Update(einst, benutzer, ref err);
            }
            var repoEinst = new EinstellungRepository(DA, new XWinArchivDMSGlobalEinstellungenRepository(null).DBName);
            var liste = repoEinst.GetListByEinstellung("DokumentenAnsichten", ref err);
            Assert.Equal(2, liste.Count);
            // calsavex.ini [Sonstiges] DTC=0: Mono's SqlClient cannot commit an enlisted (delegated) transaction
            Common.VB.Classes.Transactions.TransactionScopeFactory.TransactionScopesEnabled = false;
            using (var scope = Common.VB.Classes.Transactions.TransactionScopeFactory.CreateScope())
            {
                foreach (var e in liste) repoEinst.Delete(e.RecordNr, ref err);
                Assert.Equal("", err);
                scope.Complete();
            }
            Assert.Empty(repoEinst.GetListByEinstellung("DokumentenAnsichten", ref err));
        }
    }
}
