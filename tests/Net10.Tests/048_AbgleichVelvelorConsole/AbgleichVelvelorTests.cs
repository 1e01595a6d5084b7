using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using System.Diagnostics;
using System.Net;
using System.Net.Sockets;
using AbgleichVelvelor.Data;
using AbgleichVelvelor.Lib;
using AbgleichVelvelor.Shared;
using AbgleichVelvelor.WebSyncClient;
using AbgleichVelvelor.WebSyncClient.Logic;
using Calvario.Configuration;
using Calvario.Configuration.Contract;
using CS.Tests.Shared;
using Dotmim.Sync;
using Microsoft.Data.SqlClient;
using Xunit;

namespace Net10.Tests.Part048
{
    /// <summary>Velvelor, Velvelor001 and Dokumentenmanagement on the SQL stand-in, the data/sync server stand-in.</summary>
    public class AbgleichHosts : SqlServerStandIn
    {
        public AbgleichHosts() : base("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql", "Dokumentenmanagement=db/Dokumentenmanagement.sql")
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            ServerUrl = $"http://127.0.0.1:{((IPEndPoint)listener.LocalEndpoint).Port}/";
            listener.Stop();
            Server = Process.Start(new ProcessStartInfo("dotnet", $"{RepoRoot}/stubs/DatenServer/bin/Debug/net10.0/DatenServer.dll --port {new Uri(ServerUrl).Port} --scope Velvelor_v6=Velvelor_Mitarbeiter --scope Velvelor_v6_Projek=Projek_Vormaske --scope Velvelor_v6_PrjPos=Projek_Position2 --scope Velvelor_v6_Nachka=Nachka_ZeitwertDownload --scope Velvelor_v6_Repara=Repara_Vormaske")
            { RedirectStandardOutput = true })!;
            Server.OutputDataReceived += (s, e) => { lock (Requests) Requests.Add(e.Data ?? ""); };
            Server.BeginOutputReadLine();
            while (true) { lock (Requests) if (Requests.Count > 0) break; Thread.Sleep(50); }
            Sql("Velvelor", "INSERT INTO XVELVELORGlobal_Sichten (FirmenNr, Firmenname, Firmen, SAdres, SArchi, SInter, SKunde, SLiefe, SArtik, SLeist, Projek, Repara, Nachka, Statis, Lagerd, Mitarb, Waren, AbgleichCloud) " +
                "VALUES (1, 'Musterbau', 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1)");
            Sql("Velvelor", "INSERT INTO Velvelor_Mitarbeiter (MitarbeiterGUID, FirmenNr, Nummer, Name1, GeaendertWann) VALUES ('m-1', 1, '0001', 'Maier', '2026-01-01'), ('m-2', 1, '0002', 'Huber', '2026-01-01')");
            Sql("Velvelor001", "INSERT INTO Projek_Vormaske (PrjNr, HNr, PrjBezeichnung, Status) VALUES ('1001', 'K100', 'Neubau Schule', 'offen'), ('1002', 'K101', 'Dach', 'offen')");
            Sql("Velvelor", "INSERT INTO XEVDAVELGlobal_Synchro (BezugAuf, Bereich, FirmenNr, Löschen) VALUES ('Projekt 1001', 'ProjektPositionen', 1, 0)");
            Sql("Velvelor001", "INSERT INTO Repara_Vormaske (RepNr, HNr, Status) VALUES ('77', 'K100', 'offen')");
        }

        public string ServerUrl { get; }
        public Process Server { get; }
        public List<string> Requests { get; } = new();

        public VelvelorDbSettings DbSettings => new VelvelorDbSettings(DataSource, User, Password);

        public int RequestCount(string line) { lock (Requests) return Requests.Count(r => r == line); }

        public void Sql(string db, string sql, params (string, object)[] args)
        {
            using var connection = new SqlConnection(ConnectionString(db) + ";Encrypt=false");
            connection.Open();
            using var command = new SqlCommand(sql, connection);
            foreach (var (n, v) in args) command.Parameters.AddWithValue(n, v);
            command.ExecuteNonQuery();
        }

