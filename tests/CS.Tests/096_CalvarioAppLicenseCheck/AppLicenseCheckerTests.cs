/*
 * Checks AppLicenseChecker.CheckAppLicenseAsync against several servers. These are the shared
 * licence server from LicenceServerForTests, a per-test server answering fixed JSON, and a free
 * port where nothing listens. A helper builds each checker from in-memory settings (app sync user
 * name and admin web service base URL), a connectivity checker and two fixed identifiers. Success
 * = false marks a check that could not run, such as being offline or having an unreachable server.
 * Success = true with Licensed = false marks a refusal, and Message explains it.
 */
using System;
using System.Threading.Tasks;
using Calvario.AppLicenseCheck;
using Calvario.AppLicenseCheck.Contract;
using Calvario.INetConCheck;
using CS.Tests.Licence;
using Xunit;

namespace CS.Tests.AppLicenseCheck
{
    public class AppLicenseCheckerTests
    {
        /// <summary>
        /// When benutzername is null, the user-name key is left out of the settings entirely rather
        /// than stored as null. netCon falls back to the real INetConChecker.
        /// </summary>
        private static AppLicenseChecker Checker(string benutzername, string adminUrl, Calvario.INetConCheck.Contract.IINetConChecker netCon = null)
        {
            var velvelorGlobal = benutzername == null ? new TestSettings() : new TestSettings(("AbgleichVelvelor_Benutzername", benutzername));
            var pasGlobal = new TestSettings(("AdminWebServiceBaseUrl", adminUrl));
            return new AppLicenseChecker(netCon ?? new INetConChecker(), velvelorGlobal, pasGlobal, "0b6c5d2e-0000-4000-8000-000000000001", "4711");
        }

        [Fact]
        public async Task CalvarioAppPro_LicenceServerRefuses_NotRegistered()
        {
            var result = await Checker("velvelor", LicenceServerForTests.Url).CheckAppLicenseAsync(AppLicenseCheckMode.CheckCalvarioAppPro);

            Assert.True(result.Success);
            Assert.False(result.Licensed);
            Assert.Equal("Es wurde keine der folgenden Apps registriert: PhotoApp, ZeitApp, Arbeitszeit-App, DokuApp", result.Message);
        }

        [Fact]
        public async Task Offline_CheckFails()
        {
            // OfflineChecker reports no connection, so the result is the offline message even
            // though the licence server is up.
            var result = await Checker("velvelor", LicenceServerForTests.Url, new OfflineChecker()).CheckAppLicenseAsync(AppLicenseCheckMode.CheckCalvarioAppPro);

            Assert.False(result.Success);
            Assert.False(result.Licensed);
            Assert.Equal("Keine Internetverbindung", result.Message);
        }

        [Fact]
        public async Task AppSyncNotSetUp_NotLicensedWithoutAsking()
        {
            // The admin URL points at port 1 on loopback, and the result still arrives with
            // Success = true. The missing user name alone decides it.
            var result = await Checker(null, "http://127.0.0.1:1/").CheckAppLicenseAsync(AppLicenseCheckMode.CheckCalvarioAppPro, new[] { "F" });

            Assert.True(result.Success);
            Assert.False(result.Licensed);
            Assert.Equal("Der App-Datenabgleich wurde noch nicht eingerichtet", result.Message);
        }

        [Fact]
        public async Task Automatic_RefusedByServer_FallsBackToOldApp_NoRegistrationKey()
        {
            // In Automatic mode the server's refusal leads to the older app check. That check then
            // names the missing registration key.
            var result = await Checker("velvelor", LicenceServerForTests.Url).CheckAppLicenseAsync(AppLicenseCheckMode.Automatic, new[] { "T" });

            Assert.True(result.Success);
            Assert.False(result.Licensed);
            Assert.Equal("Es wurden keine Calvario-Apps registriert: Fehlender Registrierungsschlüssel", result.Message);
        }

        [Fact]
        public async Task LicenceExpiringToday_IsNotActive_EachUnknownCodeNamedInMessage()
        {
            // The expiry date is today, in the JSON as yyyy-MM-dd. A licence ending today counts
            // as inactive despite AnzahlLizenzen = 5.
            var today = DateTime.Today.ToString("yyyy-MM-dd");
            var url = TestHttp.ServeJson("[{\"AppCode\":\"X\",\"AnzahlLizenzen\":5,\"AblaufDatum\":\"" + today + "\"}]");

            // T appears in the message as ZeitApp. X, which expires today, and Y, which the server
            // never lists, both appear as "App (AppCode: …)".
            var result = await Checker("velvelor", url).CheckAppLicenseAsync(AppLicenseCheckMode.CheckCalvarioAppPro, new[] { "T", "X", "Y" });

            Assert.True(result.Success);
            Assert.False(result.Licensed);
            Assert.Equal("Es wurde keine der folgenden Apps registriert: ZeitApp, App (AppCode: X), App (AppCode: Y)", result.Message);
        }

        [Fact]
        public async Task ServerUnreachable_CheckFailsWithError()
        {
            // FreeUrl hands back a port that was just released, so the connection fails. Only a
            // non-empty message is required.
            var result = await Checker("velvelor", TestHttp.FreeUrl()).CheckAppLicenseAsync(AppLicenseCheckMode.CheckCalvarioAppPro);

            Assert.False(result.Success);
            Assert.False(result.Licensed);
            Assert.False(string.IsNullOrEmpty(result.Message));
        }
    }
}
