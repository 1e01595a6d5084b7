/*
 * Starts the BauApp service as a dotnet child process fed by a temp JSON file holding customer
 * 4711 with one employee and one company. A client built from the DI HttpClient factory is pointed
 * at it. As a class fixture, the one process serves both tests. They check how fields are mapped
 * and that an unknown customer comes back as a result error.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net.Http;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using BauAppServices.Client;
using BauAppServices.Client.Contract;
using CS.Tests.Shared;
using Microsoft.Extensions.DependencyInjection;
using Xunit;

namespace CS.Tests.BauAppServicesClientTests
{
    /// <summary>The BauApp stand-in (stubs/BauAppServices) serving one customer's employees and companies.</summary>
    public class BauAppService : IDisposable
    {
        public readonly string Url;
        readonly string _data = Path.GetTempFileName();
        readonly Process _process;

        public BauAppService()
        {
            File.WriteAllText(_data, @"{ ""4711"": {
              ""mitarbeiter"": [ { ""recordNr"": 1, ""mitarbeiterGUID"": ""m-1"", ""firmenNr"": 1, ""nummer"": ""104"", ""name1"": ""Huber"", ""geburtstag"": ""1980-05-17T00:00:00+00:00"", ""status"": 1 } ],
              ""firmen"": [ { ""recordNr"": 1, ""firmenNr"": 1, ""firmenname"": ""Huber Bau GmbH"", ""projek"": 1, ""abgleichCloud"": true } ] } }");
            // Port 0 leaves the choice of port to the service, which is why the address is read
            // back from its standard output instead of being fixed.
            _process = Process.Start(new ProcessStartInfo("dotnet", $"\"{Path.Combine(SqlServerStandIn.RepoRoot, "stubs/BauAppServices/bin/Debug/net10.0/BauAppServices.dll")}\" --port 0 --data \"{_data}\"")
            { UseShellExecute = false, RedirectStandardOutput = true });
            // ReadLine waits for the first line the service writes. If the stream ends first, null
            // becomes an empty string and Url stays empty, so the later client calls fail rather
            // than the fixture.
            Url = Regex.Match(_process.StandardOutput.ReadLine() ?? "", @"http://\S+").Value;
        }

        public void Dispose()
        {
            // Kill throws InvalidOperationException when the process has already exited; catching
            // it lets the data file still be deleted.
            try { _process.Kill(); _process.WaitForExit(5000); } catch (InvalidOperationException) { }
            File.Delete(_data);
        }
    }

    public class BauAppServicesClientTests : IClassFixture<BauAppService>
    {
        private readonly IBauAppServicesClient _client;

        // As WinConfig (072) registers it: HttpClient factory from DI, endpoint from the DatenWebServiceBaseUrl setting.
        public BauAppServicesClientTests(BauAppService service) =>
            _client = new BauAppServicesClient(new ServiceCollection().AddHttpClient().BuildServiceProvider().GetRequiredService<IHttpClientFactory>(),
                new BauAppServicesConfiguration { Endpoint = service.Url });

        [Fact]
        public async Task EmployeesAndCompaniesOfACustomer()
        {
            var mitarbeiter = await _client.GetMitarbeiterByKundeAsync("4711", "1", "1", "WinConfig", "codex");
            var firmen = await _client.GetFirmenByKundeAsync("4711", "1", "1", "WinConfig", "codex");

            var m = Assert.Single(mitarbeiter.Value);
            Assert.Equal(("m-1", "104", "Huber", 1), (m.MitarbeiterGUID, m.Nummer, m.Name1, m.Status));
            // The birthday is stored as midnight UTC and comes back in local time, so on a machine
            // two hours ahead of UTC both sides read 02:00 that day.
            Assert.Equal(new DateTime(1980, 5, 17, 0, 0, 0, DateTimeKind.Utc).ToLocalTime(), m.Geburtstag);
            var f = Assert.Single(firmen.Value);
            // Repara is not in the data file, so its expected 0 is the default of the missing
            // field.
            Assert.Equal((1, "Huber Bau GmbH", 1, 0, true), (f.FirmenNr, f.Firmenname, f.Projek, f.Repara, f.AbgleichCloud));
        }

        [Fact]
        public async Task RefusedCustomer_IsResultError()
        {
            var result = await _client.GetMitarbeiterByKundeAsync("9", "1", "1", "WinConfig", "codex");

            Assert.False(result.IsSuccess);
            Assert.Contains("404 Not Found: Kunde 9 nicht gefunden.", result.Errors);
        }
    }
}
