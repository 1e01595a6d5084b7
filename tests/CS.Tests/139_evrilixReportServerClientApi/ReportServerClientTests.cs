/*
 * Starts the report server as a separate dotnet process on a port chosen by the system, with its
 * example data, and reads the server's address from the first line it prints. As a class fixture,
 * one server serves all tests of the class and is killed when they are done. The tests go through
 * ReportServerClient to list and search templates, run an export and download its file, store a
 * scheduled task with a trigger and an e-mail action, and check rights and the errors of refused
 * requests.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using CS.Tests.Shared;
using evrilix.ReportServer.ClientApi;
using evrilix.ReportServer.ClientApi.Objects;
using Xunit;

namespace CS.Tests.ReportServerClientTests
{
    /// <summary>The report server stand-in (stubs/ReportServer) with its example data: two templates, one API client.</summary>
    public class ReportServer : IDisposable
    {
        public readonly string Url;
        readonly Process _process;

        public ReportServer()
        {
            string dir = Path.Combine(SqlServerStandIn.RepoRoot, "stubs/ReportServer");
            // Port 0 lets the operating system pick a free port, so parallel runs do not collide;
            // the real address is only known from the server's output.
            _process = Process.Start(new ProcessStartInfo("dotnet", $"\"{dir}/bin/Debug/net10.0/ReportServer.dll\" --port 0 --data \"{dir}/example.json\"")
            { UseShellExecute = false, RedirectStandardOutput = true });
            Url = Regex.Match(_process.StandardOutput.ReadLine() ?? "", @"http://\S+").Value;
        }

        /// <summary>
        /// Each call builds a new client that the caller disposes; the token parameter lets a test
        /// log in with a token other than the default.
        /// </summary>
        public ReportServerClient Client(string token = "t0ken-1") =>
            new ReportServerClient(Url, new ClientOptions { Authentication = new ApiTokenAuthentication("winreport", token) });

        public void Dispose()
        {
            // Kill throws InvalidOperationException when the process has already exited, and that
            // case is ignored.
            try { _process.Kill(); _process.WaitForExit(5000); } catch (InvalidOperationException) { }
        }
    }

    public class ReportServerClientTests : IClassFixture<ReportServer>
    {
        readonly ReportServer _server;

        public ReportServerClientTests(ReportServer server) => _server = server;

        [Fact]
        public async Task ListTemplates_ExportReport_CreateScheduledTask()
        {
            using (var client = _server.Client())
            {
                Assert.Equal(new[] { "Mitarbeiterliste", "Projektübersicht" }, (await client.ReportTemplates.GetAllAsync()).Select(t => t.Name));
                // Searching with the two words must leave exactly one of the two templates.
                var template = Assert.Single(await client.ReportTemplates.SearchAsync(new[] { "je", "Firma" }));
                Assert.Equal("Mitarbeiterliste", template.Name);

                var export = client.Exporter.PrepareExport(template.Id);
                // The export is prepared first; parameters and options are set on it before
                // ExportAsync sends the request.
                export.ReportParameters["Firma"] = 1;
                export.DisableCaching = true;
                var result = await export.ExportAsync();
                Assert.Equal(new[] { "Mitarbeiterliste.csv" }, result.RelativeFilePaths);
                using (var http = new HttpClient())
                    Assert.Equal("Firma;PersNr;Name;Ort\r\n1;101;Anna Berger;Hannover\r\n1;102;Ben Kurz;Celle\r\n", await http.GetStringAsync(result.FileUrls[0]));

                var task = client.ReportTasks.NewTask(template, new ExportProfileBase { Id = template.DefaultExportProfileId });
                task.Name = "Mitarbeiterliste zum Monatsende";
                // The task has to be created on the server before the trigger and the action below
                // can be attached to it.
                await task.CreateOrUpdateAsync();
                Assert.True(task.IsCreatedOnServer);
                await new OneTimeTrigger(task) { Name = "Januar", StartBoundary = new DateTime(2027, 1, 29, 18, 0, 0) }.CreateOrUpdateAsync();
                await new ReportTaskEmailAction(task).CreateOrUpdateAsync();

                var stored = await client.ReportTasks.GetByIdAsync(task.Id);
                // Owner is not set by the test; the stored task reports "Auswertung" as its owner.
                Assert.Equal(("Mitarbeiterliste zum Monatsende", template.Id, template.DefaultExportProfileId, "Auswertung"),
                    (stored.Name, stored.ReportTemplateId, stored.ExportProfileId, stored.Owner));
                // The task is read back by id, so the trigger and the action come from the server
                // and not from the local objects.
                var trigger = Assert.IsType<OneTimeTrigger>(Assert.Single(await stored.GetTriggersAsync()));
                Assert.Equal(("Januar", new DateTime(2027, 1, 29, 18, 0, 0)), (trigger.Name, trigger.StartBoundary));
                Assert.IsType<ReportTaskEmailAction>(Assert.Single(await stored.GetActionsAsync()));
            }
        }

        [Fact]
        public async Task RightsAndRefusals()
        {
            using (var client = _server.Client())
            {
                Assert.True(client.HasPermissionTo(UserRights.UseTaskPlaner));
                Assert.False(client.HasPermissionTo(UserRights.ManageSystem));
                // a task must be stored before its triggers; searches take at most 10 words
                var template = (await client.ReportTemplates.GetAllAsync()).First();
                var task = client.ReportTasks.NewTask(template, new ExportProfileBase { Id = template.DefaultExportProfileId });
                // The task here was never sent to the server, so creating a trigger for it throws
                // at once.
                Assert.Throws<InvalidOperationException>(() => new OneTimeTrigger(task));
                // Enumerable.Repeat yields eleven copies of one word, one more than a search may
                // have.
                await Assert.ThrowsAsync<ArgumentException>(() => client.ReportTemplates.SearchAsync(Enumerable.Repeat("a", 11).ToArray()));
                // the server's refusal arrives as the error with its status and message
                var missing = await Assert.ThrowsAsync<HttpRequestException>(() => client.Exporter.PrepareExport("unknown").ExportAsync());
                Assert.StartsWith("404", missing.Message);
            }
            using (var wrongToken = _server.Client("wrong"))
                Assert.StartsWith("401", (await Assert.ThrowsAsync<HttpRequestException>(() => wrongToken.ReportTemplates.GetAllAsync())).Message);
        }
    }
}
