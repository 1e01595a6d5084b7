// Job of DokUploadTool (081): upload documents to CodexApp Pro for the selected employees (AppMode=DocumentUpload) or
// remove them (AppMode=DocumentRemoval), through the main window's view model with the repository (EF Core over
// Velvelor_Mitarbeiter) and the settings (UserDbSettings, CodexAppPro) as App.ConfigureServices registers them, on the
// SQL Server stand-in. The DMS (064) cannot start in a .NET 10 process here (it reads HKLM, which .NET does not offer on
// Linux): its calls are recorded by a proxy of IDokumentenmanagement that answers the documents' assignments.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Calvario.Configuration;
using Calvario.Configuration.Contract;
using CS.Tests.Shared;
using DokUploadTool.Data.Models.VelvelorGlobal;
using DokUploadTool.Data.Repositories.VelvelorGlobal;
using DokUploadTool.Settings;
using DokUploadTool.ViewModels;
using Dokumentenmanagement.API;
using Microsoft.Data.SqlClient;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.DependencyInjection;
using Xunit;

namespace Net10.Tests.Windows.Part081
{
    /// <summary>Records the DMS calls; GetMitarbeiterGUIDsByDokumentGUID answers from Zuordnungen.</summary>
    public class DmsCalls : DispatchProxy
    {
        public List<string> Calls = new();
        public Dictionary<string, List<string>> Zuordnungen = new();

        protected override object? Invoke(MethodInfo? method, object?[]? args)
        {
            if (method!.Name == nameof(IDokumentenmanagement.GetMitarbeiterGUIDsByDokumentGUID)) return Zuordnungen[(string)args![0]!];
            if (method.Name == "get_LastError") return "";
            Calls.Add(method.Name + "(" + string.Join(";", args!) + ")");
            return null;
        }
    }

    public sealed class DokUploadToolTests : IDisposable
    {
        readonly SqlServerStandIn _sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql");
        readonly IDokumentenmanagement _dms = DispatchProxy.Create<IDokumentenmanagement, DmsCalls>();
        DmsCalls Dms => (DmsCalls)(object)_dms;

        public DokUploadToolTests()
        {
            using var c = new SqlConnection(_sql.ConnectionString("Velvelor") + ";TrustServerCertificate=true");
            c.Open();
            new SqlCommand("INSERT INTO Velvelor_Mitarbeiter (MitarbeiterGUID, FirmenNr, Name1, DatumAustritt, ExportLohn, Aktiv, Kirchensteuer, AnzahlKinder, AktivInZeitApp) VALUES " +
                           "('g-berg', 1, 'Berg', NULL, 0, 1, 0, 0, 1), ('g-adam', 1, 'Adam', NULL, 0, 1, 0, 0, 1), " +
                           "('g-alt', 1, 'Alt', '2020-01-31', 0, 0, 0, 0, 0), ('g-fremd', 2, 'Fremd', NULL, 0, 1, 0, 0, 1)", c).ExecuteNonQuery();
        }

        /// <summary>The view model as App builds it from the command line FirmenNr=1 DokumentGuids=… AppMode=….</summary>
        MainWindowViewModel ViewModel(AppMode appMode, string dokumentGuids, bool alleAuswaehlen = false)
        {
            var dbConnectionSettings = new DbConnectionSettings
            {
                Server = _sql.DataSource, UserId = SqlServerStandIn.User, Password = SqlServerStandIn.Password, DbProvider = DbProvider.SqlClient, DbNo = 1
            };
            var settings = new UserDbSettings(dbConnectionSettings, 0, SettingsDb.CodexAppPro, UserScope.UserBase);
            settings.WriteSetting("CodexAppProAlleMitarbeiterAuswaehlen", alleAuswaehlen, UserScope.UserBase);
            var services = new ServiceCollection();
            services.AddSingleton(new AppConfig { FirmenNr = 1, DokumentGUIDs = dokumentGuids.Split('|').ToList(), AppMode = appMode });
            services.AddDbContextFactory<DbContextVelvelorGlobal>(o => o.UseSqlServer(
                $"Server={_sql.DataSource};User ID={SqlServerStandIn.User};Password={SqlServerStandIn.Password};TrustServerCertificate=True;Database=Velvelor;"));
            services.AddSingleton(_dms);
            services.AddSingleton<ISettings>(settings);
            services.AddTransient<MitarbeiterRepository>();
            services.AddTransient<MainWindowViewModel>();
            return services.BuildServiceProvider().GetRequiredService<MainWindowViewModel>();
        }

        [Fact]
        public void Hochladen_FuerDieAusgewaehltenMitarbeiter()
        {
            var vm = ViewModel(AppMode.DocumentUpload, "d1|d2", alleAuswaehlen: true);
            Assert.Equal(new[] { "Adam", "Berg" }, vm.Mitarbeiters.Select(x => x.Name1));
            Assert.Equal(2, vm.SelectedMitarbeiters.Count);

            vm.UploadCommand.Execute(null);
            Assert.Equal(new[] { "DokumentUploadenZuCodexAppPro(d1;g-adam,g-berg)", "DokumentUploadenZuCodexAppPro(d2;g-adam,g-berg)" }, Dms.Calls);
            Assert.True(vm.Done);
        }

        [Fact]
        public void Hochladen_OhneAuswahl_RuftDasDmsNichtAuf()
        {
            var vm = ViewModel(AppMode.DocumentUpload, "d1");
            Assert.Empty(vm.SelectedItems);
            vm.UploadCommand.Execute(null);
            Assert.Empty(Dms.Calls);
            Assert.False(vm.Done);
        }

        [Fact]
        public void Entfernen_ZeigtNurDieZugeordnetenMitarbeiter_UndEntferntDieAusgewaehlten()
        {
            Dms.Zuordnungen["d1"] = new List<string> { "g-berg", "g-adam" };
            var vm = ViewModel(AppMode.DocumentRemoval, "d1");
            Assert.Equal(new[] { "Adam", "Berg" }, vm.Mitarbeiters.Select(x => x.Name1));
            Assert.Empty(vm.SelectedItems);

            vm.SelectedItems.Add(vm.Mitarbeiters.Single(x => x.Name1 == "Berg"));
            vm.RemoveCommand.Execute(null);
            Assert.Equal(new[] { "DokumentEntfernenVonCodexAppPro(d1;g-berg)" }, Dms.Calls);
        }

        [Fact]
        public void Entfernen_BeiZuordnungFuerAlle_WirdFuerDieUebrigenNeuZugeordnet()
        {
            Dms.Zuordnungen["d1"] = new List<string> { "" };
            var vm = ViewModel(AppMode.DocumentRemoval, "d1");
            Assert.Equal(new[] { "Adam", "Berg" }, vm.Mitarbeiters.Select(x => x.Name1));

            vm.SelectedItems.Add(vm.Mitarbeiters.Single(x => x.Name1 == "Adam"));
            vm.RemoveCommand.Execute(null);
            Assert.Equal(new[] { "DokumentEntfernenVonCodexAppProFuerAlle(d1)", "DokumentUploadenZuCodexAppPro(d1;g-berg)" }, Dms.Calls);
        }

        public void Dispose() => _sql.Dispose();
    }
}
