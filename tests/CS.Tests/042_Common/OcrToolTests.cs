// WinArchivDMS OCR tool (042): the OCR run's state machine as Application.Startup joins it (AppWorkflow, AppWorker,
// DokuManService over the DMS created by DokumentenmanagementFactory, the file lock in <OcrToolServerPath>\Sperrdateien,
// the progress in XWinArchivDMSGlobal), on the SQL Server stand-in. The OCR engine can't be had here: the DMS re-saves
// the document with OCR switched on and records that no text was recognized. 042 is referenced under an alias: its
// classes stand in the global namespace.
extern alias WinArchivDmsOcrTool;
using System;
using System.Collections.Concurrent;
using System.IO;
using Common.VB.Classes;
using CS.Tests.Shared;
using Dokumentenmanagement.API;
using Medallion.Threading;
using Medallion.Threading.FileSystem;
using Microsoft.Win32;
using Xunit;
using Ocr = WinArchivDmsOcrTool;

namespace CS.Tests.WinArchivDmsOcrTool
{
    // The DMS keeps its state process-wide: the classes that start it run one after the other.
    [Collection("Outlook stand-in")]
    public class OcrToolTests : IDisposable
    {
        readonly SqlServerStandIn _sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql", "Dokumentenmanagement=db/Dokumentenmanagement.sql");
        readonly string _velvelor = Path.Combine(Path.GetTempPath(), "ocrtool-" + Guid.NewGuid().ToString("N"), "Velvelor");
        /// <summary>Left held when the test ends, so that the tool's endless loop stays away from the DMS of later tests.</summary>
        static IDistributedSynchronizationHandle s_zweiteInstanz;

        public void Dispose() => _sql.Dispose();

        object OcrTextErkannt(string guid)
        {
            using (var c = new System.Data.SqlClient.SqlConnection(_sql.ConnectionString("Dokumentenmanagement")))
            {
                c.Open();
                var cmd = new System.Data.SqlClient.SqlCommand("select OCRTextErkannt from Dokumente where DokumentGUID = @G", c);
                cmd.Parameters.AddWithValue("@G", guid);
                return cmd.ExecuteScalar();
            }
        }

        [Fact]
        public void OcrLauf_ZweiteInstanzAbgewiesen_DannPdfOhneTextNeuAbgespeichert()
        {
            Directory.CreateDirectory(_velvelor);
            using (var key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(@"Software\Codex\Pfade"))
                key.SetValue("VelveLor", _velvelor);
            var da = new DataAccess { DBType = DataAccess.EnumDBType.SQL, Server = _sql.DataSource, User = SqlServerStandIn.User, Password = SqlServerStandIn.Password };
            string err = "";
            new Common.VB.Data.Repositories.VelvelorTransmitRepository(da).Insert(new Common.VB.Data.Entities.VelvelorTransmit { Kunde = "12345" }, ref err);

            // a scanned PDF (no text) stored without OCR
            var dms = DokumentenmanagementFactory.Create();
            dms.Init(_sql.DataSource, SqlServerStandIn.User, SqlServerStandIn.Password, "scanner", 0, "Scan");
            dms.SharedOCRTextErkennung = false; // the scanner stores without OCR (the global setting's default is on)
            dms.HauptkategorieSpeichern("I56", "Brief", false, "", true, false);
            string scan = Path.Combine(_velvelor, "scan.pdf");
            File.WriteAllText(scan, "%PDF-1.4 (Scan ohne Textebene)");
            string guid = dms.DokumentHinzufuegen(1, scan, "I56", "Scan", "", "", kundeID: "10001");
            Assert.True(dms.LastError == "", dms.LastError);
            Assert.Equal(DBNull.Value, OcrTextErkannt(guid));

            // as Application.Startup builds it from SqlServer=… SqlUser=… SqlPasswort=… VelvelorServerPath=…
            var settings = new Ocr::Services.AppSettingsProvider(new[] { "SqlServer=" + _sql.DataSource, "SqlUser=" + SqlServerStandIn.User,
                "SqlPasswort=" + SqlServerStandIn.Password, "VelvelorServerPath=" + _velvelor }).GetAppSettings();
            var sperren = new DirectoryInfo(settings.OcrToolServerPath + @"\Sperrdateien");
            var mainVM = new Ocr::ViewModels.MainViewModel();
            var workflow = new Ocr::Workflow.AppWorkflow();
            var service = new Ocr::Services.DokuManService(DokumentenmanagementFactory.Create(), "WinArchivDMS OCR-Tool", 0, Environment.MachineName);
            new Ocr::AppWorker(workflow, mainVM, settings, service, new FileDistributedSynchronizationProvider(sperren),
                new UserDBSettings(new DataAccess { DBType = DataAccess.EnumDBType.SQL, Server = settings.SqlServer, User = settings.SqlUser, Password = settings.SqlPasswort }, "XWinArchivDMSGlobal", ""));
            var zustaende = new BlockingCollection<Ocr::Workflow.WfAppState>();
            workflow.StateTransitioned += (s, e) => zustaende.Add(e.DestState);

            // another OCR tool holds the write lock: this one only shows the search progress and tries again
            var zweite = new FileDistributedSynchronizationProvider(sperren).CreateLock("OcrToolWritePermission").TryAcquire();
            workflow.Start();
            Warten(zustaende, Ocr::Workflow.WfAppState.DisplaySearchProgress);
            Assert.Equal(DBNull.Value, OcrTextErkannt(guid));

            // released: lock, search, re-save with OCR, release
            zweite.Dispose();
            Warten(zustaende, Ocr::Workflow.WfAppState.PerformOcr);
            Warten(zustaende, Ocr::Workflow.WfAppState.ResetWritePermission);
            s_zweiteInstanz = new FileDistributedSynchronizationProvider(sperren).CreateLock("OcrToolWritePermission").TryAcquire(TimeSpan.FromSeconds(10));
            Assert.Equal(false, OcrTextErkannt(guid));
            Assert.Equal((1, 1), (mainVM.ProgressVM.StepsCount, mainVM.ProgressVM.CurrentStep));
            Assert.Equal("ResetWritePermission", new UserDBSettings(da, "XWinArchivDMSGlobal", "").ReadSetting("OcrTool_Progress", "WorkflowZustand", typeof(string)));
        }

        static void Warten(BlockingCollection<Ocr::Workflow.WfAppState> zustaende, Ocr::Workflow.WfAppState ziel)
        {
            var bis = DateTime.Now.AddSeconds(60);
            while (zustaende.TryTake(out var z, bis - DateTime.Now))
                if (z == ziel) return;
            throw new TimeoutException("Zustand " + ziel + " nicht erreicht");
        }
    }
}