        public new void Dispose() { Server.Kill(); base.Dispose(); }
    }

    class ListLogger : AbgleichVelvelor.Shared.ILogger
    {
        public List<string> Lines { get; } = new();
        public void Log(Exception ex, string message = "") => Lines.Add(message + " " + ex);
        public void Log(string message, Severity severity) => Lines.Add(message);
    }

    public class AbgleichVelvelorTests : IClassFixture<AbgleichHosts>
    {
        private readonly AbgleichHosts _hosts;

        public AbgleichVelvelorTests(AbgleichHosts hosts) => _hosts = hosts;

        private List<AbgleichVelvelor.Data.ModelVelvelor.XVELVELORGlobal_Sichten> Sichten()
        {
            using var db = new AbgleichVelvelor.Data.ModelVelvelor.DBContextVelvelor(_hosts.DbSettings.ConnectionStringVelvelorGlobal);
            return db.XVELVELORGlobal_Sichtens.ToList();
        }

        [Fact]
        public async Task Abgleich_PushesEverythingFirst_ThenOnlyWhatChanged()
        {
            // no document comes down from the server, so the DMS is not called
            var logger = new ListLogger();
            var service = new AbgleichService(logger, null!, "4711", _hosts.DbSettings, "/tmp", "abgleich", "geheim", _hosts.ServerUrl, Sichten());
            Assert.True(await service.PerformAbgleichAsync(0, performDbUpdate: false, performAbgleich: true), string.Join("\n", logger.Lines));
            using var http = new HttpClient();
            http.DefaultRequestHeaders.Add("Authorization", "Basic dGVzdA==");
            var projekte = await http.GetStringAsync(_hosts.ServerUrl + "api/v1/Projekte?kundeNr=4711&firmenNr=1");
            Assert.Contains("Neubau Schule", projekte);
            Assert.Contains("1002", projekte);
            Assert.Equal(1, _hosts.RequestCount("POST /api/v1/Mitarbeiter -> 200"));

            // second run: nothing changed -> no employee sent; one changed -> sent again
            Assert.True(await service.PerformAbgleichAsync(0, false, true));
            Assert.Equal(1, _hosts.RequestCount("POST /api/v1/Mitarbeiter -> 200"));
            _hosts.Sql("Velvelor", "UPDATE Velvelor_Mitarbeiter SET Name1 = 'Maier-Lang', GeaendertWann = @now WHERE MitarbeiterGUID = 'm-1'", ("@now", DateTime.Now.AddMinutes(1)));
            Assert.True(await service.PerformAbgleichAsync(0, false, true));
            Assert.Equal(2, _hosts.RequestCount("POST /api/v1/Mitarbeiter -> 200"));
            Assert.Contains("Maier-Lang", await http.GetStringAsync(_hosts.ServerUrl + "api/v1/Mitarbeiter?kundeNr=4711"));
        }

        [Fact]
        public async Task Abgleich_RefusedByServer_Fails()
        {
            var logger = new ListLogger();
            var service = new AbgleichService(logger, null!, "4711", _hosts.DbSettings, "/tmp", "abgleich", "geheim", _hosts.ServerUrl + "nichtda/", Sichten());
            Assert.False(await service.PerformAbgleichAsync(0, false, true));
            Assert.Contains(logger.Lines, l => l.Contains("ApiException"));
        }

        private WebSyncClientService WebSync(ListLogger logger, SqlServerStandIn? client = null, string kundenNummer = "4711")
        {
            client ??= _hosts;
            var settings = new UserDbSettings(new DbConnectionSettings { DbProvider = DbProvider.SQLServer, Server = client.DataSource, UserId = SqlServerStandIn.User, Password = SqlServerStandIn.Password },
                0, SettingsDb.SettingsVelvelor, UserScope.Global);
            var dbSettings = new VelvelorDbSettings(client.DataSource, SqlServerStandIn.User, SqlServerStandIn.Password);
            var local = new LocalDataServiceVelvelor(dbSettings, settings);
            return new WebSyncClientService(logger, "Velvelor", kundenNummer, dbSettings, _hosts.ServerUrl + "api/sync/", new SyncOptions { ScopeInfoTableName = "_scope_info" },
                Sichten(), local, new ScopeParametersFactoryVelvelor(local), false, true);
        }

        [Fact]
        public async Task WebSync_ProvisionsTheServerScope_AndRefusesANewerClientSetup()
        {
            var logger = new ListLogger();
            Assert.True(await WebSync(logger).SynchronizeVelvelorGlobalAsync());
            Assert.Contains(logger.Lines, l => l.Contains("Total changes downloaded: 0"));

            // the company: its sub-scopes by the view's columns, and one PrjPos scope per synchronised project
            Assert.True(await WebSync(logger).SynchronizeVelvelorFirmaAsync(1));
            using (var connection = new SqlConnection(_hosts.ConnectionString("Velvelor001") + ";Encrypt=false"))
            {
                connection.Open();
                var scopes = new SqlCommand("SELECT sync_scope_name + ' ' + ISNULL(sync_scope_parameters, '') FROM [_scope_info_client]", connection).ExecuteReader();
                var rows = new List<string>();
                while (scopes.Read()) rows.Add(scopes.GetString(0));
                Assert.Contains(rows, r => r.StartsWith("Velvelor_v6_PrjPos") && r.Contains("1001"));
            }

            // a newer program has set the client up (v7): this one (v6) must not touch it
            _hosts.Sql("Dokumentenmanagement", "IF OBJECT_ID('_scope_info') IS NULL CREATE TABLE [_scope_info] (sync_scope_name NVARCHAR(100) NOT NULL PRIMARY KEY, sync_scope_schema NVARCHAR(MAX) NULL); " +
                "INSERT INTO [_scope_info] (sync_scope_name, sync_scope_schema) VALUES ('Velvelor_v7', '{\"Tables\":[\"Dokumente\"]}')");
            Assert.False(await WebSync(logger).SynchronizeDmsAsync());
            Assert.Contains(logger.Lines, l => l.Contains("SetupVersionMismatchException") && l.Contains("v7"));
        }

        private static object? Sql(SqlServerStandIn host, string sql)
        {
            using var connection = new SqlConnection(host.ConnectionString("Velvelor") + ";Encrypt=false");
            connection.Open();
            return new SqlCommand(sql, connection).ExecuteScalar();
        }

        [Fact]
        public async Task WebSync_TwoClientsOfOneCustomer_ExchangeNewAndChangedRows_TheServersRowWins()
        {
            using var a = new SqlServerStandIn("Velvelor=db/Velvelor.sql");
            using var b = new SqlServerStandIn("Velvelor=db/Velvelor.sql");
            async Task<string> Sync(SqlServerStandIn client)
            {
                var logger = new ListLogger();
                Assert.True(await WebSync(logger, client, "4712").SynchronizeVelvelorGlobalAsync(), string.Join("\n", logger.Lines));
                return logger.Lines.Single(l => l.StartsWith("Synchronization done"));
            }
            const string name2 = "SELECT Name1 FROM Velvelor_Mitarbeiter WHERE MitarbeiterGUID = 'm-2'";

            Sql(a, "INSERT INTO Velvelor_Mitarbeiter (MitarbeiterGUID, FirmenNr, Nummer, Name1, GeaendertWann) VALUES ('m-1', 1, '0001', 'Maier', '2026-01-01'), ('m-2', 1, '0002', 'Huber', '2026-01-01')");
            Assert.EndsWith("downloaded: 0, uploaded: 2", await Sync(a));
            Assert.EndsWith("downloaded: 2, uploaded: 0", await Sync(b));
            Assert.Equal(2, Sql(b, "SELECT COUNT(*) FROM Velvelor_Mitarbeiter WHERE Nummer IN ('0001', '0002')"));
            Assert.Equal("Huber", Sql(b, name2));

            Sql(b, "UPDATE Velvelor_Mitarbeiter SET Name1 = 'Huber-Lang' WHERE MitarbeiterGUID = 'm-2'");
            Assert.EndsWith("downloaded: 0, uploaded: 1", await Sync(b));
            Assert.EndsWith("downloaded: 1, uploaded: 0", await Sync(a));
            Assert.Equal("Huber-Lang", Sql(a, name2));

            // both change the same row: the one that syncs first is on the server, and its row replaces the other's
            Sql(a, "UPDATE Velvelor_Mitarbeiter SET Name1 = 'Huber A' WHERE MitarbeiterGUID = 'm-2'");
            Sql(b, "UPDATE Velvelor_Mitarbeiter SET Name1 = 'Huber B' WHERE MitarbeiterGUID = 'm-2'");
            Assert.EndsWith("downloaded: 0, uploaded: 1", await Sync(a));
            Assert.EndsWith("downloaded: 1, uploaded: 0", await Sync(b));
            Assert.Equal("Huber A", Sql(b, name2));
        }

        private static (int, string) RunConsole(string velvelorPath, string ini)
        {
            Directory.CreateDirectory(velvelorPath);
            File.WriteAllText(Path.Combine(velvelorPath, "calsavex.ini"), ini);
            var start = new ProcessStartInfo("dotnet", $"{SqlServerStandIn.RepoRoot}/048_AbgleichVelvelorConsole/src/bin/Debug/net10.0/AbgleichVelvelor.Console.dll " +
                $"--KundenNummer=4711 --SqlServer=127.0.0.1,1 --SqlUser=sa --SqlPassword=x --VelvelorServerPath={velvelorPath} --CloseConsoleOnError=true") { RedirectStandardOutput = true };
            using var process = Process.Start(start)!;
            var output = process.StandardOutput.ReadToEnd();
            process.WaitForExit();
            return (process.ExitCode, output);
        }

        [Fact]
        public void Console_AbortsOnAnotherPc_Mobil_AndWhileLocked()
        {
            var path = Path.Combine(Path.GetTempPath(), "abgleich048-" + Guid.NewGuid().ToString("N"));
            Assert.Equal(1, RunConsole(path, "[Sonstiges]\r\nAbgleichPC=ANDERERPC\r\n").Item1);
            Assert.Equal(1, RunConsole(path, "[Version]\r\nSQLServerBezeichnung=Unterwegs\r\n").Item1);

            var lockDir = path + @"\PhotoAppSynchro\Sperrdateien";
            Directory.CreateDirectory(lockDir);
            using (new FileStream(Path.Combine(lockDir, "AbgleichVelvelorSyncPermission.lock"), FileMode.Create, FileAccess.ReadWrite, FileShare.None))
            {
                var (exit, output) = RunConsole(path, "[Version]\r\nSQLTyp=Server\r\n");
                Assert.Equal(1, exit);
                Assert.Contains("Der Abgleich wird bereits von einem anderen Programm ausgeführt.", output);
            }
            Directory.Delete(path, true);
        }
    }
}
