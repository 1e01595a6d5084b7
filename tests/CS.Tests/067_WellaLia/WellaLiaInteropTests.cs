/*
 * Starts an external SOAP service process from a JSON data file, writes a WCF client configuration
 * pointing at the URL that process prints, and calls WellaLiaInterop inside a separate AppDomain
 * that uses that configuration. SapArtikelService is an xUnit class fixture, so one process and
 * one pair of temporary files serve both tests and are removed after the class has run. Each test
 * instance gets a ComClient proxy from the fixture. Because ComClient derives from
 * MarshalByRefObject, its calls run in the configured domain and return plain strings joined by
 * '|', which the tests compare directly.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text.RegularExpressions;
using CS.Tests.Shared;
using WellaLia.Interop;
using WellaLia.Interop.Classes;
using WellaLia.Interop.Lists;
using Xunit;

namespace CS.Tests.WellaLiaTests
{
    /// <summary>The SAP SOAP stand-in (stubs/SapArtikelServices) with one customer and two articles, and the
    /// client configuration (system.serviceModel endpoints binding_SOAP12 / binding_SOAP121) pointing at it.</summary>
    public class SapArtikelService : IDisposable
    {
        /// <summary>
        /// Url comes from the first line the process prints; ConfigFile is a fresh temporary file,
        /// created empty by GetTempFileName and filled at the end of the constructor.
        /// </summary>
        public readonly string Url, ConfigFile = Path.GetTempFileName();
        readonly string _data = Path.GetTempFileName();
        readonly Process _process;

        public SapArtikelService()
        {
            // One customer (number 4711, user huber) and two articles; the expected short text
            // "Kupferrohr 15 mm 5 m" is text1 followed directly by text2, whose leading space
            // supplies the gap.
            File.WriteAllText(_data, @"{ ""serviceUser"": ""SERVICE_USER"", ""servicePassword"": ""SERVICE_PASSWORD"",
              ""kunden"": [ { ""kundennr"": ""4711"", ""benutzer"": ""huber"", ""passwort"": ""geheim"" } ],
              ""artikel"": [ { ""matnr"": ""123"", ""text1"": ""Kupferrohr 15 mm"", ""text2"": "" 5 m"", ""meins"": ""ST"", ""preis"": 12.5 },
                           { ""matnr"": ""4567"", ""text1"": ""Bogen 90 Grad"", ""text2"": """", ""meins"": ""ST"", ""preis"": 1.2 } ] }");
            // Port 0 leaves the choice of port to the stub; the DLL must already be built under
            // the repository root, and stdout is redirected so its first line can be read below.
            _process = Process.Start(new ProcessStartInfo("dotnet", $"\"{Path.Combine(SqlServerStandIn.RepoRoot, "stubs/SapArtikelServices/bin/Debug/net10.0/SapArtikelServices.dll")}\" --port 0 --data \"{_data}\"")
            { UseShellExecute = false, RedirectStandardOutput = true });
            // ReadLine blocks until the stub prints; a null line or a line without an http URL
            // gives an empty Url, since a failed Regex.Match has an empty Value.
            Url = Regex.Match(_process.StandardOutput.ReadLine() ?? "", @"http://\S+").Value;
            // ClientConfig appends "sap/bc/..." directly to the URL, so the printed URL must end
            // with '/' for the endpoint addresses to be right.
            File.WriteAllText(ConfigFile, ClientConfig(Url));
        }

        /// <summary>The client part of a program's app.config (as in 127_Common/src/App.config).</summary>
        public static string ClientConfig(string url) => $@"<?xml version=""1.0"" encoding=""utf-8""?>
<configuration><system.serviceModel>
  <bindings><customBinding>
    <binding name=""binding_SOAP12""><textMessageEncoding messageVersion=""Soap12"" /><httpTransport authenticationScheme=""Basic"" /></binding>
  </customBinding></bindings>
  <client>
    <endpoint address=""{url}sap/bc/srt/rfc/sap/zartikel11"" binding=""customBinding"" bindingConfiguration=""binding_SOAP12"" contract=""GalsaRio.Artikel.zartikel11"" name=""binding_SOAP12"" />
    <endpoint address=""{url}sap/bc/srt/rfc/sap/zartikelpreise11"" binding=""customBinding"" bindingConfiguration=""binding_SOAP12"" contract=""GalsaRio.ArtikelPreise.zartikelpreise11"" name=""binding_SOAP121"" />
  </client>
</system.serviceModel></configuration>";

        /// <summary>Runs T in an AppDomain whose configuration file is ConfigFile (WCF reads its endpoints from there).</summary>
        public T InConfiguredDomain<T>() where T : MarshalByRefObject
        {
            // The new domain shares the test's base directory, so the same assemblies resolve
            // there, but its ConfigurationFile is the generated one that WCF reads.
            var domain = AppDomain.CreateDomain("WellaLia", null, new AppDomainSetup
            { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = ConfigFile });
            // Mono's WCF finds the contract type named in the configuration by going through the loaded assemblies
            // in order and stops at a type it can't load (WPF types): the client library is loaded first.
            domain.Load(typeof(global::WellaLia.WellaLia).Assembly.FullName);
            // T must be a MarshalByRefObject so that the caller receives a proxy and the methods
            // execute inside the new domain, under its configuration.
            return (T)domain.CreateInstanceAndUnwrap(typeof(T).Assembly.FullName, typeof(T).FullName);
        }

        public void Dispose()
        {
            // Kill throws InvalidOperationException when the process has already exited; catching
            // it lets the two temporary files still be deleted. WaitForExit waits at most 5
            // seconds.
            try { _process.Kill(); _process.WaitForExit(5000); } catch (InvalidOperationException) { }
            File.Delete(_data);
            File.Delete(ConfigFile);
        }
    }

    /// <summary>A COM client of 067: creates WellaLiaInterop directly, as CreateObject would.</summary>
    public class ComClient : MarshalByRefObject
    {
        /// <summary>
        /// Returns ArtikelNr|Kurztext|Mengeneinheit|err; after a failed login the article fields
        /// come back empty and only err carries text.
        /// </summary>
        public string Artikel(string passwort, string artikelNr)
        {
            string err = "";
            Artikel artikel = new WellaLiaInterop().GetArtikel("4711", "huber", passwort, artikelNr, ref err);
            return $"{artikel.ArtikelNr}|{artikel.Kurztext}|{artikel.Mengeneinheit}|{err}";
        }

        /// <summary>
        /// The arguments alternate article number and quantity, so the loop reads index i+1 and the
        /// count must be even. Every entry is sent with the unit "ST".
        /// </summary>
        public string Preise(string passwort, params string[] artikelNrMenge)
        {
            var mengen = new ArtikelMengeList();
            for (int i = 0; i < artikelNrMenge.Length; i += 2)
                mengen.Add(new ArtikelMenge { Artikelnummer = artikelNrMenge[i], Auftragsmenge = double.Parse(artikelNrMenge[i + 1]), Mengeneinheit = "ST" });
            string err = "";
            ArtikelPreisList preise = new WellaLiaInterop().GetArtikelPreis("4711", "huber", passwort, mengen, ref err);
            string result = "";
            // Each price becomes five space-separated fields ending in ';', for example "4567 10
            // ST 1.2 12;", where 10 × 1.2 = 12 is GesamtNettoEK.
            for (int i = 0; i < preise.Count; i++)
                result += $"{preise.get_Item(i).ArtikelNr} {preise.get_Item(i).AuftragsMenge} {preise.get_Item(i).Mengeneinheit} {preise.get_Item(i).NettoEK} {preise.get_Item(i).GesamtNettoEK};";
            return result + "|" + err;
        }
    }

    public class WellaLiaInteropTests : IClassFixture<SapArtikelService>
    {
        private readonly ComClient _client;

        /// <summary>
        /// All test instances share the fixture's process, but each instance creates its own
        /// AppDomain and ComClient.
        /// </summary>
        public WellaLiaInteropTests(SapArtikelService service) => _client = service.InConfiguredDomain<ComClient>();

        [Fact]
        public void ArticlesAndPricesOfTwoArticles()
        {
            Assert.Equal("123|Kupferrohr 15 mm 5 m|ST|", _client.Artikel("geheim", "123"));
            Assert.Equal("4567|Bogen 90 Grad|ST|", _client.Artikel("geheim", "4567"));
            // Numbers are matched without leading zeros and come back as sent.
            Assert.Equal("000123 4 ST 12.5 50;4567 10 ST 1.2 12;|", _client.Preise("geheim", "000123", "4", "4567", "10"));
        }

        [Fact]
        public void WrongPassword_ReturnsTheServiceMessage()
        {
            // With a wrong password, Artikel yields three empty fields before the message, and
            // Preise yields no price entries before it.
            Assert.Equal("|||Anmeldung fehlgeschlagen: Kundennummer, Benutzer oder Passwort falsch", _client.Artikel("falsch", "123"));
            Assert.Equal("|Anmeldung fehlgeschlagen: Kundennummer, Benutzer oder Passwort falsch", _client.Preise("falsch", "123", "1"));
        }
    }
}
